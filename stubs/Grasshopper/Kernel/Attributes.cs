// Stand-in for the host SDK's canvas attributes: the layout box of an object on the canvas, its
// grips, selection and mouse responses. There is no canvas here; nothing calls Render.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;

namespace Grasshopper.Kernel
{
    public partial interface IGH_Attributes
    {
        IGH_DocumentObject DocObject { get; }
        IGH_Attributes Parent { get; set; }
        IGH_Attributes GetTopLevel { get; }
        RectangleF Bounds { get; set; }
        PointF Pivot { get; set; }
        bool Selected { get; set; }
        PointF InputGrip { get; }
        PointF OutputGrip { get; }
        void ExpireLayout();
        void PerformLayout();
    }

    public enum GH_WireDisplay { @default, faint, hidden }

    public abstract partial class GH_Attributes<T> : IGH_Attributes where T : IGH_DocumentObject
    {
        protected GH_Attributes(T owner) { Owner = owner; }
        public T Owner { get; }
        public IGH_DocumentObject DocObject => Owner;
        IGH_Attributes _parent;
        /// <summary>A component's parameter has the component's attributes as parent.</summary>
        public IGH_Attributes Parent { get => _parent ?? ((Owner as IOwnedParam)?.Owner)?.Attributes; set => _parent = value; }
        public IGH_Attributes GetTopLevel => Parent == null ? this : Parent.GetTopLevel;
        public virtual RectangleF Bounds { get; set; }
        public virtual PointF Pivot { get; set; }
        public virtual bool Selected { get; set; }
        public virtual bool HasInputGrip => true;
        public virtual bool HasOutputGrip => true;
        public virtual PointF InputGrip => new PointF(Bounds.Left, (Bounds.Top + Bounds.Bottom) / 2);
        public virtual PointF OutputGrip => new PointF(Bounds.Right, (Bounds.Top + Bounds.Bottom) / 2);
        public virtual void ExpireLayout() { }
        public void PerformLayout() => Layout();
        protected virtual void Layout() { }
        protected virtual void PrepareForRender(GH_Canvas canvas) { }
        /// <summary>
        /// Render has an empty body here. In the host it draws the object on the canvas.
        /// </summary>
        protected virtual void Render(GH_Canvas canvas, Graphics graphics, GH_CanvasChannel channel) { }
        /// <summary>Wires are drawn by the canvas; without one there is nothing to draw.</summary>
        protected void RenderIncomingWires(GH_Painter painter, IEnumerable<IGH_Param> sources, GH_WireDisplay style) { }
        public virtual void SetupTooltip(PointF canvasPoint, GH_TooltipDisplayEventArgs e)
        {
            e.Title = Owner.Name;
            e.Description = Owner.Description;
        }
        public virtual GH_ObjectResponse RespondToMouseDown(GH_Canvas sender, GH_CanvasMouseEvent e) => GH_ObjectResponse.Ignore;
        public virtual GH_ObjectResponse RespondToMouseUp(GH_Canvas sender, GH_CanvasMouseEvent e) => GH_ObjectResponse.Ignore;
        public virtual GH_ObjectResponse RespondToMouseMove(GH_Canvas sender, GH_CanvasMouseEvent e) => GH_ObjectResponse.Ignore;
        public virtual GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e) => GH_ObjectResponse.Ignore;
    }
}

namespace Grasshopper.Kernel.Attributes
{
    public partial class GH_ComponentAttributes : GH_Attributes<IGH_Component>
    {
        protected RectangleF m_innerBounds;
        public GH_ComponentAttributes(IGH_Component owner) : base(owner) { }
        /// <summary>The component's box without its parameter columns.</summary>
        public RectangleF ContentBox => m_innerBounds.IsEmpty ? Bounds : m_innerBounds;

        /// <summary>Stacks a component's inputs to the left and outputs to the right of its box, 20 units each.</summary>
        public static void LayoutInputParams(IGH_Component owner, RectangleF box) => LayoutColumn(owner.Params.Input, box.Left - 50, box);
        public static void LayoutOutputParams(IGH_Component owner, RectangleF box) => LayoutColumn(owner.Params.Output, box.Right, box);
        static void LayoutColumn(List<IGH_Param> ps, float x, RectangleF box)
        {
            float y = box.Top + (box.Height - 20 * ps.Count) / 2;
            foreach (var p in ps) { if (p.Attributes != null) p.Attributes.Bounds = new RectangleF(x, y, 50, 20); y += 20; }
        }
        public static RectangleF LayoutBounds(IGH_Component owner, RectangleF box)
        {
            var b = box;
            foreach (var p in owner.Params.Input) if (p.Attributes != null) b = RectangleF.Union(b, p.Attributes.Bounds);
            foreach (var p in owner.Params.Output) if (p.Attributes != null) b = RectangleF.Union(b, p.Attributes.Bounds);
            return b;
        }
        protected override void Layout()
        {
            // The box here is a fixed 50 by 40 centred on the pivot, with 50 by 20 parameter boxes
            // on each side. For example, pivot (100, 100) gives an inner box from (75, 80) to
            // (125, 120), and inputs start at x = 25. The host sizes the box and its parameter
            // columns from the component's contents.
            m_innerBounds = new RectangleF(Pivot.X - 25, Pivot.Y - 20, 50, 40);
            LayoutInputParams(Owner, m_innerBounds);
            LayoutOutputParams(Owner, m_innerBounds);
            Bounds = LayoutBounds(Owner, m_innerBounds);
        }
        /// <summary>
        /// This draws nothing here. The host draws the component's box, name and parameter grips
        /// according to these flags.
        /// </summary>
        protected void RenderComponentCapsule(GH_Canvas canvas, Graphics graphics, bool drawComponentBaseBox, bool drawComponentNameBox,
            bool drawJaggedEdges, bool drawParameterGrips, bool drawParameterNames, bool drawZuiElements) { }
    }

    public partial class GH_FloatingParamAttributes : GH_Attributes<IGH_Param>
    {
        public GH_FloatingParamAttributes(IGH_Param owner) : base(owner) { }
    }

    /// <summary>Attributes whose box the user can drag wider or taller, within a minimum size.</summary>
    public abstract partial class GH_ResizableAttributes<T> : GH_Attributes<T> where T : IGH_DocumentObject
    {
        /// <summary>
        /// Only the size limits are declared here. No mouse handling resizes the box, which the
        /// host does by dragging the sizing borders.
        /// </summary>
        protected GH_ResizableAttributes(T owner) : base(owner) { }
        protected abstract Size MinimumSize { get; }
        protected virtual Size MaximumSize => new Size(int.MaxValue, int.MaxValue);
        protected abstract Padding SizingBorders { get; }
    }
}
