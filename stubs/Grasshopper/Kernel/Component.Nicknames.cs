// Stand-in for the host SDK: nickname invention from a list of names, and the canvas tool that
// adds parameters to a component of the older variable-parameter interface.
using System.Collections.Generic;
using System.Linq;

namespace Grasshopper.Kernel
{
    public partial class GH_ComponentParamServer
    {
        /// <summary>The first nickname made of the given characters that is not in the list of used ones.</summary>
        public static string InventUniqueNickname(string characters, IList<string> existing) =>
            InventUniqueNickname(characters, existing.Select(n => (IGH_Param)new Parameters.Param_GenericObject { NickName = n }));
    }
}

namespace Grasshopper.GUI
{
    using Grasshopper.Kernel;

    public partial class GH_VariableParameterManager
    {
        public GH_VariableParameterManager(IGH_VarParamComponent owner, GH_VarParamSide side) { Owner = owner; Side = side; owner.ManagerConstructed(side, this); }
        public IGH_VarParamComponent Owner { get; }
        public GH_VarParamSide Side { get; }

        /// <summary>Adds a parameter at the end of the side, as the canvas does when the user asks for one.</summary>
        public bool AddParameter()
        {
            var c = (IGH_Component)Owner;
            var list = Side == GH_VarParamSide.Input ? c.Params.Input : c.Params.Output;
            var e = new GH_VarParamEventArgs(Side, list.Count);
            if (!(Side == GH_VarParamSide.Input ? Owner.IsInputVariable : Owner.IsOutputVariable) || !Owner.IsVariableParam(e)) return false;
            var p = Owner.ConstructVariable(e);
            if (p == null) return false;
            if (NameConstructor is GH_StringPattern names && string.IsNullOrEmpty(p.NickName))
            {
                names.Reset();
                var used = new HashSet<string>(list.Select(x => x.NickName));
                string n;
                do n = names.Next(); while (used.Contains(n));
                p.NickName = n;
            }
            if (Side == GH_VarParamSide.Input) c.Params.RegisterInputParam(p); else c.Params.RegisterOutputParam(p);
            Owner.ParametersModified(Side);
            c.ExpireSolution(false);
            return true;
        }
    }
}
