/*
 * This Grasshopper component shows the order of a point list by drawing a line and an arrow from
 * each valid point to the next valid one. It can also bake those lines with arrowheads. Each
 * SolveInstance builds one nested PointOrderDisplay and adds it to _displayLists;
 * BeforeSolveInstance recreates that list along with the seeded colour generator, and ClearData
 * empties it. Drawing, the clipping box and baking all read the stored lines.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Display;
using Rhino.DocObjects;
using Rhino.Geometry;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace DimensionComponents
{
    public class Component_PointOrderDisplay : GH_Component
    {
        /// <summary>
        /// _lines and _arrows are parallel lists: arrow i belongs to line i.
        /// </summary>
        private class PointOrderDisplay
        {
            private Color _colour;

            private BoundingBox _clip;

            internal List<Line> _lines = new List<Line>();

            internal List<RotatingArrow> _arrows = new List<RotatingArrow>();

            public Color Colour => _colour;

            public BoundingBox BoundingBox => _clip;

            public PointOrderDisplay(List<GH_Point> points, Color colour)
            {
                _colour = colour;
                _clip = BoundingBox.Empty;
                // Each valid point is joined only to the first valid point after it. For example,
                // [P0, null, P2, P3] gives P0→P2 and P2→P3, while fewer than two valid points give
                // no lines at all.
                for (int i = 0; i < points.Count - 1; i++)
                {
                    if (points[i] == null || !points[i].IsValid)
                    {
                        continue;
                    }
                    for (int j = i + 1; j < points.Count; j++)
                    {
                        if (points[j] != null && points[j].IsValid)
                        {
                            Line line = new Line(points[i].Value, points[j].Value);
                            // The arrow receives the reversed line, a quarter of its length, and a
                            // flag that is true when entries between the two points were skipped,
                            // as in P0→P2.
                            RotatingArrow arrow = new RotatingArrow(new Line(line.To, line.From), line.Length * 0.25, j > i + 1);
                            _lines.Add(line);
                            _arrows.Add(arrow);
                            _clip.Union(line.BoundingBox);
                            break;
                        }
                    }
                }
            }

            internal void Draw(DisplayPipeline pipeline, RhinoViewport viewport, Color col)
            {
                if (_lines == null)
                {
                    return;
                }
                for (int i = 0; i < _lines.Count; i++)
                {
                    pipeline.DrawLine(_lines[i], col, 1);
                    double factor;
                    // The factor is screen pixels per world unit at the line's end, so 20 / factor
                    // is the world length of 20 pixels. The arrow size is the smaller of that and
                    // a quarter of the line: with factor 10 and a 4-unit line, the values are 2
                    // and 1, so the size is 1.
                    viewport.GetWorldToScreenScale(_lines[i].To, out factor);
                    double pixelLength = 20.0 / factor;
                    double length = _lines[i].Length * 0.25;
                    _arrows[i].Draw(pipeline, viewport, col, Math.Min(pixelLength, length));
                }
            }
        }

        private Random _random;

        private List<PointOrderDisplay> _displayLists;

        private BoundingBox _clippingBox = BoundingBox.Empty;

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override Bitmap Icon => CurveComponents.Properties.Resources.PointOrderDisplay_24x24;

        public override Guid ComponentGuid => new Guid("{0AD9F1AB-2204-45BB-B282-474469E2FA7B}");

        public Component_PointOrderDisplay()
            : base("点顺序", "Order", "显示点列表的顺序", "Display", "向量")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点", "P", "要显示的点", GH_ParamAccess.list);
            pManager[0].Optional = true;
        }

        /// <summary>
        /// There are no outputs; the component only previews and bakes.
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
        }

        public override void ClearData()
        {
            base.ClearData();
            if (_displayLists != null)
            {
                _displayLists.Clear();
            }
            _clippingBox = BoundingBox.Empty;
        }

        protected override void BeforeSolveInstance()
        {
            _displayLists = new List<PointOrderDisplay>();
            // A fixed seed of 5 makes the list colours repeat the same way on every solve.
            _random = new Random(5);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            List<GH_Point> pts = new List<GH_Point>();
            if (!DA.GetDataList(0, pts))
            {
                base.Params.Input[0].AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "输入参数P收集失败");
                return;
            }
            // A failed read and an empty list raise the same warning, and no display is added.
            if (pts.Count == 0)
            {
                base.Params.Input[0].AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "输入参数P收集失败");
                return;
            }
            // Each channel stays within 0–179, and each call in a solve takes the next colour from
            // the seeded sequence.
            Color colour = Color.FromArgb(_random.Next(180), _random.Next(180), _random.Next(180));
            PointOrderDisplay item = new PointOrderDisplay(pts, colour);
            _displayLists.Add(item);
        }

        public override bool IsPreviewCapable => true;

        public override BoundingBox ClippingBox
        {
            get
            {
                // The cached box is returned once it is valid; otherwise it is rebuilt from every
                // stored list.
                if (_clippingBox.IsValid)
                {
                    return _clippingBox;
                }
                if (_displayLists != null)
                {
                    foreach (PointOrderDisplay displayList in _displayLists)
                    {
                        _clippingBox.Union(displayList.BoundingBox);
                    }
                }
                return _clippingBox;
            }
        }

        public override void DrawViewportWires(IGH_PreviewArgs args)
        {
            if (Locked || _displayLists == null)
            {
                return;
            }
            // A selected component draws everything in the selection colour; otherwise each list
            // uses its own colour.
            if (base.Attributes.Selected)
            {
                foreach (PointOrderDisplay displayList in _displayLists)
                {
                    displayList.Draw(args.Display, args.Viewport, args.WireColour_Selected);
                }
            }
            else
            {
                foreach (PointOrderDisplay displayList in _displayLists)
                {
                    displayList.Draw(args.Display, args.Viewport, displayList.Colour);
                }
            }
        }

        public override void BakeGeometry(RhinoDoc doc, ObjectAttributes att, List<Guid> obj_ids)
        {
            base.BakeGeometry(doc, att, obj_ids);
            if (att == null)
            {
                att = doc.CreateDefaultAttributes();
            }
            // Exceptions during baking are caught and ignored, and lines added before the
            // exception stay in the document.
            try
            {
                if (_displayLists != null)
                {
                    foreach (PointOrderDisplay displayList in _displayLists)
                    {
                        if (displayList != null)
                        {
                            ObjectAttributes objectAttributes = att.Duplicate();
                            objectAttributes.ColorSource = ObjectColorSource.ColorFromObject;
                            objectAttributes.ObjectColor = displayList.Colour;
                            // Baked lines carry an end arrowhead pointing from each point toward
                            // the next one in list order; the preview arrows are not baked.
                            objectAttributes.ObjectDecoration = ObjectDecoration.EndArrowhead;
                            for (int i = 0; i < displayList._lines.Count; i++)
                            {
                                Guid item = doc.Objects.AddLine(displayList._lines[i], objectAttributes);
                                obj_ids.Add(item);
                            }
                        }
                    }
                }
            }
            catch
            {
            }
        }
    }
}
