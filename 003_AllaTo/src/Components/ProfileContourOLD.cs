/*
 * Computes a profile's cross-section outline and holes. It inserts a temporary Tekla beam with
 * that profile and position, cuts the beam's solid with a plane just inside its start, and then
 * deletes the beam. The first polygon of the cut becomes the outline and the rest become hole
 * curves. Without a Tekla connection, or with an empty profile string, no outputs are written.
 */
using AllaTo.Tools;
using GH_IO.Serialization;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures;
using Tekla.Structures.Model;
using Tekla.Structures.Model.UI;

namespace AllaTo.Components
{
    public class ProfileContourOLD : TeklaComponentBase
    {
        public ProfileContourOLD() : base(ParamInfos.ProfileContourComponent) { }

        protected override void RegisterInputParams(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Profile.Name, ParamInfos.Profile.NickName, ParamInfos.Profile.Description, Grasshopper.Kernel.GH_ParamAccess.item);
            pManager.AddParameter(new Types.PositionParam(ParamInfos.Position, Grasshopper.Kernel.GH_ParamAccess.item));
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(Grasshopper.Kernel.GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter(ParamInfos.ProfileOutline.Name, ParamInfos.ProfileOutline.NickName, ParamInfos.ProfileOutline.Description, Grasshopper.Kernel.GH_ParamAccess.item);
            pManager.AddCurveParameter(ParamInfos.ProfileHoles.Name, ParamInfos.ProfileHoles.NickName, ParamInfos.ProfileHoles.Description, Grasshopper.Kernel.GH_ParamAccess.list);
        }

        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
        {
            if (!IsConnectedToTekla()) return;

            string profileStr = null;
            GH_Goo<Position> positionGoo = null;
            Position position;

            // Missing or whitespace-only profile text stops the solve with an error before
            // anything touches the model.
            if (!DA.GetData(ParamInfos.Profile.Name, ref profileStr) || string.IsNullOrWhiteSpace(profileStr))
            {
                AddRuntimeMessage(Grasshopper.Kernel.GH_RuntimeMessageLevel.Error, "Profile string empty");
                return;
            }

            // A connected position input replaces the default placement.
            if (DA.GetData(ParamInfos.Position.Name, ref positionGoo))
                position = positionGoo.Value;
            else
            {
                // set default position
                position = new Position()
                {
                    Rotation = Position.RotationEnum.TOP,
                    Plane = Position.PlaneEnum.MIDDLE,
                    Depth = Position.DepthEnum.FRONT,
                };
            }

            if (DA.GetData(ParamInfos.Position.Name, ref positionGoo))
                position = positionGoo.Value;

            // The beam runs 10000 units along negative Z from the origin, so its local X axis
            // points down −Z.
            var beam = new Beam(new global::Tekla.Structures.Geometry3d.Point(0, 0, 0),
                new global::Tekla.Structures.Geometry3d.Point(0, 0, -10000));
            beam.Profile.ProfileString = profileStr;
            beam.Position = position;
            // The beam stays in the model only until its contour is read and is deleted right
            // after.
            beam.Insert();

            // Extract outline and holes
            PolylineCurve outerSection;
            List<PolylineCurve> innerSections;
            GetProfileContour(beam, true, out outerSection, out innerSections);

            // Deleting before checking the result also removes the temporary beam on the error
            // path.
            beam.Delete();

            // A null outline is reported as an error, and no outputs are set.
            if (outerSection == null)
            {
                AddRuntimeMessage(Grasshopper.Kernel.GH_RuntimeMessageLevel.Error, "Can't find or read the contour of the profile \"" + profileStr + "\".");
                return;
            }

            DA.SetData(ParamInfos.ProfileOutline.Name, outerSection);
            DA.SetDataList(ParamInfos.ProfileHoles.Name, innerSections);
        }

        public override Grasshopper.Kernel.GH_Exposure Exposure => Grasshopper.Kernel.GH_Exposure.hidden;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconOld;

        /// <summary>
        /// Builds a cutting plane perpendicular to the beam axis one unit in from the chosen end
        /// and intersects the solid's faces with it. The resulting points are shifted back onto the
        /// end plane.
        /// </summary>
        private void GetProfileContour(Beam beam, bool fromStart, out PolylineCurve outerSection, out List<PolylineCurve> innerSections)
        {
            var cs = beam.GetCoordinateSystem();

            global::Tekla.Structures.Geometry3d.Vector dir = new global::Tekla.Structures.Geometry3d.Vector(cs.AxisX);
            // Scales the axis to a unit step whose sign follows fromStart.
            dir.Normalize(fromStart ? 1 : -1);

            // Example from SolveInstance: a start of (0,0,0) and an axis of (0,0,-1) give p =
            // (0,0,-1), one unit inside the beam. The plane therefore crosses the solid instead of
            // lying on its end face.
            global::Tekla.Structures.Geometry3d.Point p = new global::Tekla.Structures.Geometry3d.Point(fromStart ? beam.StartPoint : beam.EndPoint) + dir;
            // Y and X×Y span the plane normal to the beam axis; end1 and end2 are these directions
            // moved to the origin, giving three points on the plane.
            global::Tekla.Structures.Geometry3d.Vector v = cs.AxisX.Cross(cs.AxisY);

            global::Tekla.Structures.Geometry3d.Point origin = p;
            global::Tekla.Structures.Geometry3d.Point end1 = new global::Tekla.Structures.Geometry3d.Point(cs.AxisY);
            end1.Translate(origin.X, origin.Y, origin.Z);

            global::Tekla.Structures.Geometry3d.Point end2 = new global::Tekla.Structures.Geometry3d.Point(v);
            end2.Translate(origin.X, origin.Y, origin.Z);

            var outer = new List<global::Tekla.Structures.Geometry3d.Point>();
            var inner = new List<List<global::Tekla.Structures.Geometry3d.Point>>();

            // Each item of the enumerator is a list of polygons, and each polygon is a list of
            // points.
            System.Collections.IEnumerator ie = beam.GetSolid().IntersectAllFaces(origin, end1, end2);
            while (ie.MoveNext())
            {
                //Loop through lines and collect points
                System.Collections.IEnumerator ieLines = (ie.Current as System.Collections.ArrayList).GetEnumerator();
                // The counter resets for each item: polygon 0 goes to the outline, and later
                // polygons go to holes.
                int c = 0;
                while (ieLines.MoveNext())
                {
                    var ieP = (ieLines.Current as System.Collections.ArrayList).GetEnumerator();

                    if (c == 0)
                    {
                        while (ieP.MoveNext())
                        {
                            // Subtracting dir moves the points back onto the end plane; in the
                            // example, a point at z = -1 returns to z = 0.
                            outer.Add((ieP.Current as global::Tekla.Structures.Geometry3d.Point) - dir);
                        }
                    }
                    else
                    {
                        var innerTemp = new List<global::Tekla.Structures.Geometry3d.Point>();
                        while (ieP.MoveNext())
                        {
                            innerTemp.Add((ieP.Current as global::Tekla.Structures.Geometry3d.Point) - dir);
                        }
                        inner.Add(innerTemp);
                    }
                    c++;
                }
            }
            // GetPolylineCurve converts each point list, and the caller treats a null outline as a
            // failure.
            outerSection = outer.GetPolylineCurve();
            innerSections = inner.Select(l => l.GetPolylineCurve()).ToList();
        }
    }
}
