// Stand-in for the host SDK's archives: reading an indexed string item that may be absent.
namespace GH_IO.Serialization
{
    public partial interface GH_IReader
    {
        bool TryGetString(string name, int index, ref string value);
    }

    public partial class GH_Chunk
    {
        public bool TryGetString(string name, int index, ref string value)
        {
            if (!ItemExists(name, index)) return false;
            value = GetString(name, index);
            return true;
        }
    }
}
