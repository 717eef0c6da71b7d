// Stand-in for the host SDK's parameters: prompts, angle inputs and named values.
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Grasshopper.Kernel.Parameters;

namespace Grasshopper.Kernel
{
    public enum GH_GetterResult { success, accept, cancel }

    public abstract partial class GH_PersistentParam<T>
    {
        protected virtual T InstantiateT() => (T)Activator.CreateInstance(typeof(T));
        /// <summary>Picking values in the viewport; there is no viewport here.</summary>
        protected virtual GH_GetterResult Prompt_Singular(ref T value) => GH_GetterResult.cancel;
        protected virtual GH_GetterResult Prompt_Plural(ref List<T> values) => GH_GetterResult.cancel;
        protected virtual ToolStripMenuItem Menu_CustomMultiValueItem() => null;
    }

    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddAngleParameter(string name, string nickname, string description, GH_ParamAccess access, double @default) =>
                Add(new Param_Number(), name, nickname, description, access, new object[] { @default });
        }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Number
    {
        /// <summary>Angles typed in degrees rather than radians.</summary>
        public bool UseDegrees { get; set; }
    }

    public partial class Param_Integer
    {
        public List<KeyValuePair<string, int>> NamedValues { get; } = new List<KeyValuePair<string, int>>();
        public void AddNamedValue(string name, int value) => NamedValues.Add(new KeyValuePair<string, int>(name, value));
    }
}
