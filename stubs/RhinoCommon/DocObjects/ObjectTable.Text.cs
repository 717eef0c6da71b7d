// Stand-in for the geometry library's object table: text added as a text annotation.
using System;
using Rhino.Display;
using Rhino.Geometry;

namespace Rhino.DocObjects.Tables
{
    public partial class ObjectTable
    {
        public Guid AddText(Text3d text3d, ObjectAttributes attributes) => Add(new TextEntity(text3d.Text, text3d.TextPlane, text3d.Height), attributes);
    }
}
