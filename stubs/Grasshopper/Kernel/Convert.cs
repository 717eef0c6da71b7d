// Stand-in for the host SDK's conversions: wrapping plain values into the goo type that holds them.
using System;
using System.Linq;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    public static partial class GH_Convert
    {
        static Type[] _gooTypes;

        /// <summary>The goo for a value: the goo whose value type is the closest base of the value's type, else a wrapper.</summary>
        public static IGH_Goo ToGoo(object data)
        {
            if (data == null) return null;
            if (data is IGH_Goo goo) return goo;
            if (_gooTypes == null)
                _gooTypes = AppDomain.CurrentDomain.GetAssemblies().Where(a => a.GetName().Name == "Grasshopper")
                    .SelectMany(a => a.GetTypes())
                    .Where(t => !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null && ValueType(t) != null).ToArray();
            for (var t = data.GetType(); t != null; t = t.BaseType)
            {
                var match = _gooTypes.FirstOrDefault(g => ValueType(g) == t);
                if (match == null) continue;
                var result = (IGH_Goo)Activator.CreateInstance(match);
                if (result.CastFrom(data)) return result;
            }
            return new GH_ObjectWrapper(data);
        }

        static Type ValueType(Type goo)
        {
            for (var t = goo; t != null; t = t.BaseType)
                if (t.IsGenericType && t.GetGenericTypeDefinition() == typeof(GH_Goo<>))
                    return t.GetGenericArguments()[0] == typeof(object) ? null : t.GetGenericArguments()[0];
            return null;
        }
    }
}
