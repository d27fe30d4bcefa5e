/*
 * Kinds of PDA chapter; Undefined comes first, so it is the zero default.
 */
namespace Eleon.Pda;

  public enum ChapterCategory
  {
    Undefined,
    Tutorial,
    FAQ,
    SoloMission,
    FactionMission,
    PolarisMission,
    TalonMission,
    ZiraxMission,
    UCHMission,
    JourneyBook
  }
