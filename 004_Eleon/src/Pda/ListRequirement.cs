namespace Eleon.Pda;

  /// <summary>
  /// This ListRequirement enum can be used to determine if a required sub goal for a PDA task needs only one
  /// or all of the tasks completed.
  /// </summary>
  public enum ListRequirement
  {
    Undefined,
    NeedAll,
    NeedOne,
  }
