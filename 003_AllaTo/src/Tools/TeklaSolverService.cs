/*
 * Counts solver sections running against the model and commits only when the last one finishes, so
 * overlapping solvers produce one commit. Each section calls SolvingStarted and later
 * SolvingFinished; the menu text gets a marker while work runs and is restored on that last
 * finish.
 */
using System.Threading;

namespace AllaTo.Tools
{
    /// <summary>
    /// Handles the commits to the Tekla model
    /// </summary>
    static class TeklaSolverService
    {
        static TeklaSolverService()
        {
            _runningSolversCount = 0;
            _modelCommitLock = new object();
        }

        private static int _runningSolversCount;
        private static object _modelCommitLock;

        internal static void SolvingStarted()
        {
            lock (_modelCommitLock)
            {
                GrasshopperUIModifier.SetTeklaMenuText(GrasshopperUIModifier.TeklaMenuText + " ⭮");
                Interlocked.Increment(ref _runningSolversCount);
            }
        }

        internal static void SolvingFinished(CancellationToken token = default(CancellationToken), bool commitChanges = true, string debugId = "[NO_ID]")
        {
            bool lockTaken = false;
            try
            {
                // Polls for the lock every 10 ms so a cancelled caller can give up; on that early
                // return nothing is committed, but finally still decrements the count.
                while (!(lockTaken = Monitor.TryEnter(_modelCommitLock)))
                {
                    Thread.Sleep(10);

                    if (token != default(CancellationToken) && token.IsCancellationRequested)
                    {
                        return;
                    }
                }
                // The caller is still counted here; e.g. with two running, the first to finish
                // sees 2 and skips, and the second sees 1 and commits.
                if (_runningSolversCount <= 1)
                {
                    if (commitChanges)
                    {
                        ModelInteractor.CommitChanges();
                    }
                    GrasshopperUIModifier.RestoreTeklaMenuText();
                }
            }
            finally
            {
                // count is decremented regardless if the commit changes succeeded or not
                Interlocked.Decrement(ref _runningSolversCount);
                if (lockTaken) Monitor.Exit(_modelCommitLock);
            }
        }
    }
}
