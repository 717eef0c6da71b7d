/*
 * Wraps a ComponentInput so Grasshopper can pass it between components as data and show it in the
 * interface. It also turns a raw ComponentInput object into the wrapper.
 */
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using AllaTo.Tools;

namespace AllaTo.Types
{
    public class ComponentInputGoo : GH_Goo<ComponentInput>
    {
        public ComponentInputGoo()
        { }

        public ComponentInputGoo(ComponentInput cin)
        { Value = cin; }

        #region GH_Goo<ComponentInput>

        /// <summary>
        /// The copy shares the same ComponentInput reference; only the wrapper is new.
        /// </summary>
        public override IGH_Goo Duplicate()
        { return new ComponentInputGoo(Value); }

        /// <summary>
        /// Reports valid even when Value is null, so an empty wrapper still passes Grasshopper's
        /// validity checks.
        /// </summary>
        public override bool IsValid
        { get { return true; } }

        public override bool CastFrom(object source)
        {
            if (source is ComponentInput)
            {
                Value = (source as ComponentInput);
                return true;
            }
            else
                return base.CastFrom(source);
        }
        #endregion

        #region IGH_QuickCast Members

        public override string ToString()
        {
            // Value.Count is read only when a value exists, so an empty wrapper never dereferences
            // null.
            return Value == null ? "No value" : Value.GetType().ToShortString() + " (" + Value.Count + ")";
        }

        public override string TypeDescription
        { get { return "Tekla plugin input"; } }

        public override string TypeName
        { get { return typeof(ComponentInput).ToShortString(); } }
        #endregion
    }
}
