/*
 * Wraps a triangle solver as a Grasshopper component with six optional inputs: three angles and
 * the three sides opposite them. Before each solution, BeforeSolveInstance records whether each
 * angle input is set to degrees. SolveInstance converts those angles to radians and passes all six
 * values, with NaN for any left empty, to Trig. Any validation messages are reported as errors and
 * stop the solution; otherwise only the quantities Trig reports as known are written out.
 * TriangleTrigAttributes gives the component a fixed-size face showing a labelled triangle
 * diagram. That diagram fades out as the canvas zooms away.
 */
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using Grasshopper.Kernel.Parameters;
using Rhino;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using XformComponents.Properties;

namespace XformComponents
{
  public class TriangleTrig : GH_Component
  {
    /// <summary>
    /// Per-input degree flags, cached once per solution so each iteration doesn't re-read them from
    /// the parameters.
    /// </summary>
    bool _alphaDegrees;
    bool _betaDegrees;
    bool _gammaDegrees;

    public TriangleTrig()
      : base("三角形三角学", "Trig", "通用三角形三角学", "数学", "Trig")
    {
    }

    public override void CreateAttributes()
    {
      m_attributes = new TriangleTrigAttributes(this);
    }

    protected override Bitmap Icon => Resources.TriangleTrigonometry_24x24;
    public override GH_Exposure Exposure => GH_Exposure.quarternary | GH_Exposure.obscure;

    public override Guid ComponentGuid => new Guid("{92AF1A02-9B87-43A0-8C45-0CE1B81555EC}");

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddAngleParameter("α", "α", "(可选)α角度", GH_ParamAccess.item);
      pManager.AddAngleParameter("β", "β", "(可选)β角度", GH_ParamAccess.item);
      pManager.AddAngleParameter("γ", "γ", "(可选)γ角度", GH_ParamAccess.item);
      pManager.AddNumberParameter("A长度", "A", "(可选)A边的长度(与α相对)", GH_ParamAccess.item);
      pManager.AddNumberParameter("B长度", "B", "(可选)B边的长度(与β相对)", GH_ParamAccess.item);
      pManager.AddNumberParameter("C长度", "C", "(可选)C边的长度(与γ相对)", GH_ParamAccess.item);

      // Every input is optional, and nicknames are locked so they keep matching the Greek and side
      // labels drawn on the diagram.
      for (var i = 0; i < 6; i++)
      {
        pManager[i].MutableNickName = false;
        pManager[i].Optional = true;
      }
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddNumberParameter("α", "α", "已计算的α角", GH_ParamAccess.item);
      pManager.AddNumberParameter("β", "β", "已计算的β角", GH_ParamAccess.item);
      pManager.AddNumberParameter("γ", "γ", "已计算的γ角度", GH_ParamAccess.item);
      pManager.AddNumberParameter("A长度", "A", "已计算的A边长度", GH_ParamAccess.item);
      pManager.AddNumberParameter("B长度", "B", "已计算的B边长度", GH_ParamAccess.item);
      pManager.AddNumberParameter("C长度", "C", "已计算的C边长度", GH_ParamAccess.item);

      for (var i = 0; i < 6; i++)
        pManager[i].MutableNickName = false;
    }

    protected override void BeforeSolveInstance()
    {
      // AddAngleParameter registers Param_Number inputs, which is why the cast succeeds.
      // UseDegrees reflects the degrees option the user can set on that input.
      _alphaDegrees = ((Param_Number)Params.Input[0]).UseDegrees;
      _betaDegrees = ((Param_Number)Params.Input[1]).UseDegrees;
      _gammaDegrees = ((Param_Number)Params.Input[2]).UseDegrees;
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // NaN marks a value the user didn't supply, because GetData leaves the variable untouched
      // when an input is empty.
      var alpha = double.NaN;
      var beta = double.NaN;
      var gamma = double.NaN;
      var a = double.NaN;
      var b = double.NaN;
      var c = double.NaN;

      // Only angles that were actually supplied are converted. For example, 90 entered with
      // degrees on becomes π/2 ≈ 1.5708 before it reaches Trig.
      if (DA.GetData(0, ref alpha))
        if (_alphaDegrees)
          alpha = RhinoMath.ToRadians(alpha);

      if (DA.GetData(1, ref beta))
        if (_betaDegrees)
          beta = RhinoMath.ToRadians(beta);

      if (DA.GetData(2, ref gamma))
        if (_gammaDegrees)
          gamma = RhinoMath.ToRadians(gamma);

      // Side lengths go to Trig unchanged, with no unit conversion.
      DA.GetData(3, ref a);
      DA.GetData(4, ref b);
      DA.GetData(5, ref c);

      var trig = new Trig(alpha, beta, gamma, a, b, c);
      // A non-empty array from Validate means the inputs can't be solved. Each message becomes its
      // own error, and SolveAll is never called.
      var messages = trig.Validate();

      if (messages.Length > 0)
      {
        foreach (var message in messages)
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, message);

        return;
      }

      trig.SolveAll();

      // Outputs stay empty for any quantity Trig couldn't determine, rather than carrying NaN.
      if (trig.IsAlpha)
        DA.SetData(0, trig.Alpha);

      if (trig.IsBeta)
        DA.SetData(1, trig.Beta);

      if (trig.IsGamma)
        DA.SetData(2, trig.Gamma);

      if (trig.IsEdgeA)
        DA.SetData(3, trig.EdgeA);

      if (trig.IsEdgeB)
        DA.SetData(4, trig.EdgeB);

      if (trig.IsEdgeC)
        DA.SetData(5, trig.EdgeC);
    }

    /// <summary>
    /// After the base class loads a saved component, a fresh instance supplies the current
    /// parameter names, nicknames and descriptions. This makes older saved copies show today's
    /// labels. Optional and nickname locking are applied again on top of what was stored.
    /// </summary>
    public override bool Read(GH_IO.Serialization.GH_IReader reader)
    {
      var result = base.Read(reader);
      var obj = new TriangleTrig();

      for (var i = 0; i < Params.Input.Count; i++)
      {
        Params.Input[i].Name = obj.Params.Input[i].Name;
        Params.Input[i].NickName = obj.Params.Input[i].NickName;
        Params.Input[i].Description = obj.Params.Input[i].Description;
        Params.Input[i].Optional = true;
        Params.Input[i].MutableNickName = false;
      }

      for (var i = 0; i < Params.Output.Count; i++)
      {
        Params.Output[i].Name = obj.Params.Output[i].Name;
        Params.Output[i].NickName = obj.Params.Output[i].NickName;
        Params.Output[i].Description = obj.Params.Output[i].Description;
        Params.Input[i].MutableNickName = false;
      }

      return result;
    }
  }

  public class TriangleTrigAttributes : GH_ComponentAttributes
  {
    public TriangleTrigAttributes(TriangleTrig owner)
    : base(owner)
    {
    }

    /// <summary>
    /// Rounds the pivot to whole pixels and gives the body a fixed 125 by 100 pixel box, so the
    /// diagram has room however the parameters are arranged.
    /// </summary>
    protected override void Layout()
    {
      Pivot = GH_Convert.ToPoint(Pivot);
      m_innerBounds = new RectangleF(Pivot.X, Pivot.Y, 125, 100);

      LayoutInputParams(Owner, m_innerBounds);
      LayoutOutputParams(Owner, m_innerBounds);

      Bounds = LayoutBounds(Owner, m_innerBounds);
    }

    protected override void Render(GH_Canvas canvas, Graphics graphics, GH_CanvasChannel channel)
    {
      // Only the Objects channel gets the custom body; wires and other channels use the default
      // drawing.
      if (channel != GH_CanvasChannel.Objects)
      {
        base.Render(canvas, graphics, channel);
        return;
      }

      // Draws the standard capsule with its parameter grips, leaving the body free for the
      // diagram.
      RenderComponentCapsule(canvas, graphics, true, false, false, true, true, true);

      var region = GH_Convert.ToRectangle(m_innerBounds);
      graphics.FillRectangle(Brushes.White, region);

      // ZoomFadeLow drops toward 0 as the canvas zooms out, and at 0 the diagram is not drawn at
      // all.
      if (GH_Canvas.ZoomFadeLow > 0)
      {
        var name = region;
        // A 10 pixel margin leaves a 105 by 80 area for the triangle. A sits at the top 50 pixels
        // left of the right edge, B at the left 30 pixels above the bottom, and C at the bottom
        // right.
        name.Inflate(-10, -10);

        var pointA = new Point(name.Right - 50, name.Top);
        var pointB = new Point(name.Left, name.Bottom - 30);
        var pointC = new Point(name.Right, name.Bottom);
        // Each side's label dot sits at the midpoint of the edge opposite the corner of the same
        // letter, matching the inputs where side A is opposite α.
        var AMid = new Point((pointB.X + pointC.X) / 2, (pointB.Y + pointC.Y) / 2);
        var BMid = new Point((pointA.X + pointC.X) / 2, (pointA.Y + pointC.Y) / 2);
        var CMid = new Point((pointA.X + pointB.X) / 2, (pointA.Y + pointB.Y) / 2);
        var dotRadius = 14;

        var alphaDot = new Rectangle(AMid, new Size(dotRadius, dotRadius));
        var betaDot = new Rectangle(BMid, new Size(dotRadius, dotRadius));
        var gammaDot = new Rectangle(CMid, new Size(dotRadius, dotRadius));

        // The 14 pixel square starts at the midpoint, so shifting it back by 7 centres the dot on
        // the midpoint.
        alphaDot.Offset(-dotRadius / 2, -dotRadius / 2);
        betaDot.Offset(-dotRadius / 2, -dotRadius / 2);
        gammaDot.Offset(-dotRadius / 2, -dotRadius / 2);

        var alphaText = new Point(pointA.X - 1, pointA.Y + 20);
        var betaText = new Point(pointB.X + 20, pointB.Y - 5);
        var gammaText = new Point(pointC.X - 20, pointC.Y - 16);

        var alphaArc = new Rectangle(pointA.X - 1, pointA.Y - 1, 2, 2);
        var betaArc = new Rectangle(pointB.X - 1, pointB.Y - 1, 2, 2);
        var gammaArc = new Rectangle(pointC.X - 1, pointC.Y - 1, 2, 2);

        // Each 2x2 square around a corner grows into a square of side 26, 30 and 34, giving arc
        // radii of 13, 15 and 17.
        alphaArc.Inflate(12, 12);
        betaArc.Inflate(14, 14);
        gammaArc.Inflate(16, 16);

        var border = new Pen(Color.Black, 3)
        {
          LineJoin = LineJoin.Round
        };

        graphics.DrawPolygon(border, new[]
        {
          pointA,
          pointB,
          pointC,
          pointA
        });

        border.Dispose();

        // GDI+ measures arc start and sweep in degrees, clockwise from the positive x-axis. Each
        // pair is chosen to span the inside of its corner.
        graphics.DrawArc(Pens.Black, alphaArc, 60, 80);
        graphics.DrawArc(Pens.Black, betaArc, 320, 55);
        graphics.DrawArc(Pens.Black, gammaArc, 198, 40);
        graphics.FillEllipse(Brushes.Black, alphaDot);
        graphics.FillEllipse(Brushes.Black, betaDot);
        graphics.FillEllipse(Brushes.Black, gammaDot);

        // At exactly 100% zoom, the labels are pushed down one pixel.
        if (canvas.Viewport.Zoom == 1)
        {
          AMid.Offset(0, 1);
          BMid.Offset(0, 1);
          CMid.Offset(0, 1);
          alphaText.Offset(0, 1);
          betaText.Offset(0, 1);
          gammaText.Offset(0, 1);
        }

        GH_GraphicsUtil.RenderCenteredText(graphics, "A", GH_FontServer.ConsoleAdjusted, Color.White, AMid);
        GH_GraphicsUtil.RenderCenteredText(graphics, "B", GH_FontServer.ConsoleAdjusted, Color.White, BMid);
        GH_GraphicsUtil.RenderCenteredText(graphics, "C", GH_FontServer.ConsoleAdjusted, Color.White, CMid);

        GH_GraphicsUtil.RenderCenteredText(graphics, "α", GH_FontServer.ConsoleAdjusted, Color.Black, alphaText);
        GH_GraphicsUtil.RenderCenteredText(graphics, "β", GH_FontServer.ConsoleAdjusted, Color.Black, betaText);
        GH_GraphicsUtil.RenderCenteredText(graphics, "γ", GH_FontServer.ConsoleAdjusted, Color.Black, gammaText);

        GH_GraphicsUtil.ShadowRectangle(graphics, region, 10, 50);
      }

      // Below full fade, a white overlay hides the diagram in part. For example, ZoomFadeLow 100
      // gives an overlay alpha of 155.
      if (GH_Canvas.ZoomFadeLow < 255)
      {
        var fade = new SolidBrush(Color.FromArgb(255 - GH_Canvas.ZoomFadeLow, Color.White));
        graphics.FillRectangle(fade, region);
        fade.Dispose();
      }

      graphics.DrawRectangle(Pens.Black, region);
    }
  }
}
