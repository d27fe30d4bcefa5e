/*
 * Names a teleport target by entity name or group, solar system and playfield, plus an origin
 * byte.
 */
namespace Eleon.Modding
{
    public struct TeleporterData
    {
        public string TargetEntityNameOrGroup;
        public string TargetPlayfield;
        public string TargetSolarSystemName;
        public byte Origin;

        /// <summary>
        /// Parameter order differs from field order: solar system comes before playfield, and
        /// Origin defaults to 255.
        /// </summary>
        public TeleporterData(string nameOrGroup = null, string solarSystemName = null, string playfield = null, byte origin = 255)
        {
            TargetEntityNameOrGroup = nameOrGroup;
            TargetSolarSystemName = solarSystemName;
            TargetPlayfield = playfield;
            Origin = origin;
        }
    }
}
