// Stand-in for the host SDK's archive library: indexed bitmap items, stored as PNG bytes like the unindexed ones.
using System.Drawing;
using System.IO;

namespace GH_IO.Serialization
{
    public partial interface GH_IWriter
    {
        void SetDrawingBitmap(string name, int index, Bitmap value);
    }

    public partial interface GH_IReader
    {
        Bitmap GetDrawingBitmap(string name, int index);
    }

    public partial class GH_Chunk
    {
        public void SetDrawingBitmap(string name, int index, Bitmap value)
        {
            using (var ms = new MemoryStream()) { value.Save(ms, System.Drawing.Imaging.ImageFormat.Png); Set(name, index, new PngBytes { Data = ms.ToArray() }); }
        }
        public Bitmap GetDrawingBitmap(string name, int index) => new Bitmap(new MemoryStream(Get<PngBytes>(name, index).Data));
    }
}
