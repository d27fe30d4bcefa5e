/*
 * Exposes a single read-only ulong Parent to implementers.
 */
namespace Eleon.Pda;

public interface IParentLink
{
  ulong Parent { get; }
}
