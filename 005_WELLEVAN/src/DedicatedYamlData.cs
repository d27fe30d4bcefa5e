/*
 * Holds the dedicated-server configuration as two nested objects, ServerConfig and GameConfig, and
 * reads and writes it as YAML with YamlDotNet. Deserialize builds each object through its
 * parameterless constructor and then assigns the keys found in the file, matched to property names
 * as written, such as Srv_Port. Any key the file leaves out keeps the value the constructor
 * assigned. Serialize writes the whole tree with File.CreateText, which replaces any existing file
 * at the path. The two constants seed the ServerConfigData defaults.
 */
using System;
using System.IO;
using System.ComponentModel;
using YamlDotNet.Serialization;

namespace WELLEVAN {
   //Globally accessed data, this is data retrieved from a global configuration file.
   //It hold information accessed globally, such as server name and description.
   public class DedicatedYamlData {
      /// <summary>
      /// Within this file, ServerConfigData's constructor uses it as the initial Srv_Port.
      /// </summary>
      public const int DefaultPort = 30000;
      /// <summary>
      /// Within this file, ServerConfigData's constructor uses it as the initial Srv_MaxPlayers.
      /// </summary>
      public const int MaxMPPlayers = 8;

      public ServerConfigData ServerConfig { get; set; }
      public GameConfigData GameConfig { get; set; }

      public DedicatedYamlData () {
         ServerConfig = new ServerConfigData();
         GameConfig = new GameConfigData();
      }

      /// <summary>
      /// A missing file raises a plain Exception that names the path before any reading starts.
      /// Parse errors from YamlDotNet propagate unchanged. The reader is disposed when the using
      /// block ends, including when deserialization throws.
      /// </summary>
      public static DedicatedYamlData Deserialize (string path) {
         if (!File.Exists(path)) {
            throw new Exception(string.Format("File {0} could not be found", path));
         }
         using (var reader = File.OpenText(path)) {
            var deserializer = new Deserializer();
            return deserializer.Deserialize<DedicatedYamlData>(reader);
         }
      }

      /// <summary>
      /// Never returns false: a failure to create the file or to serialize surfaces as an
      /// exception. File.CreateText truncates an existing file before writing begins, so an
      /// exception midway can leave it partly written.
      /// </summary>
      public static bool Serialize (string path, DedicatedYamlData data) {
         using (var writer = File.CreateText(path)) {
            // Every value is written, zeros included, so Seed: 0 needs no extra line; an appended
            // one would repeat the key.
            ISerializer serializer = new SerializerBuilder().ConfigureDefaultValuesHandling(DefaultValuesHandling.Preserve).Build();
            serializer.Serialize(writer, data);
         }
         return true;
      }

      /// <summary>
      /// Server-level settings. The constructor sets only Srv_Port, Srv_MaxPlayers,
      /// Srv_ReservePlayfields, Srv_Name, Srv_Public, AdminConfigFile, Tel_Port, SaveDirectory and
      /// AllowedBlueprints. The remaining strings start as null, the numbers as 0 and the flags as
      /// false.
      /// </summary>
      public class ServerConfigData {
         public string ServerIP { get; set; }

         public int Srv_Port { get; set; }

         public string Srv_Name { get; set; }

         public string Srv_Password { get; set; }

         public int Srv_MaxPlayers { get; set; }

         public int Srv_ReservePlayfields { get; set; }

         public string Srv_Description { get; set; }

         /// <summary>
         /// Unlike Options_Data, this class applies no DefaultValue attributes by reflection, so
         /// the true value comes from the constructor line that sets Srv_Public.
         /// </summary>
         [DefaultValue(true)]
         public bool Srv_Public { get; set; }

         public string Srv_LoginMessage { get; set; }

         public int Srv_StopPeriod { get; set; }

         public string Srv_OfficialPw { get; set; }

         public bool DisableNAT { get; set; }

         public string AdminConfigFile { get; set; }

         public bool Tel_Enabled { get; set; }

         public int Tel_Port { get; set; }

         public string Tel_Pwd { get; set; }

         public string SaveDirectory { get; set; }

         public bool EACActive { get; set; }

         public int MaxAllowedSizeClass { get; set; }

         public AllowedBlueprints AllowedBlueprints { get; set; }

         public int HeartbeatServer { get; set; }

         public int HeartbeatClient { get; set; }

         public int LogFlags { get; set; }

         public bool DisableSteamFamilySharing { get; set; }

         public int KickPlayerWithPing { get; set; }

         public int TimeoutBootingPfServer { get; set; }

         public int ShortSessionMinutes { get; set; }

         public int ShortSessionCountToLog { get; set; }

         public int ShortSessionCountToBan { get; set; }

         public bool DisableClientCheatProcessing { get; set; }

         public int PlayerLoginParallelCount { get; set; }

         public string PlayerLoginVipNames { get; set; }

         public int PlayerLoginFullServerQueueCount { get; set; }

         /// <summary>
         /// Runs whenever the deserializer builds a ServerConfig mapping, so these values are what
         /// a file lacking the matching keys yields. For example, a file giving only Srv_Name still
         /// gets port 30000 and 8 players.
         /// </summary>
         public ServerConfigData () {
            Srv_Port = DefaultPort;
            Srv_MaxPlayers = MaxMPPlayers;
            Srv_ReservePlayfields = 1;
            Srv_Name = "Default Server";
            Srv_Public = true;
            AdminConfigFile = "adminconfig.yaml";
            Tel_Port = 30004;
            SaveDirectory = "Saves";

            AllowedBlueprints = AllowedBlueprints.All;
         }

      }
      /// <summary>
      /// Game-world settings, filled from the GameConfig mapping in the same way as
      /// ServerConfigData.
      /// </summary>
      public class GameConfigData {
         public string GameName { get; set; }

         public GameModeId Mode { get; set; }

         [DefaultValue("Normal")]
         public string GameSubMode { get; set; }

         public int Seed { get; set; }

         [DefaultValue("")]
         public string CustomScenario { get; set; }

         public string ScenarioPath { get; set; }

         public string InitialGameWorld { get; set; }

         public int PlayerSafeZoneHours { get; set; }

         public int MaxSpawnedEnemies { get; set; }

         public int ProtectTime { get; set; }

         public int ProtectDelay { get; set; }

         public int WipeTime { get; set; }

         public int DecayTime { get; set; }

         public int MaxStructures { get; set; }

         public int AntiGriefDistance { get; set; }

         public GameZones AntiGriefZone { get; set; }

         public int AntiGriefDistancePvE { get; set; }

         public int AntiGriefDistancePvP { get; set; }

         public int AntiGriefOresDistance { get; set; }

         public GameZones AntiGriefOresZone { get; set; }

         public TradingTypes EnableTrading { get; set; }

         public DifficultyTypeWithoutOff DiffEscapePodContent { get; set; }

         public DifficultySpeed DiffPlayerProgression { get; set; }

         [DefaultValue(BackpackDropMode.DropEverything)]
         public BackpackDropMode DiffPlayerBackpackDrop { get; set; }

         /// <summary>
         /// No constructor line sets this. It starts at Always because Always is the enum's zero
         /// value, which also matches the attribute.
         /// </summary>
         [DefaultValue(SpawnLocalMode.Always)]
         public SpawnLocalMode DiffSpawnLocal { get; set; }

         public DifficultyYield DiffAmountOfOre { get; set; }

         public DifficultyAmount DiffNumberOfDeposits { get; set; }

         public DifficultyValue DiffDroneBaseAttack { get; set; }

         public DifficultyValue DiffDronePresence { get; set; }

         public DifficultyValue DiffEnemySpawnRate { get; set; }

         public DifficultyType DiffAttackStrength { get; set; }

         /// <summary>
         /// Typed DifficultySpeed here but DifficultySpeedExt in Options_Data, so copying between
         /// the two needs a cast, and Instant has no counterpart in this type.
         /// </summary>
         public DifficultySpeed DiffConstrCraftTime { get; set; }

         public DifficultySpeedExt DiffBpProdTime { get; set; }

         public DifficultyValue DiffDegradationSpeed { get; set; }

         public DifficultyValue DiffRadiationTemperature { get; set; }

         public DifficultyValue DiffFoodConsumption { get; set; }

         public DifficultyValue DiffOxygenConsumption { get; set; }

         public bool EnableMaxBlockCount { get; set; }

         public string OriginDefault { get; set; }

         public bool OriginAutoAlliance { get; set; }

         public bool OriginAccessOthers { get; set; }

         public bool FriendlyFireInPvP { get; set; }

         public bool AutoMinerDepletion { get; set; }

         public bool GroundedStructureSpawn { get; set; }

         public bool TurretUndergroundCheck { get; set; }

         public bool DespawnEscapePod { get; set; }

         /// <summary>
         /// Seed, WipeTime, ScenarioPath, InitialGameWorld, EnableMaxBlockCount,
         /// OriginAutoAlliance, TurretUndergroundCheck and DiffSpawnLocal get no line here. They
         /// start at 0, null, false or the enum's zero member.
         /// </summary>
         public GameConfigData () {
            GameName = "New Game";
            Mode = GameModeId.Survival;
            GameSubMode = "Normal";
            CustomScenario = string.Empty;
            PlayerSafeZoneHours = 0;
            MaxSpawnedEnemies = 0;
            ProtectTime = 0;
            ProtectDelay = 0;
            DecayTime = 0;
            MaxStructures = 0;
            AntiGriefDistance = 0;
            AntiGriefZone = GameZones.All;
            AntiGriefDistancePvE = 0;
            AntiGriefDistancePvP = 0;
            AntiGriefOresDistance = 0;
            AntiGriefOresZone = GameZones.All;
            // Starts null here, whereas Options_Data fills its OriginDefault with "Neutral".
            OriginDefault = null;
            FriendlyFireInPvP = false;
            OriginAccessOthers = false;
            EnableTrading = TradingTypes.None;
            DiffEscapePodContent = DifficultyTypeWithoutOff.Easy;
            DiffPlayerProgression = DifficultySpeed.Faster;
            DiffPlayerBackpackDrop = BackpackDropMode.DropEverything;
            DiffAmountOfOre = DifficultyYield.Rich;
            DiffNumberOfDeposits = DifficultyAmount.Plenty;
            DiffDroneBaseAttack = DifficultyValue.Off;
            DiffDronePresence = DifficultyValue.Off;
            DiffEnemySpawnRate = DifficultyValue.Off;
            DiffAttackStrength = DifficultyType.Easy;
            DiffConstrCraftTime = DifficultySpeed.Faster;
            DiffBpProdTime = DifficultySpeedExt.Faster;
            DiffDegradationSpeed = DifficultyValue.Off;
            DiffRadiationTemperature = DifficultyValue.Off;
            DiffFoodConsumption = DifficultyValue.Off;
            DiffOxygenConsumption = DifficultyValue.Off;
            AutoMinerDepletion = false;
            GroundedStructureSpawn = false;
            DespawnEscapePod = false;
         }
      }
   }
}
