/*
 * Signature of IStructure.SignalChanged handlers: signal name, new state and triggering entity.
 */
namespace Eleon.Modding;

public delegate void SignalChangedEventHandler(string name, bool newState, int triggeringEntityId);
