/*
 * This Grasshopper component draws each point's list index beside it in the viewport and can bake
 * the labels as text dots. Each SolveInstance call wraps one input list in a nested
 * PointListDisplay holding the valid points, their indexes and a bounding box. These objects pile
 * up in _displayLists, which BeforeSolveInstance recreates and ClearData empties. Preview,
 * clipping box and baking all read those stored lists rather than the inputs.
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
    public class Component_PointListDisplay : GH_Component
    {
        /// <summary>
        /// _point and _index are parallel lists, so entry i of each describes the same label.
        /// </summary>
        private class PointListDisplay
        {
            private double _size;

            private Color _colour;

            private BoundingBox _clip;

            internal List<Point3d> _point = new List<Point3d>();

            internal List<int> _index = new List<int>();

            public Color Colour => _colour;

            public BoundingBox BoundingBox => _clip;

            /// <summary>
            /// Null or invalid points are dropped, but the rest keep their original position plus
            /// i0. For example, [P0, null, P2] with i0 = 0 gives the labels 0 and 2.
            /// </summary>
            public PointListDisplay(List<GH_Point> points, int i0, double size, Color colour)
            {
                _size = size;
                _colour = colour;
                _clip = BoundingBox.Empty;
                for (int i = 0; i < points.Count; i++)
                {
                    if (points[i] != null && points[i].IsValid)
                    {
                        _point.Add(points[i].Value);
                        _index.Add(i + i0);
                        _clip.Union(points[i].Value);
                    }
                }
            }

            internal void Draw(DisplayPipeline pipeline, RhinoViewport viewport, Color col)
            {
                // A size of zero or less, which is also the value when no size is supplied, draws
                // text in screen space; a positive size draws world-sized text facing the view.
                if (_size <= 0.0)
                {
                    DrawText2dMode(pipeline, viewport, col);
                }
                else
                {
                    DrawText3dMode(pipeline, viewport, col);
                }
            }

            private void DrawText2dMode(DisplayPipeline pipeline, RhinoViewport viewport, Color col)
            {
                for (int i = 0; i <= _point.Count - 1; i++)
                {
                    // The text is 12 pixels high and centred on the point, so labels keep the same
                    // screen size at any zoom.
                    pipeline.Draw2dText(_index[i].ToString(), col, _point[i], true, 12);
                }
            }

            private void DrawText3dMode(DisplayPipeline pipeline, RhinoViewport viewport, Color col)
            {
                Plane frustumNearPlane;
                if (viewport.GetFrustumNearPlane(out frustumNearPlane))
                {
                    Text3d text = new Text3d(".", Plane.WorldXY, _size);
                    text.TextPlane = frustumNearPlane;
                    for (int i = 0; i < _point.Count; i++)
                    {
                        // The plane is reset to world XY before measuring, so the bounding box
                        // diagonal gives the label's width and height in its own plane.
                        text.TextPlane = Plane.WorldXY;
                        text.Text = _index[i].ToString();
                        BoundingBox bounds = text.BoundingBox;
                        Plane textPlane = frustumNearPlane;
                        textPlane.Origin = _point[i];
                        // The origin moves back by half the width and half the height inside the
                        // view-facing plane, which centres the label on the point.
                        textPlane.Origin = textPlane.PointAt((0.0 - 0.5 * bounds.Diagonal.X), (0.0 - 0.5 * bounds.Diagonal.Y));
                        text.TextPlane = textPlane;
                        pipeline.Draw3dText(text, col);
                    }
                }
            }
        }

        /// <summary>
        /// BeforeSolveInstance seeds this with 5, so every solve produces the same sequence of
        /// colours.
        /// </summary>
        private Random _random;

        private List<PointListDisplay> _displayLists;

        /// <summary>
        /// Caches the union of all list boxes; ClearData empties it, and the ClippingBox getter
        /// rebuilds it on demand.
        /// </summary>
        private BoundingBox _clippingBox = BoundingBox.Empty;

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override Bitmap Icon => CurveComponents.Properties.Resources.PointListDisplay_24x24;

        public override Guid ComponentGuid => new Guid("{CC14DAA5-911A-4FCC-8B3B-1149BF7F2EEB}");

        public Component_PointListDisplay()
            : base("点列表", "点", "显示点列表的细节", "Display", "向量")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点", "P", "要显示的点", GH_ParamAccess.list);
            pManager.AddNumberParameter("尺寸", "S", "(可选)文本尺寸(Rhino单位)", GH_ParamAccess.item);
            pManager.HideParameter(0);
            pManager[0].Optional = true;
            pManager[1].Optional = true;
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
            _displayLists = new List<PointListDisplay>();
            _random = new Random(5);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            List<GH_Point> pts = new List<GH_Point>();
            double size = 0.0;
            if (!DA.GetDataList(0, pts))
            {
                base.Params.Input[0].AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "输入参数P收集失败");
                return;
            }
            // The size input is optional, so a missing or negative size leaves 0 and switches
            // labels to screen text.
            DA.GetData(1, ref size);
            if (size < 0.0)
            {
                size = 0.0;
            }
            if (pts.Count == 0)
            {
                base.Params.Input[0].AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "输入参数P收集失败");
                return;
            }
            // Each channel falls in 0–179 because Next's upper bound is exclusive, which keeps the
            // colours away from full intensity.
            Color colour = Color.FromArgb(_random.Next(180), _random.Next(180), _random.Next(180));
            PointListDisplay item = new PointListDisplay(pts, 0, size, colour);
            _displayLists.Add(item);
        }

        public override bool IsPreviewCapable => true;

        public override BoundingBox ClippingBox
        {
            get
            {
                if (_clippingBox.IsValid)
                {
                    // The cached box is returned once it is valid. If every list is empty it stays
                    // invalid and is recomputed on the next request.
                    return _clippingBox;
                }
                if (_displayLists != null)
                {
                    foreach (PointListDisplay displayList in _displayLists)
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
            // When the component is selected, every list is drawn in the selection colour;
            // otherwise each list uses its own colour.
            if (base.Attributes.Selected)
            {
                foreach (PointListDisplay displayList in _displayLists)
                {
                    displayList.Draw(args.Display, args.Viewport, args.WireColour_Selected);
                }
            }
            else
            {
                foreach (PointListDisplay displayList in _displayLists)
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
            // Any exception while adding dots is caught and ignored, and dots added before it
            // remain in the document.
            try
            {
                if (_displayLists != null)
                {
                    foreach (PointListDisplay displayList in _displayLists)
                    {
                        if (displayList != null)
                        {
                            // The attributes are duplicated for each list so that setting the
                            // colour does not change the caller's att or the other lists.
                            ObjectAttributes objectAttributes = att.Duplicate();
                            objectAttributes.ColorSource = ObjectColorSource.ColorFromObject;
                            objectAttributes.ObjectColor = displayList.Colour;
                            for (int i = 0; i < displayList._point.Count; i++)
                            {
                                // Each label becomes a text dot showing its index, and its id is
                                // returned to the caller through obj_ids.
                                Guid item = doc.Objects.AddTextDot(displayList._index[i].ToString(), displayList._point[i], objectAttributes);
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
