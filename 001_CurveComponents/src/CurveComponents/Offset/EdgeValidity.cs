/*
 * Enumerates five edge states, with Unset as the default value 0.
 */
namespace CurveComponents.Offset
{
  public enum EdgeValidity
  {
    Unset,
    Valid,
    AntiParallel,
    Intersecting,
    TooClose,
  }
}
