/*
 * Scenario event kinds, numbered by position with StartMatch as zero, so inserting a member shifts
 * every later value.
 */
namespace Eleon.Pda;

public enum ScenarioEventType
{
  StartMatch,
  GameStart,
  MissionFailed,
  MissionSuccess,
  GameReset,
  ResetHud,
  NpcCorePlaced,
  NpcCoreDestroyed,
  PlayerCorePlaced,
  PlayerCoreDestroyed,
  PlayerJoined,
  PlayerLeft,
  CapturedTimerUpdate,
  PdaTaskChanged,
  PdaActionCompleted,
  PdaProgressAction,
  EntityKilled,
  WaveDestroyed,
  UpdateActionTimer,
}
