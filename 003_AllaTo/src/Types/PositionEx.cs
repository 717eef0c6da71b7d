/*
 * Pairs a Tekla Position with a Rhino up vector, as plain fields.
 */
using Tekla.Structures.Model;
using Rhino;
using Rhino.Geometry;

namespace AllaTo.Types
{
    public class PositionEx
    {
        public Position Position;
        public Vector3d UpVector ;
    }
}
