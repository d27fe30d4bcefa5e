/*
 * Reward kinds; there is no Undefined member, so an unset value reads as Item.
 */
namespace Eleon.Pda;

public enum RewardType
{
  Item,
  XP,
  UP,
  LevelIncrease,
  LevelTarget,
  ReputationTarget,
  Reputation,
  DropBox,
}
