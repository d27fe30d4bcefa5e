/*
 * Guiding kinds; Default comes first, so default(GuidingType) yields it.
 */
namespace Eleon.Pda;

public enum GuidingType
{
  Default,
  Destination,
  Beacon,
  TempIndoor,
  Waypoint,
  DiscardWaypoint,
}
