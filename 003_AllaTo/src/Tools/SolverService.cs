/*
 * Counts running solvers under one lock and calls ModelInteractor.CommitChanges only when the
 * count is at most one at finish, so overlapping solves lead to one commit; each SolvingStarted
 * needs a matching SolvingFinished.
 */
namespace AllaTo.Tools
{
    static class SolverService
    {
        static int _runningSolversCount;
        static object _modelCommitLock;
        static SolverService()
        {
            _runningSolversCount = 0;
            _modelCommitLock = new object();
        }

        internal static void SolvingStarted()
        {
            lock (_modelCommitLock)
            {
                ++_runningSolversCount;
            }
        }

        internal static void SolvingFinished()
        {
            lock (_modelCommitLock)
            {
                try
                {
                    if (_runningSolversCount <= 1)
                    {
                        ModelInteractor.CommitChanges();
                    }
                }
                finally
                {
                    // Runs in finally so the count still drops if the commit throws.
                    --_runningSolversCount;
                }
            }
        }
    }
}
