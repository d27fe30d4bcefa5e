namespace Eleon.Modding
{
    // Common base of the block devices (lights, LCDs, containers, teleporters) reachable from a structure.
    public interface IDevice
    {
    }
}
