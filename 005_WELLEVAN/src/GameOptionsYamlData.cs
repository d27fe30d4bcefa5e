/*
 * Reads and writes a YAML document holding a list of game-option blocks, each an Options_Data with
 * a ValidFor set of strings and many settings. Each block's constructor fills every property that
 * carries a DefaultValue attribute from that attribute by reflection. The deserializer then
 * assigns only the keys present, so a block that omits a key reads as the attribute value.
 * Serialize writes every non-ignored property back, so a loaded file comes out with all keys
 * spelled out. The two YamlIgnore properties are never read from or written to the file and keep
 * their attribute defaults.
 */
using System.Collections.Generic;
using System.IO;
using YamlDotNet.Serialization;
using System.ComponentModel;
using System;
using System.Reflection;

namespace WELLEVAN
{
   public class GameOptionsYamlData
   {
      /// <summary>
      /// Starts as an empty list rather than null, so an instance built in code can be added to or
      /// serialized at once. It stays empty when the file has no Options key.
      /// </summary>
      public List<Options_Data> Options { get; set; }
      public GameOptionsYamlData()
      {
         Options = new List<Options_Data>();
      }

      /// <summary>
      /// Same behaviour as DedicatedYamlData.Deserialize: a plain Exception for a missing file,
      /// with parse errors passed through.
      /// </summary>
      public static GameOptionsYamlData Deserialize(string path)
      {
         if (!File.Exists(path))
         {
            throw new Exception(string.Format("File {0} could not be found", path));
         }
         using (var reader = File.OpenText(path))
         {
            var deserializer = new Deserializer();
            return deserializer.Deserialize<GameOptionsYamlData>(reader);
         }
      }

      /// <summary>
      /// Returns true or throws. File.CreateText replaces any existing file at the path.
      /// </summary>
      public static bool Serialize(string path, GameOptionsYamlData data)
      {
         using (var writer = File.CreateText(path))
         {
            // Every value of every block is written, zeros and False included. Lines appended
            // after the document would repeat keys of the last block and overwrite its values.
            ISerializer serializer = new SerializerBuilder().ConfigureDefaultValuesHandling(DefaultValuesHandling.Preserve).Build();
            serializer.Serialize(writer, data);
         }
         return true;
      }



      // Nested class Options_Data 
      // All Properties that are not in the GameOptions class 
      // have an "Extended" annotation:
      // This property is not being used by the MP GameOptions class or it's nested classes.

      public class Options_Data
      {

         /// <summary>
         /// Backing field for EnableTrading. It holds None until the constructor's
         /// SetPropertyDefaultValues sends the attribute value All through the setter.
         /// </summary>
         private TradingTypes enableTrading;

         /// <summary>
         /// Has no DefaultValue attribute, so it is null unless the block supplies it. Its contents
         /// are not checked here.
         /// </summary>
         public HashSet<string> ValidFor { get; set; }

         [DefaultValue(24)]
         public int DecayTime { get; set; }
         
         [DefaultValue(0)]
         public int WipeTime { get; set; } // Extended property, unused for backwards compatibility.
         
         [DefaultValue(48)]
         public int ProtectTime { get; set; }
        
         [DefaultValue(300)]
         public int ProtectDelay { get; set; }
        
         [DefaultValue(200)]
         public int MaxStructures { get; set; }
        
         [DefaultValue(30)]
         public int AntiGriefDistancePvE { get; set; }
        
         [DefaultValue(300)]
         public int AntiGriefDistancePvP { get; set; }
        
         [DefaultValue(30)]
         public int AntiGriefOresDistance { get; set; }
        
         [DefaultValue(GameZones.PvE)]
         public GameZones AntiGriefOresZone { get; set; }

         [Obfuscation(Exclude = true, ApplyToMembers = true)]
         [DefaultValue(TradingTypes.All)]
         public TradingTypes EnableTrading {
            get { return enableTrading; } 
            set {
               // A GlobalVirtual value, whether from the file or from code, is stored as All:
               // assigning 1 reads back as 30, and Serialize then writes All. Combinations that
               // include the GlobalVirtual bit, such as 3, are stored unchanged.
               enableTrading = (value == TradingTypes.GlobalVirtual) ? TradingTypes.All : value;
               if (value == TradingTypes.GlobalVirtual)
               {
                  value = TradingTypes.All;
               }
            }
         }
        
         [DefaultValue(true)]
         public bool EnableMaxBlockCount { get; set; }
        
         [DefaultValue(false)]
         public bool EnableVolumeWeight { get; set; }
        
         [DefaultValue(false)]
         public bool EnableCPUPoints { get; set; }

         [DefaultValue(true)]
         public bool EnableDecoKnockDown { get; set; }
        
         [DefaultValue(true)]
         public bool AutoMinerDepletion { get; set; }
        
         [DefaultValue(true)]
         public bool GroundedStructureSpawn { get; set; }

         [DefaultValue(false)]
         public bool TurretUndergroundCheck { get; set; }

         [DefaultValue("Neutral")]
         public string OriginDefault { get; set; }
        
         [DefaultValue(true)]
         public bool OriginAccessOthers { get; set; }
        
         [DefaultValue(true)]
         public bool OriginAutoAlliance { get; set; }
        
         [DefaultValue(true)]
         public bool FriendlyFireInPvP { get; set; }
        
         // Extended property, unused for backwards compatibility and removed in OKS1.9.2
         [YamlIgnore]
         [DefaultValue(0)]
         public int PlayerSafeZoneHours { get; set; }
        
         /// <summary>
         /// Default 50 here, while GameConfigData starts its MaxSpawnedEnemies at 0. The two types
         /// are filled independently.
         /// </summary>
         [DefaultValue(50)]
         public int MaxSpawnedEnemies { get; set; }
        
         [DefaultValue(false)]
         public bool DespawnEscapePod { get; set; }
        
         [DefaultValue(false)]
         public bool RegeneratePOIs { get; set; }
        
         [DefaultValue(0)]
         public int FOWTransparency { get; set; }
        
         [DefaultValue(30)]
         public int DSLUnloadSecs { get; set; }

         [DefaultValue(1200)]
         public int DSLDistancePlanet { get; set; }

         [DefaultValue(3000)]
         public int DSLDistanceSpace { get; set; }
        
         [DefaultValue(false)]
         public bool ForcePvP { get;  set;  }

         [DefaultValue(false)]
         public bool OriginFactionStart { get;  set;  }

         [DefaultValue(false)]
         public bool IsManagedScenario { get; set; }

         [DefaultValue(false)]
         public bool ThrustersNeedOpenSpace { get; set; }

         /// <summary>
         /// Always is also the enum's zero value, so the attribute default equals what an unfilled
         /// property would hold.
         /// </summary>
         [DefaultValue(UndergroundBpSpawnPermission.Always)]
         public UndergroundBpSpawnPermission UndergroundBpSpawn { get; set; }

         /// <summary>
         /// Send only non-msn data to clients
         /// </summary>
         [DefaultValue(true)]
         public bool ClientPrivacy {
            get; 
            set; 
         }

         /// <summary>
         /// Disable client side msn visibility (multispawn)
         /// </summary>
         [DefaultValue(false)]
         public bool DisableProximityLog {
            get;
            set;
         }

         /// GUI Difficulty Settings
         /// 
         [DefaultValue(DifficultyTypeWithoutOff.Medium)]
         public DifficultyTypeWithoutOff DiffEscapePodContent { get; set; }
         
         [DefaultValue(DifficultySpeed.Normal)]
         public DifficultySpeed DiffPlayerProgression { get; set; }
         
         [DefaultValue(DifficultyValue.Normal)]
         public DifficultyValue DiffDegradationSpeed { get; set; }
         
         [DefaultValue(BackpackDropMode.DropEverything)]
         public BackpackDropMode DiffPlayerBackpackDrop { get; set; }

         /// <summary>
         /// Has no attribute, so it is null after construction and after loading a block that omits
         /// it.
         /// </summary>
         public string CustomPlayerTab { get; set; }
         
         [DefaultValue(SpawnLocalMode.Always)]
         public SpawnLocalMode DiffSpawnLocal { get; set; }
         
         [DefaultValue(DifficultyValue.Normal)]
         public DifficultyValue DiffFoodConsumption { get; set; }
         
         [DefaultValue(DifficultyValue.Normal)]
         public DifficultyValue DiffOxygenConsumption { get; set; }

         [DefaultValue(DifficultyValue.Normal)]
         public DifficultyValue DiffRadiationTemperature { get; set; }

         [DefaultValue(DifficultyYield.Normal)]
         public DifficultyYield DiffAmountOfOre { get; set; }

         [DefaultValue(DifficultyAmount.Normal)]
         public DifficultyAmount DiffNumberOfDeposits { get; set; }

         [DefaultValue(DifficultyType.Medium)]
         public DifficultyType DiffAttackStrength { get; set; }

         // Extended property, unused for backwards compatibility and removed in OKS1.9.2
         [YamlIgnore]
         [DefaultValue(DifficultyValue.Normal)]
         public DifficultyValue DiffEnemySpawnRate { get; set; }
         
         [DefaultValue(DifficultyValue.Normal)]
         public DifficultyValue DiffDronePresence { get; set; }
         
         [DefaultValue(DifficultyValue.Normal)]
         public DifficultyValue DiffDroneBaseAttack { get; set; }

         /// <summary>
         /// Typed DifficultySpeedExt here, so Instant is accepted, unlike the DifficultySpeed
         /// property of the same name in GameConfigData.
         /// </summary>
         [DefaultValue(DifficultySpeedExt.Normal)]
         public DifficultySpeedExt DiffConstrCraftTime { get; set; }

         [DefaultValue(DifficultySpeedExt.Normal)]
         public DifficultySpeedExt DiffBpProdTime { get; set; }

         //Client side
         [DefaultValue(true)]
         public bool EnableUnlockCheckInBPF { get; set;}

         /// <summary>
         /// Filling defaults here matters because the deserializer creates each list item through
         /// this constructor and then assigns only the keys present in that block.
         /// </summary>
         public Options_Data()
         {
            SetPropertyDefaultValues();
         }

         /// <summary>
         /// Set field properties to DefaultValue, if applicable.
         /// </summary>
         /// <remarks>
         /// DO NOT REMOVE! 
         /// Needed for proper deserialization and as a workaround for OKS1.9.5 and earlier that does not serialize missing fields.
         /// Setting those fields directly at declaration is NOT an option as it will break serialization.
         /// </remarks>
         public void SetPropertyDefaultValues()
         {
            // GetProperties also returns the YamlIgnore properties, so PlayerSafeZoneHours and
            // DiffEnemySpawnRate get their attribute defaults too. Each attribute value must be
            // assignable to its property's type, or SetValue throws. For example, a long 24 on an
            // int property would fail.
            foreach (var property in this.GetType().GetProperties())
            {
               // Inherited attributes are not searched. Only the first match is used, and
               // DefaultValueAttribute permits one per member.
               var attributes = (DefaultValueAttribute[])property.GetCustomAttributes(typeof(DefaultValueAttribute), false);
               if (attributes.Length > 0)
               {
                  // Calling this public method on a loaded block resets every attributed property
                  // and discards the values the file gave them.
                  property.SetValue(this, attributes[0].Value, null);
               }
            }
         }

      }

   }
}
