/*
 * Conditions that can restrict a PDA chapter; Undefined comes first and is therefore the default
 * value.
 */
namespace Eleon.Pda;

  public enum ChapterRestriction
  {
    Undefined,
    Always,
    ByLevel,
    WhenRewarded,
    ByReputation,
    ByPlayfield,
    ByPlayfieldType,
    ChapterActivation,
    PdaReferral,
    ByCredits,
    Never,
    WhenChecked,
    WhileCompleted,
  }
