/*
 * Runs queued actions one after another on a single background task, with each action itself run
 * on the thread pool while the runner waits for it. Run enqueues under a lock and starts a runner
 * only when the previous one has completed. The runner dequeues through the same lock and marks
 * itself completed the moment the queue is empty, so an item is never left queued with no runner.
 * A failing action, or a pending cancel, discards every remaining item and runs each one's cancel
 * callback.
 */
using System;
using System.Collections.Concurrent;
using System.Threading.Tasks;

namespace AllaTo.Tools
{
    public class ActionHandler
    {
        private class ActionWithExceptionHandling
        {
            public Action Action;
            public Action OnCancel;
            public Action<Exception> OnException;

            public ActionWithExceptionHandling(Action action, Action onCancel = null,
                Action<Exception> onException = null)
            {
                Action = action;
                OnCancel = onCancel;
                OnException = onException;
            }
        }

        /// <summary>
        /// Replaced by an already completed task whenever no runner is active, so IsBusy reads
        /// false without needing a null check.
        /// </summary>
        private Task _actionRunner;

        private ConcurrentQueue<ActionWithExceptionHandling> _actionQueue;

        /// <summary>
        /// Set by Cancel and checked by the runner before each dequeued item; an action that is
        /// already running is not interrupted.
        /// </summary>
        private bool _cancellationPending;

        public bool IsBusy => !_actionRunner.IsCompleted;

        private object _lockObject = new object();

        public ActionHandler()
        {
            _actionRunner = Task.FromResult<bool>(false);
            _actionQueue = new ConcurrentQueue<ActionWithExceptionHandling>();
            _cancellationPending = false;
        }

        public void Run(Action action, Action onCancel = null, Action<Exception> onException = null)
        {
            lock (_lockObject)
            {
                if (action == null) return;
                _actionQueue.Enqueue(new ActionWithExceptionHandling(action, onCancel, onException));
                // Checked under the same lock that TryDequeueOrFinish uses, so either the live
                // runner will still dequeue this item, or it has already marked itself finished
                // and a new runner is started here.
                if (!IsBusy) _actionRunner = Task.Run(() => ProcessActionQueue());
            }
        }

        /// <summary>
        /// Pending items are dropped and their cancel callbacks run, but an action that is already
        /// running finishes before the new one starts.
        /// </summary>
        public void RunNext(Action action, Action onCancel = null, Action<Exception> onException = null)
        {
            ClearQueue();
            Run(action, onCancel, onException);
        }

        public void Cancel()
        {
            if (IsBusy)
            {
                _cancellationPending = true;
                // Waits up to 30 seconds for the runner to reach the flag; if it still has not
                // finished, the handler is marked idle anyway so that later Run calls start a
                // fresh runner.
                _actionRunner.Wait(30000);
                if (!_actionRunner.IsCompleted)
                {
                    _actionRunner = Task.FromResult<bool>(false);
                }

                _cancellationPending = false;
            }
        }

        private void ProcessActionQueue(bool rethrow = false)
        {
            try
            {
                while (TryDequeueOrFinish(out ActionWithExceptionHandling item))
                {
                    if (_cancellationPending)
                    {
                        if (item.OnCancel != null)
                        {
                            Task.Run(item.OnCancel).Wait();
                        }

                        ClearQueue();
                        break;
                    }

                    try
                    {
                        // Task.Wait wraps an action's exception in an AggregateException, which is
                        // why the handler below unwraps InnerException before passing it on.
                        Task.Run(item.Action).Wait();
                    }
                    catch (Exception ae)
                    {
                        if (item.OnException != null)
                        {
                            if (ae is AggregateException)
                            {
                                item.OnException(ae.InnerException);
                            }
                            else
                            {
                                item.OnException(ae);
                            }
                        }

                        // After a failure, items still waiting are discarded and their cancel
                        // callbacks run.
                        ClearQueue();
                    }

                    // Resets the retry state once an item has been handled, so the single allowed
                    // retry applies to each failure rather than to the whole run.
                    rethrow = false;
                }
            }
            catch (InvalidOperationException)
            {
                // An InvalidOperationException from outside the per-action try, for example from a
                // callback, is retried once by re-entering the loop. A second one in a row resets
                // the handler to an empty, idle state and propagates.
                if (rethrow)
                {
                    _actionRunner = Task.FromResult<bool>(false);
                    _actionQueue = new ConcurrentQueue<ActionWithExceptionHandling>();
                    _cancellationPending = false;
                    throw;
                }
                else
                {
                    ProcessActionQueue(true);
                }
            }
        }

        /// <summary>
        /// Dequeuing and marking the runner finished happen in one locked step, which matches the
        /// busy check in Run.
        /// </summary>
        private bool TryDequeueOrFinish(out ActionWithExceptionHandling item)
        {
            lock (_lockObject)
            {
                if (_actionQueue.TryDequeue(out item)) return true;
                _actionRunner = Task.FromResult<bool>(false);
                return false;
            }
        }

        private void ClearQueue()
        {
            lock (_lockObject)
            {
                while (_actionQueue.TryDequeue(out ActionWithExceptionHandling item))
                {
                    if (item.OnCancel != null)
                    {
                        Task.Run(item.OnCancel).Wait();
                    }
                }
            }
        }
    }
}
