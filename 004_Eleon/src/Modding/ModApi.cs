/*
 * Declares the contract between the game and a mod: a mod implements IMod, and Init hands it an
 * IModApi whose properties lead to the playfield, network, GUI, PDA, scripting, sound and
 * application services. The enums and delegates that follow are the shared vocabulary those calls
 * pass, such as entity types, faction groups, app folders and game event kinds. Several enum
 * values are stored elsewhere as single bytes, so their numbers matter as much as their names.
 * Everything here is an interface, struct, enum or delegate, so behavior lives in the implementing
 * code.
 */
using Eleon;
using Eleon.Modding;

using System;
using System.Collections.Generic;
using System.Collections;
using System.Reflection;
using System.ComponentModel;
using ProtoBuf;
using UnityEngine;


#region interfaces
namespace Eleon.Modding {
	// API implemented by mod
	public interface IMod {
		/// <summary>
		/// The IModApi argument is the mod's entry point to every other service, so a mod that
		/// needs the services later has to keep this reference, since IMod offers nothing else to
		/// reach them.
		/// </summary>
		void Init(IModApi modAPI);
		/// <summary>
		/// Counterpart of Init, the place for a mod to undo what it set up there, such as
		/// subscriptions to GameEvent or the IApplication events.
		/// </summary>
		void Shutdown();
	}

	// API provided to the mod by the server
	public interface IModApi {
		/// <summary>
		/// ClientPlayfield and PDA are the only members here with a setter; the other services are
		/// read-only.
		/// </summary>
		IPlayfield     ClientPlayfield { get; set; }
		INetwork       Network         { get; }
		IGui           GUI             { get; }
		IPda           PDA             { get; set; }
		IScript        Scripting       { get; }
		ISoundPlayer   SoundPlayer     { get; }
		IApplication   Application     { get; }

		/// <summary>
		/// Handlers get a GameEventType plus up to five untyped arguments that default to null, so
		/// each handler must cast them according to the event type it receives.
		/// </summary>
		event GameEventDelegate GameEvent;
		
		void Log(string text);
		void LogWarning(string text);
		void LogError(string text);
	}

	public interface INetwork {
		/// <summary>
		/// playfieldName and data swap places between SendToDedicatedServer and
		/// SendToPlayfieldServer, so positional calls must follow each signature exactly.
		/// </summary>
		bool SendToDedicatedServer(string receiver, byte[] data, string playfieldName);
		bool SendToPlayfieldServer(string receiver, string playfieldName, byte[] data);
		bool SendToPlayer(string receiver, int playerEntityId, byte[] data);
		
		/// <summary>
		/// One callback per packet source: dedicated and playfield packets share
		/// ModDataReceivedDelegate, while client packets use PlayerDataReceivedDelegate.
		/// </summary>
		bool RegisterReceiverForDediPackets(ModDataReceivedDelegate callback);
		bool RegisterReceiverForPlayfieldPackets(ModDataReceivedDelegate callback);
		bool RegisterReceiverForClientPackets(PlayerDataReceivedDelegate callback);
	}

	public interface IGui {
		bool IsWorldVisible { get; }
		/// <summary>
		/// Called with text only, the message uses priority 0 and a duration of 3.
		/// </summary>
		void ShowGameMessage(string text, int prio = 0, float duration = 3f);
		bool ShowDialog(DialogConfig config, DialogActionHandler handler, int customValue);
	}

	public interface IPda {
		void SpawnDropBox(Eleon.Pda.RewardData reward, Vector3 dropPosition, int dropHeight = 20);
		
		uint CreateWaveAttack(Eleon.Pda.WaveStartData waveStart);

		void GiveReward(Eleon.Pda.RewardData reward, int playerId);

		/// <summary>
		/// ShowPdaMessage and SetMapMarker both default playerId to -1 when it is omitted.
		/// </summary>
		void ShowPdaMessage(string message, float duration = 5f, bool hasPrio = false, bool cleanupFirst = false, int playerId = -1);
		void ShowPdaDialog(string message, ModApiDialogButtons buttons);
		void ShowPdaChapterBriefing(Eleon.Pda.ChapterData chapterData, bool noSkipButton = false, bool noChapterActivation = false);

		int  CreateId(string title);
		void Activate(bool reset = false);

		string    GetBlockName(object blockVal);
		/// <summary>
		/// Both overloads return a Vector3 and also fill worldPos; one looks the structure up by
		/// name, the other by entity id.
		/// </summary>
		Vector3   GetBlockLocation(string name, string blockName, out Vector3 worldPos);
		Vector3   GetBlockLocation(int entityId, string blockName, out Vector3 worldPos);
		Vector3   GetPoiLocation(string poiName);

		int GetPoiEntityId(string poiName);

		int  SpawnPrefabAtBlock(string poiName, string blockName, string prefabName, float height);
		int  SpawnPrefabAtPosition(string prefabName, Vector3 position);
		int  SpawnEntityAtPosition(Vector3 position, string className, string faction, int height = 0, bool bTerrain = true, int attachToEntity = -1);

		void SetMapMarker(bool activate, Vector3 position, string markerName, int distance, int playerId = -1);

		VectorInt3 GetVectorInt3FromGameEvent(object inVec);
		
		/// <summary>
		/// Timers are addressed by the string id, so StartTimer and StopTimer must pass the same id
		/// given to CreateTimer; bImmediate defaults to false.
		/// </summary>
		void CreateTimer(string id, float duration, System.Action timerAction, bool bImmediate = false);
		void StartTimer(string id);
		void StopTimer(string id);
		void KillAllTimers();

		IPlayfield GetPlayfieldByPlanetType(string planetType);
	}
	
	public interface IApplication {
		GameState State { get; }
		ApplicationMode Mode { get; }

		/// <summary>
		/// Takes one of the AppFolder values declared further down.
		/// </summary>
		string GetPathFor(AppFolder appFolder);
		IPlayer LocalPlayer { get; }

		IPlayfieldDescr[] GetAllPlayfields();
		Dictionary<int, List<string>> GetPfServerInfos();
		ulong GameTicks { get; }

		IEnumerable<int> GetPlayerEntityIds();
		/// <summary>
		/// The result is a nullable PlayerData, so callers must handle a null result before reading
		/// its value.
		/// </summary>
		PlayerData? GetPlayerDataFor(int playerEntityId);

		void SendChatMessage(MessageData chatMsgData);
		
		bool ShowDialogBox(int playerEntityId, DialogConfig config, DialogActionHandler actionHandler, int customValue);
		/// <summary>
		/// GetStructure and GetStructures deliver their data through the callback, not the return
		/// value; the bool return is separate from the result.
		/// </summary>
		bool GetStructure(int entityId, Action<GlobalStructureInfo> resultCallback);
		/// <summary>
		/// The faction and entity type arguments are nullable, so a caller may pass null for
		/// either.
		/// </summary>
		bool GetStructures(string playfieldName, FactionData? factionData, EntityType? entityType, Action<IEnumerable<GlobalStructureInfo>> resultCallback);

		// storages a mapping stringTypename -> intID of blocks and items. An ID might be used for more than one dataset.
		Dictionary<string, int> GetBlockAndItemMapping(); // this is a big dictionary, don't ask it too often.
		
		/// <summary>
		/// Load and unload share PlayfieldDelegate, and Update and FixedUpdate share
		/// UpdateDelegate, so one handler method can serve both events of a pair.
		/// </summary>
		event PlayfieldDelegate OnPlayfieldLoaded;
		event PlayfieldDelegate OnPlayfieldUnloading;

		event UpdateDelegate Update;
		event UpdateDelegate FixedUpdate;

		event GamEnteredEventHandler GameEntered;
		event ChatMessageSentEventHandler ChatMessageSent;
	}

	public interface IEntity {
		int Id { get; }
		string Name { get; }
		FactionData Faction { get; }
		Vector3 Position { get; set; }
		Vector3 Forward { get; }
		Quaternion Rotation { get; set; }
		bool IsLocal { get; }
		bool IsProxy { get; }
		bool IsPoi { get; }

		int BelongsTo { get; } // Gets the player id of the entity that this entity belongs to. No IApplication.GetPlayerXXX need
		int DockedTo { get; }

		EntityType Type { get; }
		
		IStructure Structure { get; }
		
		void DamageEntity(int damageAmount, int damageType);

		// Platform movement
		void MoveForward(float speed); // Walk function, parameter between 0 .. 1
		void Move(Vector3 direction); // Parameter between -1 .. 1 for (+-)X (+-)Y (+-)Z
		void MoveStop();
		
		bool LoadFromDSL();
	}
}
#endregion

#region block
namespace Eleon.Modding {
	/// <summary>
	/// Value type with public fields, so each copy of a BlockPosColor is independent of the one it
	/// came from.
	/// </summary>
	public struct BlockPosColor
	{
		public VectorInt3 Pos;
		public int ColorIndex;
	}

	public interface IBlock
	{
		/// <summary>
		/// All four parameters are nullable and optional, so a call can name only the ones it
		/// supplies; Get returns all four through out parameters.
		/// </summary>
		void Set(int? type = null, int? shape = null, int? rotation = null, bool? active = null);
		void Get(out int type, out int shape, out int rotation, out bool active);
		int GetDamage();
		void SetDamage(int damage);
		int GetHitPoints();
		IBlock ParentBlock { get; }
		/// <summary>
		/// The texture and color methods list sides as top, bottom, north, south, west, east, which
		/// differs from BlockSide, where West is 3 and South is 4; map sides by name, not by
		/// position.
		/// </summary>
		void GetTextures(out int top, out int bottom, out int north, out int south, out int west, out int east);
		void SetTextures(int? top, int? bottom, int? north, int? south, int? west, int? east);
		void SetTextureForWholeBlock(int texIdx);
		void GetColors(out int top, out int bottom, out int north, out int south, out int west, out int east);
		void SetColors(int? top, int? bottom, int? north, int? south, int? west, int? east);
		void SetColorForWholeBlock(int colorIdx);
		int? LockCode { get; set; }
		string CustomName { get; }
		bool? GetSwitchState(int index = 0);
		bool? SetSwitchState(bool newState, int index = 0);
	}
}
#endregion

#region device
namespace Eleon.Modding {
	public interface ILight : IDevice
	{
		Color GetColor();
		void SetColor(Color color);
		float GetIntensity();
		void SetIntensity(float intensity);
		float GetRange();
		void SetRange(float range);
		LightType GetLightType();
		void SetLightType(LightType lightType);
		/// <summary>
		/// GetBlinkData returns its three values through out parameters in the same order
		/// SetBlinkData takes them.
		/// </summary>
		void GetBlinkData(out float blinkInterval, out float blinkLength, out float blinkOffset);
		void SetBlinkData(float blinkInterval, float blinkLength, float blinkOffset);
		float GetSpotAngle();
		void SetSpotAngle(float spotAngle);
	}
	
	public interface ILcd : IDevice
	{
		Color GetTextColor();
		void SetTextColor(Color color);
		void SetText(string text);
		string GetText();
		Color GetBackgroundColor();
		void SetBackgroundColor(Color color);
		int GetFontSize();
		void SetFontSize(int fontSize);
	}
	
	
	public interface IContainer : IDevice
	{
		void Clear();
		bool Contains(int type);
		int GetTotalItems(int type);

		// return exceeding/not fittting amount
		int AddItems(int type, int count);
		int RemoveItems(int type, int count);

		/// <summary>
		/// GetContent and SetContent exchange the container's whole content as a list of ItemStack.
		/// </summary>
		List<ItemStack> GetContent();
		void SetContent(List<ItemStack> content);

		float VolumeCapacity { get; set; }
		float DecayFactor { get; set; }
	}
	
	
	/// <summary>
	/// Positions are read by index, so valid indices run from 0 to Count - 1.
	/// </summary>
	public interface IDevicePosList
	{
		int Count { get; }
		VectorInt3 GetAt(int index);
	}
}
#endregion

#region enums
namespace Eleon.Modding
{
	public enum AppFolder
	{
		Root = 0,
		Content = 1,
		SaveGame = 2,
		Mod = 3,
		ActiveScenario = 4,
		Cache = 5,
		Dedicated = 6,
	}

	/// <summary>
	/// Type of IApplication.Mode.
	/// </summary>
	public enum ApplicationMode
	{
		SinglePlayer = 0,
		Client = 1,
		DedicatedServer = 2,
		PlayfieldServer = 3,
	}

	/// <summary>
	/// Type of IApplication.State.
	/// </summary>
	public enum GameState
	{
		NotRunning = 0,
		Loading = 1,
		Running = 2,
	}
}

namespace Eleon
{
	/// <summary>
	/// Backed by a byte, as is SenderType below, so every value must lie between 0 and 255.
	/// </summary>
	public enum MsgChannel : byte
	{
		Global = 0,
		Faction = 1,
		Alliance = 2,
		SinglePlayer = 3,
		Server = 4,
	}

	public enum SenderType : byte
	{
		Unknown = 0,
		Player = 1,
		ServerPrio = 2,
		ServerInfo = 3,
		ServerForward = 4,
		System = 5,
	}
}

[Obfuscation]
public enum BlockFunction
{
	Undefined = 0,
	Powered = 1,
	Unlock = 2,
	Open = 3,
}

public enum BlockSide : byte
{
	Top = 0,
	Bottom = 1,
	North = 2,
	West = 3,
	South = 4,
	East = 5,
}

[Obfuscation]
public enum BlockSignalType
{
	None = 0,
	On = 1,
	Off = 2,
	OnOff = 3,
}

/// <summary>
/// NoData is -1, one below None, and is the only negative value in this enum.
/// </summary>
public enum CoreType
{
	NoData = -1,
	None = 0,
	Player = 1,
	Admin = 2,
	NoFaction = 3,
	NoFactionAdmin = 4,
	NPC = 5,
	NPCAdmin = 6,
}

public enum DeviceTypeName
{
	All_NOT_USED_YET = 0,
	AmmoCntr = 1,
	Container = 2,
	Fridge = 3,
	HarvestCntr = 4,
	LCD = 5,
	Light = 6,
	Portal = 7,
	Teleporter = 8,
}

[Obfuscation]
public enum EntityType
{
	Unknown = 0,
	Player = 1,
	BA = 2,
	CV = 3,
	SV = 4,
	HV = 5,
	AstRes = 6,
	AstVoxel = 7,
	EscapePod = 8,
	Animal = 9,
	Turret = 10,
	Item = 11,
	PlayerDrone = 12,
	Trader = 13,
	UnderRes = 14,
	EnemyDrone = 15,
	PlayerBackpack = 16,
	DropContainer = 17,
	ExplosiveDevice = 18,
	PlayerBike = 19,
	PlayerBikeFolded = 20,
	Asteroid = 21,
	Civilian = 22,
	Cyborg = 23,
	TroopTransport = 24,
	MissionContainer = 25,
	Proxy = 26,
	TerrainPlaceable = 27,
	AstRingPlanet = 28,
}

/// <summary>
/// DynFaction1 to DynFaction5 share the numbers 9 to 13 with Pirates through Civilian, so a cast
/// from 9 cannot tell Pirates from DynFaction1 and ToString may return either name.
/// </summary>
[Obfuscation]
public enum FactionGroup : byte
{
	Faction = 0,
	Player = 1,
	Zirax = 2,
	Predator = 3,
	Prey = 4,
	Admin = 5,
	Talon = 6,
	Polaris = 7,
	Alien = 8,
	Pirates = 9,
	Kriel = 10,
	UCH = 11,
	Trader = 12,
	Civilian = 13,
	DynFaction1 = 9,
	DynFaction2 = 10,
	DynFaction3 = 11,
	DynFaction4 = 12,
	DynFaction5 = 13,
	DynFaction6 = 14,
	DynFaction7 = 15,
	DynFaction8 = 16,
	DynFaction9 = 17,
	DynFaction10 = 18,
	/// <summary>
	/// Main and NoFaction take the top two byte values, 254 and 255.
	/// </summary>
	Main = 254,
	NoFaction = 255,
}

[Obfuscation]
public enum FactionRole
{
	Founder = 0,
	Admin = 1,
	Member = 2,
	NotSet = 3,
}

/// <summary>
/// The highest value is 83, inside the byte range that ChapterActivationData needs when it writes
/// Check as a single byte.
/// </summary>
[Obfuscation]
public enum GameEventType
{
	None = 0,
	InventoryOpened = 1,
	InventoryClosed = 2,
	InventoryEmptied = 3,
	InventoryContains = 4,
	InventoryContainsCountOfItem = 5,
	ToolbarContains = 6,
	ConstructionQueueContains = 7,
	BlocksPlaced = 8,
	StructureSpawned = 9,
	WindowOpened = 10,
	WindowClosed = 11,
	ItemsPickedUp = 12,
	ItemsUsed = 13,
	ItemsConsumed = 14,
	ItemsUnlocked = 15,
	ItemsCrafted = 16,
	BlocksRemoved = 17,
	BlockDestroyed = 18,
	DevicePowered = 19,
	DeviceNamePowered = 20,
	DeviceUsed = 21,
	MainPowerSwitched = 22,
	ResourceDiscovered = 23,
	PoiDiscovered = 24,
	NearResource = 25,
	NearPoi = 26,
	NearUnit = 27,
	SubjectKilled = 28,
	Signal = 29,
	PlayfieldEntered = 30,
	PlayfieldTypeEntered = 31,
	GameStarted = 32,
	PlayerDied = 33,
	PlayerLevelUp = 34,
	SettingChanged = 35,
	StatusEffectApplied = 36,
	AttackedEntity = 37,
	KilledEntity = 38,
	EnterSVCockpit = 39,
	EnterGVCockpit = 40,
	PlacedConstructor = 41,
	PlacedFoodProcessor = 42,
	PlacedFuelTankInBase = 43,
	PlacedGeneratorInBase = 44,
	PlacedMedicinelabMS = 45,
	EscapePodHitGround = 46,
	OpenedBlueprintLibCreative = 47,
	OpenedBlueprintLibSurvival = 48,
	OpenedBlueprintLibSaveOverwrite = 49,
	OpenedBlueprintFactory = 50,
	OpenedEnergyNeedingObject = 51,
	OpenedConstructor = 52,
	OpenedOxygenGenerator = 53,
	CreatedBase = 54,
	CreatedSV = 55,
	CreatedGV = 56,
	CreatedCV = 57,
	LowOxygen = 58,
	LowFood = 59,
	PlantHarvested = 60,
	DrilledOrFilledBlocks = 61,
	OresDropped = 62,
	AttackedBlock = 63,
	StructureInEnemyTerritory = 64,
	BlockChanged = 65,
	AttackWave = 66,
	WaveDestroyed = 67,
	SetTimer = 68,
	NpcCorePlaced = 69,
	ShieldAttacked = 70,
	WaitAction = 71,
	DialogOption = 72,
	CreatedAstVoxel = 73,
	GameEnded = 74,
	StarClassEntered = 75,
	PlayerStatChanged = 76,
	DayNightChange = 77,
	PlayfieldLeft = 78,
	PlayfieldTypeLeft = 79,
	StatusEffectRemoved = 80,
	BiomeChanged = 81,
	InventoryOpenedPoi = 82,
	InventoryClosedPoi = 83,
}

[Obfuscation]
public enum PlayfieldType
{
	Undefined = 0,
	Planet = 1,
	Space = 2,
	Sun = 3,
	Moon = 4,
	GasGiant = 5,
}

[Obfuscation]
public enum SignalBehaviour
{
	Undefined = 0,
	Follow = 1,
	Toggle = 2,
	On = 3,
	Off = 4,
}
#endregion

namespace Eleon.Modding
{
	public delegate void EntityDelegate(IEntity entity);
	/// <summary>
	/// All five event arguments are optional objects defaulting to null, so raisers pass only as
	/// many as the event type uses.
	/// </summary>
	public delegate void GameEventDelegate(GameEventType type, object arg1 = null, object arg2 = null, object arg3 = null, object arg4 = null, object arg5 = null);
	public delegate void GamEnteredEventHandler(bool hasEntered);
	public delegate void ChatMessageSentEventHandler(MessageData chatMsgData);
	/// <summary>
	/// A dialog callback receives the pressed button index, a link id, the entered text, the player
	/// id and the customValue integer.
	/// </summary>
	public delegate void DialogActionHandler(int buttonIdx, string linkId, string inputContent, int playerId, int customValue);
}
