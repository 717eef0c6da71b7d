// Stand-in for the host SDK: small general helpers.
namespace Grasshopper
{
    public static partial class Utility
    {
        public static T TernaryIf<T>(bool condition, T ifTrue, T ifFalse) => condition ? ifTrue : ifFalse;
    }
}
