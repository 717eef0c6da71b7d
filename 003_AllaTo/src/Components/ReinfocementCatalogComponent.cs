/*
 * Holds one rebar item (size, grade and bend radius) chosen from the Tekla catalog as component
 * state. It saves that item to the Grasshopper document and restores it from there, and outputs it
 * as a single string. The component has no inputs; the value changes only through PickFromCatalog,
 * which expires the solution so the output and message are recomputed.
 */
using System;

using Grasshopper.Kernel;

using Tekla.Structures.Catalogs;

using AllaTo.Catalog;
using AllaTo.Tools;
using System.Drawing;

namespace AllaTo.Components
{
    /// <summary>
    /// This component provides a method to get rebar grade, size, and bend radius from the model rebar catalog. 
    /// </summary>
    public class ReinfocementCatalogComponent : CatalogBaseComponent
    {
        /// <summary>
        /// Replaced only by a differing catalog pick, and filled field by field when a document is
        /// read.
        /// </summary>
        private RebarItem _rebarItem;

        public ReinfocementCatalogComponent() : base(ParamInfos.ReinfocementCatalogComponent)
        {
            _rebarItem = new RebarItem();
        }

        public override bool Write(GH_IO.Serialization.GH_IWriter writer)
        {
            // The parameter names serve as storage keys, and Read looks up the same keys.
            writer.SetString(ParamInfos.RebarSize.Name, _rebarItem.Size);
            writer.SetString(ParamInfos.RebarGrade.Name, _rebarItem.Grade);
            writer.SetDouble(ParamInfos.RebarRadius.Name, _rebarItem.BendRadius);
            return base.Write(writer);
        }

        public override bool Read(GH_IO.Serialization.GH_IReader reader)
        {
            // These defaults remain when a key is missing from the file. For example, a file with
            // no radius entry restores a bend radius of 0.
            String size = "";
            String grade = "";
            double radius = 0.0d;

            reader.TryGetString(ParamInfos.RebarSize.Name, ref size);
            reader.TryGetString(ParamInfos.RebarGrade.Name, ref grade);
            reader.TryGetDouble(ParamInfos.RebarRadius.Name, ref radius);

            // The loaded values are written into the existing item rather than replacing it.
            _rebarItem.Size = size;
            _rebarItem.Grade = grade;
            _rebarItem.BendRadius = radius;

            return base.Read(reader);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // No input params required, using value in class.            
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.ReinforcingBar.Name, ParamInfos.ReinforcingBar.NickName, ParamInfos.ReinforcingBar.Description, GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // The message reads "size (grade)", for example "12 (B500)". SetMessage cuts text
            // longer than 12 characters to 10 plus an ellipsis, and an empty size shows "[not
            // set]".
            SetMessage(!string.IsNullOrWhiteSpace(_rebarItem.Size) ? _rebarItem.Size + " (" + _rebarItem.Grade + ")" : null);
            string component = ReinforcementHelper.GetRebarItemString(_rebarItem);
            DA.SetData(ParamInfos.ReinforcingBar.Name, component);
        }

        /// <summary>
        /// Pick rebar item from Tekla catalog and updates the current object with the selected items. 
        /// </summary>
        public override void PickFromCatalog()
        {
            // The current item is passed in; a null result leaves the state untouched.
            RebarItem selected = Catalogs.PickReinforcement(_rebarItem);
            if (selected != null)
            {
                // The solution is recomputed only when a field actually differs, so picking the
                // same item again triggers no new solve.
                if (_rebarItem == null || 
                    selected.Grade != _rebarItem.Grade || 
                    selected.Size != _rebarItem.Size || 
                    selected.BendRadius != _rebarItem.BendRadius)
                {
                    _rebarItem = selected;
                    // Expiring with true schedules a new solve, which refreshes both the output
                    // string and the message.
                    ExpireSolution(true);
                }
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override Bitmap Icon => Properties.Resources.IconRebarCatalog;
    }
}
