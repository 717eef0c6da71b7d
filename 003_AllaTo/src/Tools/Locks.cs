/*
 * Two shared lock objects exposed through read-only properties, so that separate classes can
 * synchronize on the same instance.
 */
using AllaTo.Goos;

namespace AllaTo.Tools
{
    public static class Locks
    {
        private static readonly object _solverFinishedLock = new object();
        private static readonly object _shapeCatalogLock = new object();

        public static object SolverFinishedLock
        {
            get { return _solverFinishedLock; }
        }

        public static object ShapeCatalogLock
        {
            get { return _shapeCatalogLock; }
        }
    }
}
