/*
 * Computes the cross-section outline and hole curves of a Tekla profile string. It inserts a
 * temporary beam into the open Tekla model, cuts the beam's solid just inside the start, and
 * deletes the beam again. The beam runs along the normal of an optional projection plane, which
 * defaults to the world XY plane with a downward normal. It uses an optional Position, defaulting
 * to TOP, MIDDLE and BEHIND. SolveInstance handles the inputs and the model edits inside a
 * SolvingStarted/SolvingFinished pair, and GetProfileContour turns the solid's face intersections
 * into Rhino polyline curves.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;
using System;
using System.Collections.Generic;
using System.Linq;
using Te3d = Tekla.Structures.Geometry3d;
using Tes = Tekla.Structures;
using Tesd = Tekla.Structures.Dialog;
using Tesg = Tekla.Structures.Geometry3d;
using Tesm = Tekla.Structures.Model;
using AllaTo.Tools;
using AllaTo.Types;

namespace AllaTo.Components
{
  public class ProfileContourOLD2 : TeklaComponentBase
  {
    public ProfileContourOLD2() : base(ParamInfos.ProfileContourComponent) { }

    #region Inputs/Outputs
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddTextParameter(ParamInfos.Profile.Name, ParamInfos.Profile.NickName, ParamInfos.Profile.Description, GH_ParamAccess.item);
      pManager.AddGeometryParameter(ParamInfos.ProjectionPlane.Name, ParamInfos.ProjectionPlane.NickName, ParamInfos.ProjectionPlane.Description, GH_ParamAccess.item);
      pManager[pManager.ParamCount - 1].Optional = true;
      pManager.AddParameter(new PositionParam(ParamInfos.Position, GH_ParamAccess.item));
      pManager[pManager.ParamCount - 1].Optional = true;
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter(ParamInfos.ProfileOutline.Name, ParamInfos.ProfileOutline.NickName, ParamInfos.ProfileOutline.Description, GH_ParamAccess.item);
      pManager.AddCurveParameter(ParamInfos.ProfileHoles.Name, ParamInfos.ProfileHoles.NickName, ParamInfos.ProfileHoles.Description, GH_ParamAccess.list);
    }
    #endregion

    #region Solver
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Nothing is read or inserted without a live Tekla connection.
      if (!IsConnectedToTekla()) { return; }


      // Process input
      string profile = null;
      Grasshopper.Kernel.Types.GH_Goo<Tesm.Position> positionGoo = null;

      Grasshopper.Kernel.Types.IGH_GeometricGoo planeGoo = null;

      // A missing, empty or whitespace-only profile string is reported as empty.
      if (!DA.GetData(ParamInfos.Profile.Name, ref profile) || string.IsNullOrWhiteSpace(profile))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Profile string empty");
        return;
      }


      Te3d.GeometricPlane plane;
      if (DA.GetData(ParamInfos.ProjectionPlane.Name, ref planeGoo) && planeGoo != null)
      {
        plane = GeometryRhino2Tekla.GetPlane(planeGoo);
        // A null plane stops the solve before any change is made to the model.
        if (plane == null)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unable to determine the plane of the provided geometry");
          return;
        }
      }
      else
      {
        // The default normal (0, 0, -1) makes the temporary beam run downward from the world
        // origin.
        plane = new Te3d.GeometricPlane(new Te3d.Point(0, 0, 0), new Te3d.Vector(0, 0, -1));
      }


      Tesm.Position position;
      if (DA.GetData(ParamInfos.Position.Name, ref positionGoo))
      {
        position = positionGoo.Value;
        
      }
      else
      {
        position = new Tesm.Position();
        position.Rotation = Tesm.Position.RotationEnum.TOP;
        position.Plane = Tesm.Position.PlaneEnum.MIDDLE;
        position.Depth = Tesm.Position.DepthEnum.BEHIND;
      }


      try
      {
        // Paired with SolvingFinished in the finally block, so the early return for a missing
        // contour still ends the solving state.
        TeklaSolverService.SolvingStarted();

        // Create the dummy beam
        Te3d.Point pt1 = new Te3d.Point(plane.Origin);
        Te3d.Point pt2 = new Te3d.Point(plane.Origin);
        Te3d.Vector vector = new Te3d.Vector(plane.Normal);
        // Beam length is 10000 model units along the plane normal, e.g. origin (0, 0, 0) and
        // normal (0, 0, -1) give an end point at (0, 0, -10000).
        vector.Normalize(10000);
        pt2.Translate(vector.X, vector.Y, vector.Z);

        Tesm.Beam beam_hidden = new Tesm.Beam(pt1, pt2);
        beam_hidden.Profile.ProfileString = profile;
        beam_hidden.Position = position;
        beam_hidden.Insert();

        GetProfileContour(beam_hidden, true, out PolylineCurve outerSection, out List<PolylineCurve> innerSections);


        // The beam is deleted before the contour result is checked, so the temporary object is
        // removed whether or not an outline was found; a failed delete only raises a warning.
        if (!beam_hidden.Delete())
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Couldn't delete temporary Tekla object");
        }


        if (outerSection == null)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Can't find or read the contour of the profile \"" + profile + "\".");
          return;
        }

        DA.SetData(ParamInfos.ProfileOutline.Name, outerSection);
        DA.SetDataList(ParamInfos.ProfileHoles.Name, innerSections);
      }
      finally
      {
        TeklaSolverService.SolvingFinished();
      }
    }
    #endregion




    /// <summary>
    /// Cuts the beam solid with a plane perpendicular to its axis, one unit in from the start (or
    /// from the end when fromStart is false). The cut polygons are moved back onto that end. The
    /// first polygon of each intersection result goes to the outline and the rest become holes.
    /// </summary>
    private void GetProfileContour(Tesm.Beam beam, bool fromStart, out PolylineCurve outerSection, out List<PolylineCurve> innerSections)
    {          
      Te3d.CoordinateSystem coords = beam.GetCoordinateSystem();


      Te3d.Vector vector = new Te3d.Vector(coords.AxisX);
      // A unit vector along the beam axis, flipped for the end; it is both the inward offset of
      // the cut and the shift that is undone on every point.
      vector.Normalize(fromStart ? 1 : -1);

      Te3d.Point ptB = new Te3d.Point((fromStart ? beam.StartPoint : beam.EndPoint)) + vector;

      Te3d.Point origin = ptB;
      Te3d.Vector dirX = new Te3d.Vector(coords.AxisY);
      Te3d.Vector dirY = new Te3d.Vector(coords.AxisX).Cross(coords.AxisY);
      // ptC is origin plus AxisY and ptD is origin plus AxisX × AxisY; together with origin they
      // are three points spanning the cross-section plane.
      Te3d.Point ptC = new Te3d.Point(dirX);
      ptC.Translate(origin.X, origin.Y, origin.Z);
      Te3d.Point ptD = new Te3d.Point(dirY);
      ptD.Translate(origin.X, origin.Y, origin.Z);

      List<Te3d.Point> outerSectionTeklaPts = new List<Te3d.Point>();
      List<List<Te3d.Point>> innerSectionTeklaPts = new List<List<Te3d.Point>>();


      // IntersectAllFaces yields ArrayLists of polygons, and each polygon is an ArrayList of
      // points.
      System.Collections.IEnumerator result = beam.GetSolid().IntersectAllFaces(origin, ptC, ptD);
      while (result.MoveNext() == true)
      {
        System.Collections.IEnumerator currentEnumerator = (result.Current as System.Collections.ArrayList).GetEnumerator();

        int i = 0;
        while (currentEnumerator.MoveNext())
        {
          System.Collections.IEnumerator ptsEnumerator = (currentEnumerator.Current as System.Collections.ArrayList).GetEnumerator();
          if (i == 0)
          {
            // outer section
            while (ptsEnumerator.MoveNext())
            {
              // Subtracting vector moves each cut point back by the one-unit offset onto the beam
              // end. Points from the first polygon of every result are appended to this single
              // outline list.
              outerSectionTeklaPts.Add((ptsEnumerator.Current as Te3d.Point) - vector);
            }
          }
          else
          {
            // inner holes
            List<Te3d.Point> holeTeklaPts = new List<Te3d.Point>();
            while (ptsEnumerator.MoveNext())
            {
              holeTeklaPts.Add((ptsEnumerator.Current as Te3d.Point) - vector);
            }
            innerSectionTeklaPts.Add(holeTeklaPts);
          }
          i++;
        }
      }


      outerSection = GeometryTekla2Rhino.GetPolylineCurve(outerSectionTeklaPts, coords.AxisY);
      // Each hole becomes its own curve, in the order the intersection returned the polygons.
      innerSections = innerSectionTeklaPts.Select(pts => GeometryTekla2Rhino.GetPolylineCurve(pts, coords.AxisY)).ToList();
    }
    #region Fields
    public override GH_Exposure Exposure { get { return GH_Exposure.hidden; } }
    #endregion

    #region Icon
    protected override System.Drawing.Bitmap Icon => Properties.Resources.IconOld;
    #endregion
  }
}
