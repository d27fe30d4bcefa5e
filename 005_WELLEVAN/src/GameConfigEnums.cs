/*
 * Enumerations that type the configuration properties of DedicatedYamlData and
 * GameOptionsYamlData. YamlDotNet writes enum values by member name, so renaming a member changes
 * the YAML text produced. The member with value zero is what any enum property holds until
 * something assigns it.
 */
using System;

namespace WELLEVAN {
   public enum AllowedBlueprints {
      None = 0,
      StockOnly = 1,
      SizeLimited = 2,
      CountLimited = 3,
      All = 4,
   }

   public enum BackpackDropMode {
      DropEverything = 0,
      DropNothing = 1,
      DropBagOnly = 2,
   }

   public enum DifficultyAmount {
      Plenty = 0,
      Normal = 1,
      Few = 2,
   }

   public enum DifficultySpeed {
      Faster = 0,
      Normal = 1,
      Slower = 2,
   }

   public enum DifficultySpeedExt {
      Faster = 0,
      Normal = 1,
      Slower = 2,
      Instant = 3,
   }

   public enum DifficultyType {
      Easy = 0,
      Medium = 1,
      Hard = 2,
   }

   /// <summary>
   /// Same names and values as DifficultyType, but a separate type, so values move between the two
   /// only by cast.
   /// </summary>
   public enum DifficultyTypeWithoutOff {
      Easy = 0,
      Medium = 1,
      Hard = 2,
   }

   public enum DifficultyValue {
      Off = 0,
      Low = 1,
      Normal = 2,
      High = 3,
   }

   public enum DifficultyYield {
      Rich = 0,
      Normal = 1,
      Poor = 2,
   }

   public enum GameModeId {
      Invalid = 0,
      Survival = 1,
      Creative = 2,
      Freedom = 3,
      Debug = 100,
   }

   public enum GameZones {
      All = 0,
      PvP = 1,
      PvE = 2,
   }

   public enum SpawnLocalMode {
      Always = 0,
      PvP = 1,
      PvE = 2,
      Never = 3,
   }

   /// <summary>
   /// Members combine by bitwise OR. Local is 2|4 = 6, Global is 8|16 = 24, and All is 6|24 = 30,
   /// which leaves out GlobalVirtual (1) and GlobalEverywhere (32).
   /// </summary>
   [Flags]
   public enum TradingTypes {
      None = 0,
      GlobalVirtual = 1,
      LocalPlayerToPlayer = 2,
      LocalPlayerToSystem = 4,
      GlobalPlayerToPlayer = 8,
      GlobalPlayerToSystem = 16,
      GlobalEverywhere = 32,
      Local = LocalPlayerToPlayer | LocalPlayerToSystem,
      Global = GlobalPlayerToPlayer | GlobalPlayerToSystem,
      Player2Player = LocalPlayerToPlayer | GlobalPlayerToPlayer,
      Player2System = LocalPlayerToSystem | GlobalPlayerToSystem,
      All = Local | Global,
   }

   public enum UndergroundBpSpawnPermission {
      Always = 0,
      PvE = 1,
      Never = 2,
   }
}
