// Stand-in for the geometry library's document: adding a text dot object as it is.
namespace Rhino.DocObjects.Tables
{
    public partial class ObjectTable
    {
        public System.Guid AddTextDot(Geometry.TextDot dot, ObjectAttributes attributes) => Add(dot, attributes);
    }
}
