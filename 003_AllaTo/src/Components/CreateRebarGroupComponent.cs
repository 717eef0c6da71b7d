/*
 * Reads a tree of shape geometry, converts it into groups of Tekla polygons and routes each
 * non-empty group to one of three rebar group solver inputs. A single polygon of three points
 * whose middle point is a ContourPoint goes to the curved solver. A single polygon of four points
 * whose first point is a ContourPoint goes to the circle solver. Everything else goes to the
 * standard solver, where a lone polygon with more than two range points is copied onto every range
 * point. Each solver input then receives the first and last range point of each of its groups,
 * along with the shared base attributes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;
using AllaTo.Tools;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using static Tekla.Structures.Model.Reinforcement;
using Point = Tekla.Structures.Geometry3d.Point;

namespace AllaTo.Components
{
    public class CreateRebarGroupComponent : CreateBaseRebarGroupComponent
    {
        /// <summary>
        /// The MaxControlPointCount limit is used as the maxVertexCount when geometry is turned
        /// into polygons.
        /// </summary>
        public CreateRebarGroupComponent() : base(ParamInfos.CreateRebarGroupComponent, DefaultAttributes.Rebar, DefaultAttributes.RebarGroup) { MaxControlPointCountVisible = true; }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterFatherInputParam(pManager);
            pManager.AddGeometryParameter(ParamInfos.RebarGroupShapePolygon.Name, ParamInfos.RebarGroupShapePolygon.NickName, ParamInfos.RebarGroupShapePolygon.Description, GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;
            // Grafting puts each incoming geometry item on its own branch.
            pManager[pManager.ParamCount - 1].DataMapping = GH_DataMapping.Graft;
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaRebarGroup);
            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            var solverInputs = new SolverInputs();

            // A missing or empty shape tree only flags EmptyInputs; processing continues through
            // GetPolygons.
            if (!DA.GetDataTree(ParamInfos.RebarGroupShapePolygon.Name, out GH_Structure<IGH_GeometricGoo> shapeTree) || shapeTree.DataCount == 0)
                solverInputs.EmptyInputs = true;

            var goosGroupedPolygons = GeometryRhino2Tekla.GetPolygons(shapeTree, maxVertexCount: MaxControlPointCount);

            if (shapeTree.DataCount > 0)
            {
                // Geometry that produced no polygons in the first group is split into two cases. A
                // null first item is a warning and counts as empty input. Anything else is an
                // error that flags BadInputs and aborts by returning null.
                if (!goosGroupedPolygons.Any() || !goosGroupedPolygons[0].Any())
                {
                    if (shapeTree.First() == null)
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ParamInfos.RebarGroupShapePolygon.Name + " input is null or invalid.");
                        solverInputs.EmptyInputs = true;
                    }
                    else
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unable to extract enough boundary points from supplied geometry.");
                        solverInputs.BadInputs = true;
                        return null;
                    }
                }
            }

            // Range points come from GetRangePoints and are replaced below only if it returns
            // none.
            var rangePointBranches = GetRangePoints(DA);

            // Without range points, each group's first and last polygon starts become the range. A
            // single polygon gets a second point offset by (2000, 2000, 20000) from its start so
            // the range has nonzero length. An empty group gets an empty range.
            if (!rangePointBranches.Any() && goosGroupedPolygons.Any(g => g.Any()))
            {
                rangePointBranches = new List<IList<Point>>(goosGroupedPolygons.Select(l => !l.Any() ? new List<Point>() : new List<Point>
                {
                    (Point)l.First().Points[0],
                    l.Count > 1 ? (Point)l.Last().Points[0] : (Point)l.First().Points[0] + new Point(2000, 2000, 20000)
                }));
            }

            var correctedGoosPolygonGroups = new List<IList<Polygon>>();
            var straightRebarPolygons = new List<Polygon>();
            var circlesPolygonsList = new List<Polygon>();
            var groupOverridesList = new List<RebarGroup.RebarGroupStirrupTypeEnum>();
            // The range of each group that a solver takes, in that solver's order.
            var groupRanges = new List<IList<Point>>();
            var straightRanges = new List<IList<Point>>();
            var circleRanges = new List<IList<Point>>();

            for (var i = 0; i < goosGroupedPolygons.Count; i++)
            {
                var polygonGroup = goosGroupedPolygons[i];
                if (!polygonGroup.Any())
                    continue;

                var rangePointList = rangePointBranches.ElementAtOrLast(i);

                // This straight case is tested before the circle case, so a group that matches it
                // never reaches the circle test.
                if (rangePointList.Count <= 2 && polygonGroup.Count == 1 &&
                    polygonGroup[0].Points.Count == 3 && polygonGroup[0].Points[1] is ContourPoint)
                {
                    straightRebarPolygons.Add(polygonGroup[0]);
                    straightRanges.Add(rangePointList);
                    continue;
                }

                // Circle: for circles the Curve should be a close shape made out of 3 Points
                // The first and last points should by contour points
                if (rangePointList.Count <= 2 && polygonGroup.Count == 1 &&
                    polygonGroup[0].Points.Count == 4 && polygonGroup[0].Points[0] is ContourPoint)
                {
                    // Dropping the last point leaves three points. This changes the polygon held
                    // in goosGroupedPolygons itself.
                    polygonGroup[0].Points.RemoveAt(polygonGroup[0].Points.Count - 1);
                    circlesPolygonsList.Add(polygonGroup[0]);
                    circleRanges.Add(rangePointList);
                    continue;
                }

                // This stays unchanged unless the curve-vertex branch sets the tapered curved
                // type. One entry is added per standard group, so overrides line up with
                // PolygonGroups.
                var overrideStirType = (RebarGroup.RebarGroupStirrupTypeEnum)(-1);
                // poor mans curved bar: little bit of vector math to flatten them out to a plane
                if (rangePointList.Count > 2 && polygonGroup.Count == 1)
                {
                    var flatPolybranch = new List<Polygon>();
                    // special case: CurveVertex range points carry tangent info that is used to flatten.
                    if (rangePointList is IList<GeometryHelper.CurveVertex>)
                    {
                        overrideStirType = RebarGroup.RebarGroupStirrupTypeEnum.STIRRUP_TYPE_TAPERED_CURVED;
                        var originalPolygon = polygonGroup[0].Points.ToArray().Cast<Point>().ToList();
                        var polygonStart = originalPolygon.First();

                        var startTangent = ((GeometryHelper.CurveVertex)rangePointList[0]).Tangent;
                        // The plane normal is the start tangent crossed with the direction from
                        // the first to the second range point, normalized. Every copy is rotated
                        // about this normal.
                        Vector planeNormal = startTangent.Cross(new Vector(rangePointList[1] - rangePointList[0]));
                        planeNormal.Normalize();

                        foreach (Point rangePoint in rangePointList)
                        {
                            Vector currentTangent = ((GeometryHelper.CurveVertex)rangePoint).Tangent;
                            // The angle is unsigned, so its sign is taken from whether the cross
                            // product points along the plane normal.
                            double angleToStart = currentTangent.GetAngleBetween(startTangent);
                            if (currentTangent.Cross(startTangent).Dot(planeNormal) < 0)
                                angleToStart = -angleToStart;

                            // The rotation acts on each point's offset from the polygon start
                            // before translating to the range point, so the first point still
                            // lands exactly on the range point.
                            Matrix transformer = MatrixFactory.Rotate(angleToStart, planeNormal);
                            var flatPolygon = new Polygon
                            {
                                Points = new ArrayList(originalPolygon
                                    .Select(p => transformer.Transform(p - polygonStart) + rangePoint)
                                    .ToArray())
                            };
                            flatPolybranch.Add(flatPolygon);
                        }
                    }
                    else // standard rebar
                    {
                        var originalPolygon = polygonGroup[0].Points.ToArray().Cast<Point>();
                        var polygonStart = originalPolygon.First();

                        foreach (Point rangePoint in rangePointList)
                        {
                            // Pure translation with no rotation, so every copy keeps the original
                            // orientation.
                            var flatPolygon = new Polygon
                            {
                                Points = new ArrayList(originalPolygon
                                    .Select(p => p - polygonStart + rangePoint)
                                    .ToArray())
                            };
                            flatPolybranch.Add(flatPolygon);
                        }
                    }
                    correctedGoosPolygonGroups.Add(flatPolybranch);
                }
                else
                {
                    // Groups with several polygons, or with two or fewer range points, pass
                    // through unchanged.
                    correctedGoosPolygonGroups.Add(polygonGroup);
                }
                // The override and the range are added only for standard groups, keeping both
                // lists index-aligned with correctedGoosPolygonGroups.
                groupOverridesList.Add(overrideStirType);
                groupRanges.Add(rangePointList);
            }

            var standardRebarInput = new RebarGroupSolverInput
            {
                PolygonGroups = correctedGoosPolygonGroups.Select(g => new ArrayList(g.ToArray())).ToList(),
                GroupStirrupTypeOverrides = groupOverridesList
            };
            // Only non-empty solver inputs are added, so solverInputs can hold from none to three
            // entries.
            if (standardRebarInput.Count > 0)
                solverInputs.Add(standardRebarInput);

            var straightRebarInput = new CurvedRebarGroupSolverInput
            {
                Polygons = straightRebarPolygons
            };
            if (straightRebarInput.Count > 0)
                solverInputs.Add(straightRebarInput);

            var circularRebarInput = new CircleRebarGroupSolverInput
            {
                Polygons = circlesPolygonsList
            };
            if (circularRebarInput.Count > 0)
                solverInputs.Add(circularRebarInput);

            // Each solver input gets the start and end points of its own groups' ranges, one pair
            // per group.
            foreach (IBaseRebarGroupSolverInput solverInput in solverInputs)
            {
                // Each range list runs parallel to its own solver's polygon list, since every
                // group added a polygon and a range in the same iteration.
                var ranges = solverInput is RebarGroupSolverInput ? groupRanges : solverInput is CurvedRebarGroupSolverInput ? straightRanges : circleRanges;
                // For range [a, b, c] the start is a and the end is c. An empty range gives null
                // for both.
                solverInput.StartPoints = ranges.Select(g => g.FirstOrDefault()).ToList();
                solverInput.EndPoints = ranges.Select(g => g.LastOrDefault()).ToList();

                // A failure here flags EmptyInputs, but the loop carries on setting attributes for
                // the remaining solver inputs.
                if (!SetBaseRebarGroupSolverInputAttributes(DA, solverInput))
                    solverInputs.EmptyInputs = true;
            }

            return solverInputs;
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;
        protected override Bitmap Icon => Resources.ReinforcementSet;
    }
}
