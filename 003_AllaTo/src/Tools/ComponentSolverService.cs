/*
 * Tracks whether one component, or any solver belonging to it, is solving. Callers report progress
 * through paired calls: SolvingStarted and SolvingFinished toggle a component-wide flag, and the
 * iteration and async start and finish calls add and remove solvers from two running sets.
 * IsSolving is true while the flag is set or either set is non-empty, and IsSolvingAsync looks
 * only at the async set.
 */
using System.Collections.Generic;
using System.Linq;
using AllaTo.Components;

namespace AllaTo.Tools
{
    class ComponentSolverService
    {
        /// <summary>
        /// Guards _componentSolving and both running sets together, so each property read sees all
        /// three in one state.
        /// </summary>
        private object _solverLock;
        private bool _componentSolving;
        private HashSet<Solver> _runningSolvers;
        private HashSet<Solver> _runningAsyncSolvers;

        public HashSet<Solver> AllSolvers { get; private set; }
        public TeklaComponentBase Component { get; private set; }

        public void AddSolver(Solver solver)
        {
            // AllSolvers is a set, so adding the same solver again keeps a single entry; this add
            // is not guarded by _solverLock.
            AllSolvers.Add(solver);
        }

        public bool IsSolvingAsync
        {
            get
            {
                lock (_solverLock)
                {
                    return _runningAsyncSolvers.Any();
                }
            }
        }

        public bool IsSolving
        {
            get
            {
                lock (_solverLock)
                {
                    return _componentSolving || _runningSolvers.Any() || _runningAsyncSolvers.Any();
                }
            }
        }

        public ComponentSolverService(TeklaComponentBase component)
        {
            Component = component;
            _solverLock = new object();
            _runningSolvers = new HashSet<Solver>();
            _runningAsyncSolvers = new HashSet<Solver>();
            AllSolvers = new HashSet<Solver>();
        }

        /// <summary>
        /// Checks the synchronous set only, so a solver registered solely as async is not counted
        /// here.
        /// </summary>
        public bool OtherSolversRunning(Solver solver)
        {
            lock (_solverLock)
            {
                return _runningSolvers
                    .Where(s => s != solver)
                    .Any();
            }
        }

        public void SolvingStarted()
        {
            lock (_solverLock)
            {
                _componentSolving = true;
            }
        }

        public void SolvingFinished()
        {
            lock (_solverLock)
            {
                _componentSolving = false;
            }
        }

        public void IterationSolverStarted(Solver solver)
        {
            lock (_solverLock)
            {
                _runningSolvers.Add(solver);
            }
        }

        public void IterationSolverFinished(Solver solver)
        {
            lock (_solverLock)
            {
                // Removing from both sets lets this one call end a solver's run whichever way it
                // was registered; Remove on an absent solver does nothing.
                _runningSolvers.Remove(solver);
                _runningAsyncSolvers.Remove(solver);
            }
        }

        public void AsyncIterationSolvingStarted(Solver solver)
        {
            lock (_solverLock)
            {
                _runningAsyncSolvers.Add(solver);
            }
        }

        public void AsyncIterationSolvingFinished(Solver solver)
        {
            lock (_solverLock)
            {
                _runningAsyncSolvers.Remove(solver);
            }
        }
    }
}
