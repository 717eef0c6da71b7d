/*
 * Generates N seeded random integers, numbers or points between two bounds, with the kind of value
 * chosen from the component's context menu. The chosen kind is kept in _type. Changing it through
 * Type records an undo step, rebuilds the two bound inputs and the output as parameters of the
 * matching type while keeping their wires, and refreshes the label under the component.
 * SolveInstance branches on the same kind, so the parameters and the solving stay in step. The
 * kind is saved as an integer and restored before the base serialisation runs, so the stored
 * parameter data is loaded into parameters of the right type.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;

namespace XformComponents
{
  public class Component_RandomVariableTypes : GH_Component, IGH_VariableParameterComponent
  {
    #region Constructor

    public Component_RandomVariableTypes()
      : base("随机 扩展", "RndEx", "在极端之间生成随机数据。", "Sets", "Sequence")
    {
      // Sets the label for the default Integer kind, because the Type setter that normally
      // refreshes it does not run during construction.
      UpdateMessage();
    }

    #endregion

    #region Component overrides

    public override Guid ComponentGuid
    {
      get { return new Guid("{A12DDDBF-BB49-4EF4-AEB8-5653BC882CBD}"); }
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.hidden; }
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddIntegerParameter("最小", "L0", "下限", GH_ParamAccess.item, 0);
      pManager.AddIntegerParameter("最大", "L1", "上限", GH_ParamAccess.item, 100);
      pManager.AddIntegerParameter("总数", "N", "要生成的值数", GH_ParamAccess.item, 10);
      pManager.AddIntegerParameter("种子", "S", "随机种子", GH_ParamAccess.item, 0);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddIntegerParameter("值", "V", "随机值", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess da)
    {
      int N = 0, S = 0;
      // Count and seed are read first because every kind needs them. A missing value, or a count
      // of zero or less, ends the solve with no output.
      if (!da.GetData(2, ref N)) return;
      if (!da.GetData(3, ref S)) return;
      if (N <= 0) return;

      // A fixed seed makes the sequence repeat, so the same S and N give the same values on every
      // solve.
      var rnd = new Random(S);
      switch (Type)
      {
        case RandomType.Integer:
        {
          int L0 = 0, L1 = 0;
          if (!da.GetData(0, ref L0)) return;
          if (!da.GetData(1, ref L1)) return;

          var V = new List<int>(N);
          // Random.Next excludes its upper bound, so L0 = 0 and L1 = 100 give values from 0 to 99,
          // never 100.
          for (int i = 0; i < N; i++)
            V.Add(rnd.Next(L0, L1));

          da.SetDataList(0, V);
        }
          break;

        case RandomType.Double:
        {
          double L0 = 0.0, L1 = 0.0;
          if (!da.GetData(0, ref L0)) return;
          if (!da.GetData(1, ref L1)) return;

          var V = new List<double>(N);
          // NextDouble lies in [0, 1). For example, L0 = 2, L1 = 6 and a draw of 0.25 give 2 +
          // 0.25 * 4 = 3, and L1 itself is never reached.
          for (int i = 0; i < N; i++)
            V.Add(L0 + rnd.NextDouble()*(L1 - L0));

          da.SetDataList(0, V);
        }
          break;

        case RandomType.Point:
        {
          var P0 = Point3d.Origin;
          var P1 = Point3d.Origin;
          if (!da.GetData(0, ref P0)) return;
          if (!da.GetData(1, ref P1)) return;

          var V = new List<Point3d>(N);
          // Each coordinate takes its own draw, in x, y, z order, so the points fill the
          // axis-aligned box with corners P0 and P1 rather than lying on the line between them.
          for (int i = 0; i < N; i++)
          {
            double x = P0.X + rnd.NextDouble()*(P1.X - P0.X);
            double y = P0.Y + rnd.NextDouble()*(P1.Y - P0.Y);
            double z = P0.Z + rnd.NextDouble()*(P1.Z - P0.Z);
            V.Add(new Point3d(x, y, z));
          }

          da.SetDataList(0, V);
        }
          break;
      }
    }

    #endregion

    #region Dropdown menu handling

    protected override void AppendAdditionalComponentMenuItems(System.Windows.Forms.ToolStripDropDown menu)
    {
      // Each item is checked only when it matches the current Type, so the menu shows which kind
      // is active.
      Menu_AppendItem(menu, "整数(&I)", IntegerClicked, true, Type == RandomType.Integer);
      Menu_AppendItem(menu, "数值(&N)", NumberClicked, true, Type == RandomType.Double);
      Menu_AppendItem(menu, "点", PointClicked, true, Type == RandomType.Point);
    }

    /// <summary>
    /// All three handlers first set Type, which swaps the parameters and expires the solution
    /// without recomputing. They then call ExpireSolution(true) to run the new solve.
    /// </summary>
    private void IntegerClicked(object sender, EventArgs e)
    {
      Type = RandomType.Integer;
      ExpireSolution(true);
    }

    private void NumberClicked(object sender, EventArgs e)
    {
      Type = RandomType.Double;
      ExpireSolution(true);
    }

    private void PointClicked(object sender, EventArgs e)
    {
      Type = RandomType.Point;
      ExpireSolution(true);
    }

    #endregion

    #region Special properties

    public enum RandomType
    {
      Integer,
      Double,
      Point
    }

    /// <summary>
    /// Integer is the default, matching the integer parameters registered in RegisterInputParams
    /// and RegisterOutputParams.
    /// </summary>
    private RandomType _type = RandomType.Integer;

    public RandomType Type
    {
      get { return _type; }
      set
      {
        // Choosing the kind that is already active does nothing, so no undo record is made and no
        // parameters are rebuilt.
        if (_type == value)
          return;

        // The undo record is taken before the field changes, so undoing returns to the previous
        // kind.
        RecordUndoEvent("类型更改");
        _type = value;

        switch (_type)
        {
          case RandomType.Integer:
            SwapParameters<Param_Integer>();
            break;
          case RandomType.Double:
            SwapParameters<Param_Number>();
            break;
          case RandomType.Point:
            SwapParameters<Param_Point>();
            break;
        }

        UpdateMessage();
        ExpireSolution(false);
      }
    }

    private void UpdateMessage()
    {
      switch (_type)
      {
        case RandomType.Integer:
          Message = "整数";
          break;
        case RandomType.Double:
          Message = "数值";
          break;
        case RandomType.Point:
          Message = "点";
          break;
        // Catches integers read from a file that match no enum member.
        default:
          Message = "未知";
          break;
      }
    }

    #endregion

    /// <summary>
    /// Only input slots 0 and 1 and output slot 0 are replaced. Count and seed keep their integer
    /// parameters for every kind.
    /// </summary>
    private void SwapParameters<TNew>() where TNew : IGH_Param, new()
    {
      IGH_Param i0 = new TNew(); //New input L0
      IGH_Param i1 = new TNew(); //New input L1
      IGH_Param o0 = new TNew(); //New output V

      CopySettings(Params.Input[0], i0);
      CopySettings(Params.Input[1], i1);
      CopySettings(Params.Output[0], o0);

      // Wires are moved while the old parameters are still registered, so both ends of each
      // connection exist during the move.
      MoveConnections(Params.Input[0], i0);
      MoveConnections(Params.Input[1], i1);
      MoveConnections(Params.Output[0], o0);

        // Dispose of old parameters and replace them.
      Params.UnregisterInputParameter(Params.Input[0]);
      // Slot 0 is completed before Input[1] is read. After unregistering and re-registering at
      // index 0, Input[1] again refers to the old upper-bound parameter.
      Params.RegisterInputParam(i0, 0);
      Params.UnregisterInputParameter(Params.Input[1]);
      Params.RegisterInputParam(i1, 1);
      Params.UnregisterOutputParameter(Params.Output[0]);
      Params.RegisterOutputParam(o0, 0);

      Params.OnParametersChanged();
      ExpireSolution(false);
    }

    private void CopySettings(IGH_Param source, IGH_Param target)
    {
      target.Name = source.Name;
      target.NickName = source.NickName;
      target.Description = source.Description;
      target.Access = source.Access;
      target.DataMapping = source.DataMapping;
      target.Locked = source.Locked;
      target.Optional = source.Optional;
    }

    private void MoveConnections(IGH_Param param0, IGH_Param param1)
    {
      // The loop always takes index 0 because each removal shortens the source list. It ends when
      // the old parameter has no sources left.
      while (param0.SourceCount > 0)
      {
        var src = param0.Sources[0];
        param0.RemoveSource(src);
        param1.AddSource(src);
      }

      // The loop depends on ReplaceSource removing the recipient from param0.Recipients. Each
      // downstream parameter then reads from param1 instead.
      while (param0.Recipients.Count > 0)
        param0.Recipients[0].ReplaceSource(param0, param1);
    }

    #region Read/Write

    public override bool Write(GH_IO.Serialization.GH_IWriter writer)
    {
      // Stored as an integer under the key RandomType, which Read casts back to the enum.
      writer.SetInt32("RandomType", (int) _type);
      UpdateMessage();
      return base.Write(writer);
    }

    public override bool Read(GH_IO.Serialization.GH_IReader reader)
    {
      // The field is set and the parameters are swapped to the matching type without an undo
      // record; the base read then restores the stored parameter data.
      _type = (RandomType) reader.GetInt32("RandomType");
      // The swap also runs for Integer, so the constructor's parameters are replaced with fresh
      // ones of the same type before base.Read fills them.
      switch (_type)
      {
        case RandomType.Integer:
          SwapParameters<Param_Integer>();
          break;
        case RandomType.Double:
          SwapParameters<Param_Number>();
          break;
        case RandomType.Point:
          SwapParameters<Param_Point>();
          break;
      }
      UpdateMessage();
      return base.Read(reader);
    }

    #endregion

    // We don't support the IGH_VariableParameterComponent interface.
    bool IGH_VariableParameterComponent.CanInsertParameter(GH_ParameterSide side, int index)
    {
      // Every member of the interface refuses or returns null, so the parameter layout changes
      // only through Type.
      return false;
    }

    bool IGH_VariableParameterComponent.CanRemoveParameter(GH_ParameterSide side, int index)
    {
      return false;
    }

    IGH_Param IGH_VariableParameterComponent.CreateParameter(GH_ParameterSide side, int index)
    {
      return null;
    }

    bool IGH_VariableParameterComponent.DestroyParameter(GH_ParameterSide side, int index)
    {
      return false;
    }

    void IGH_VariableParameterComponent.VariableParameterMaintenance()
    {
    }
  }
}
