namespace Eleon.Modding
{
    // One inventory slot (toolbar, bag, container content).
    public struct ItemStack
    {
    }
}
