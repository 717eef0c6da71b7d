// Stand-in for the host SDK: the angle setting of generic parameters (degrees or radians, picked from the menu).
using System.Windows.Forms;
using GH_IO.Serialization;

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_GenericObject
    {
        public bool AngleParameter { get; set; }
        public bool UseDegrees { get; set; }

        public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
        {
            base.AppendAdditionalMenuItems(menu);
            if (!AngleParameter) return;
            Menu_AppendItem(menu, "Degrees", (s, e) => { UseDegrees = true; ExpireSolution(true); }, true, UseDegrees);
            Menu_AppendItem(menu, "Radians", (s, e) => { UseDegrees = false; ExpireSolution(true); }, true, !UseDegrees);
        }
        public override bool Write(GH_IWriter writer)
        {
            if (AngleParameter) writer.SetBoolean("UseDegrees", UseDegrees);
            return base.Write(writer);
        }
        public override bool Read(GH_IReader reader)
        {
            var degrees = false;
            if (reader.TryGetBoolean("UseDegrees", ref degrees)) UseDegrees = degrees;
            return base.Read(reader);
        }
    }
}
