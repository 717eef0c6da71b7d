/*
 * Defines a hidden placeholder object whose only content is a fixed message panel: LolCat creates
 * LolCatAttributes as its attributes, which lay it out at a fixed 250 by 80 size with no grips and
 * draw, on the objects channel only, a grey capsule holding a white, shadowed text box.
 */
using System;
using System.Drawing;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using CurveComponents.Properties;

namespace OtherComponents
{
    public class LolCatAttributes : GH_Attributes<LolCat>
    {

        public LolCatAttributes(LolCat owner)
          : base(owner)
        {
        }

        public override bool HasInputGrip{get { return false; }}
        public override bool HasOutputGrip{get { return false; }}

        protected override void Layout()
        {
            Size size = new Size(250, 80);
            Bounds = new RectangleF(Pivot, size);
        }

        protected override void Render(GH_Canvas canvas,Graphics graphics,GH_CanvasChannel channel)
        {
            if (channel != GH_CanvasChannel.Objects) { return; }


            var capsule = GH_Capsule.CreateCapsule(Bounds, GH_Palette.Grey);
            capsule.Render(graphics, Selected, false, true);
            capsule.Dispose();

            // The white box sits 4 pixels inside the capsule and the text 4 more inside that, so a
            // 250 by 80 object gives a 242 by 72 box and a 234 by 64 text area.
            Rectangle innerRectangle = GH_Convert.ToRectangle(Bounds);
            innerRectangle.Inflate(-4, -4);

            Rectangle textRectangle = innerRectangle;
            textRectangle.Inflate(-4, -4);

            graphics.FillRectangle(Brushes.White, innerRectangle);
            GH_GraphicsUtil.ShadowRectangle(graphics, innerRectangle, 10, 50);
            graphics.DrawString("我们很抱歉，但Cheezburger.com\n已经更改了他们的服务器，并且\n所有LolCat网址都不再有效。", SystemFonts.CaptionFont, Brushes.Black, textRectangle, GH_TextRenderingConstants.CenterCenter);
            graphics.DrawRectangle(Pens.Black, innerRectangle);
        }
    }

    public class LolCat : GH_DocumentObject
    {
        public LolCat() : base("哦，不！","LolCat","我们很抱歉，但LolCat图片不再可用","参数","Util") { }
        public override void CreateAttributes() { m_attributes = new LolCatAttributes(this); }
        /// <summary>
        /// This Guid is the object's identity in saved documents, so it must not change.
        /// </summary>
        public override Guid ComponentGuid{get { return new Guid("{BBB4DE00-6316-46f5-BF18-B8B8A61092D7}"); }}
        /// <summary>
        /// Hidden exposure keeps the object off the component toolbar.
        /// </summary>
        public override GH_Exposure Exposure{get{return GH_Exposure.hidden;}}
        protected override Bitmap Icon{get{return Resources.LolCats_24x24;}}
    }
}
