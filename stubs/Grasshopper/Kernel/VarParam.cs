// Stand-in for the host SDK's older variable-parameter interface and its event arguments, the
// manager it configures, parameter name constructors, GH_IO's serialisable interface and undo actions.
using System;

namespace Grasshopper.Kernel
{
    public enum GH_VarParamSide { Input, Output }

    public partial class GH_VarParamEventArgs : EventArgs
    {
        public GH_VarParamEventArgs(GH_VarParamSide side, int index) { Side = side; Index = index; }
        public GH_VarParamSide Side { get; }
        public int Index { get; }
    }

    public partial interface IGH_VarParamComponent
    {
        bool IsInputVariable { get; }
        bool IsOutputVariable { get; }
        bool IsVariableParam(GH_VarParamEventArgs e);
        IGH_Param ConstructVariable(GH_VarParamEventArgs e);
        void ManagerConstructed(GH_VarParamSide side, GUI.GH_VariableParameterManager manager);
        void ParametersModified(GH_VarParamSide side);
    }

    /// <summary>Names parameters from a format with an increasing number: "G{0}" gives G0, G1, ...</summary>
    public partial class GH_IncrementalParamNameConstructor
    {
        public GH_IncrementalParamNameConstructor(string format, int start) { Format = format; Start = start; }
        public string Format { get; }
        public int Start { get; }
        public string Name(int index) => string.Format(Format, Start + index);
    }
}

namespace Grasshopper.GUI
{
    /// <summary>The canvas tool that adds and removes parameters; it only carries the name constructor here.</summary>
    public partial class GH_VariableParameterManager
    {
        public object NameConstructor { get; set; }
    }
}

namespace GH_IO
{
    public partial interface GH_ISerializable
    {
        bool Write(Serialization.GH_IWriter writer);
        bool Read(Serialization.GH_IReader reader);
    }
}

namespace Grasshopper.Kernel.Undo.Actions
{
    /// <summary>Undo actions are kept by the host's undo server; the stand-in keeps only record names (see RecordUndoEvent).</summary>
    internal static class UndoActions { }
}

namespace Grasshopper.Kernel.Types
{
    /// <summary>An editor for a goo value in the host's data viewer; none here.</summary>
    public partial interface IGH_GooProxy { }
}

namespace Grasshopper.Kernel.Types
{
    /// <summary>Type identifiers for quick type tests.</summary>
    public static partial class GH_TypeLib
    {
        public static readonly Guid id_string = typeof(string).GUID;
        public static readonly Guid id_gh_string = typeof(GH_String).GUID;
    }
}
