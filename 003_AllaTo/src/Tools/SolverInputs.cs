/*
 * Wraps a list of solver inputs with two flags that travel alongside it, and enumeration goes
 * straight over that list. The class only stores EmptyInputs and BadInputs and never reads them
 * itself.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace AllaTo.Tools
{
    
    public class SolverInputs : IEnumerable<ISolverInput>
    {
        public List<ISolverInput> Inputs;
        public bool EmptyInputs;
        public bool BadInputs;
        
        public SolverInputs(bool emptyInputs = false, bool badInputs = false)
        {
            this.Inputs = new List<ISolverInput>();
            this.EmptyInputs = emptyInputs;
            this.BadInputs = badInputs;
        }

        /// <summary>
        /// Chains to the flag constructor first so Inputs exists before the inputs are added; null
        /// elements are kept until RemoveNulls.
        /// </summary>
        public SolverInputs(IEnumerable<ISolverInput> input, bool emptyInputs = false, bool badInputs = false) : this(emptyInputs, badInputs)
        {
            this.Inputs.AddRange(input);
        }

        public SolverInputs(ISolverInput input, bool emptyInputs = false, bool badInputs = false) : this(emptyInputs, badInputs)
        {
            this.Inputs.Add(input);
        }

        public void Add(ISolverInput input)
        {
            this.Inputs.Add(input);
        }

        public bool Remove(ISolverInput input)
        {
            return Inputs.Remove(input);
        }
        /// <summary>
        /// Removes the solver inputs that are null-value
        /// </summary>
        public void RemoveNulls()
        {
            // Replaces Inputs with a new filtered list instead of editing it, so a reference to
            // the old list taken earlier still holds the nulls.
            Inputs = Inputs.Where(i => i != null).ToList();
        }
        public IEnumerator<ISolverInput> GetEnumerator()
        {
            return Inputs.GetEnumerator();
        }
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
    }
}
