// Stand-in for the host SDK's goo: two goo of one type are equal when their values are equal
// (list searches such as IndexOf rely on it).
using System.Collections.Generic;

namespace Grasshopper.Kernel.Types
{
    public abstract partial class GH_Goo<T>
    {
        public override bool Equals(object obj) =>
            obj is GH_Goo<T> other && other.GetType() == GetType() && EqualityComparer<T>.Default.Equals(m_value, other.m_value);
        public override int GetHashCode() => m_value == null ? 0 : EqualityComparer<T>.Default.GetHashCode(m_value);
    }
}
