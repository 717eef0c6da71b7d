// Stand-in for the host SDK's canvas attributes: the layout box of an object on the canvas.
// There is no canvas here; attributes keep their owner and bounds only.
using System.Drawing;

namespace Grasshopper.Kernel
{
    public partial interface IGH_Attributes
    {
        IGH_DocumentObject DocObject { get; }
        IGH_Attributes Parent { get; set; }
        IGH_Attributes GetTopLevel { get; }
        RectangleF Bounds { get; set; }
        PointF Pivot { get; set; }
        void ExpireLayout();
        void PerformLayout();
    }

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
        public virtual void ExpireLayout() { }
        public void PerformLayout() => Layout();
        protected virtual void Layout() { }
    }

    public partial class GH_ComponentAttributes : GH_Attributes<IGH_Component>
    {
        public GH_ComponentAttributes(IGH_Component owner) : base(owner) { }
    }

    public partial class GH_FloatingParamAttributes : GH_Attributes<IGH_Param>
    {
        public GH_FloatingParamAttributes(IGH_Param owner) : base(owner) { }
    }
}
