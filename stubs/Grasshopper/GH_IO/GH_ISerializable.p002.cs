// Stand-in for the host SDK's archive interface of objects that write and read themselves.
namespace GH_IO
{
    public partial interface GH_ISerializable
    {
        bool Write(Serialization.GH_IWriter writer);
        bool Read(Serialization.GH_IReader reader);
    }
}
