/*
 * Shared compile-time constants; because they are const, their values are copied into every
 * compiled caller.
 */
namespace Eleon.Modding
{
    public static class ModConsts
    {
        public const int InvalidEntityId = -1;
        public const int ModEntityId = int.MaxValue;
        public const int TexturesOrColorsPerTable = 32;
        public const int ItemBaseId = 4096; // 0x1000
    }
}
