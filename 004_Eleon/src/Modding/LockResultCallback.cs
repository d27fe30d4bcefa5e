/*
 * Reports the outcome of a structure device lock request.
 */
namespace Eleon.Modding;

public delegate void LockResultCallback(int structureId, VectorInt3 posInStruct, bool success);
