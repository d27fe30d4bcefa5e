/*
 * Callback signature that receives a single IPlayfield.
 */
namespace Eleon.Modding;

public delegate void PlayfieldDelegate(IPlayfield playfield);
