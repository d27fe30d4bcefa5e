namespace Eleon.Modding
{
    // Summary record of a structure anywhere in the galaxy, handed to IApplication.GetStructure(s) callbacks.
    public struct GlobalStructureInfo
    {
    }
}
