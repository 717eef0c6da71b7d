/*
 * Enumerates two node kinds, and Offset is the default value.
 */
namespace CurveComponents.Offset
{
  public enum NodeType
  {
    Offset,
    Cross,
  }
}
