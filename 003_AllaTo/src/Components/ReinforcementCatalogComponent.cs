/*
 * Exposes one reinforcing bar, held as size, grade and bend radius, as a Grasshopper component
 * with no inputs and a single text output. The bar is chosen through the catalog picker or set
 * from a string, and the helper's string form is what the output, GetValue and the external picker
 * exchange. Write and Read store the three fields under the parameter names so the choice survives
 * saving the document.
 */
using Grasshopper.Kernel;

using AllaTo.Tools;
using AllaTo.Catalog;
using System.Drawing;
using Tekla.Structures.Catalogs;

namespace AllaTo.Components
{
    public class ReinforcementCatalogComponent : CatalogBaseComponent
    {
        private RebarItem _rebarItem;

        public ReinforcementCatalogComponent()
            : base(ParamInfos.ReinfocementCatalogComponent)
        {
            _rebarItem = new RebarItem();
        }

        public override bool Write(GH_IO.Serialization.GH_IWriter writer)
        {
            writer.SetString(ParamInfos.RebarSize.Name, _rebarItem.Size);
            writer.SetString(ParamInfos.RebarGrade.Name, _rebarItem.Grade);
            writer.SetDouble(ParamInfos.RebarRadius.Name, _rebarItem.BendRadius);

            return base.Write(writer);
        }

        public override bool Read(GH_IO.Serialization.GH_IReader reader)
        {
            // Keys missing from the file leave these defaults, so size and grade become empty and
            // the radius becomes zero.
            var size = "";
            var grade = "";
            var radius = 0.0;

            reader.TryGetString(ParamInfos.RebarSize.Name, ref size);
            reader.TryGetString(ParamInfos.RebarGrade.Name, ref grade);
            reader.TryGetDouble(ParamInfos.RebarRadius.Name, ref radius);

            _rebarItem.Size = size;
            _rebarItem.Grade = grade;
            _rebarItem.BendRadius = radius;

            return base.Read(reader);
        }


        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.ReinforcingBar.Name,
                                      ParamInfos.ReinforcingBar.NickName,
                                      ParamInfos.ReinforcingBar.Description,
                                      GH_ParamAccess.item);
        }


        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // A blank size clears the message; otherwise size "16" with grade "B500" shows "16
            // (B500)".
            SetMessage(string.IsNullOrWhiteSpace(_rebarItem.Size) ? null : $"{_rebarItem.Size} ({_rebarItem.Grade})");

            var rebarItemString = ReinforcementHelper.GetRebarItemString(_rebarItem);
            DA.SetData(ParamInfos.ReinforcingBar.Name, rebarItemString);
        }

        public override void PickFromCatalog()
        {
            var rebarItem = Catalog.Catalogs.PickReinforcement(_rebarItem);
            // A null pick keeps the current bar and skips recomputation.
            if (rebarItem is null) return;

            // Only a real change in grade, size or radius replaces the bar, so picking the same
            // bar again does not trigger a new solution.
            if (_rebarItem is null || rebarItem.Grade != _rebarItem.Grade
                || rebarItem.Size != _rebarItem.Size
                || rebarItem.BendRadius != _rebarItem.BendRadius)
            {
                _rebarItem = rebarItem;

                ExpireSolution(true);
            }
        }

        public override string PickFromCatalogExternal(string currentValue)
        {
            // Converts the given string to a bar for the picker and returns the result as a
            // string, leaving this component's own bar untouched.
            var rebarItem = Catalog.Catalogs.PickReinforcement(ReinforcementHelper.GetRebarItem(currentValue));

            return ReinforcementHelper.GetRebarItemString(rebarItem);
        }

        public override string GetValue()
        {
            return ReinforcementHelper.GetRebarItemString(_rebarItem);
        }

        public override void SetValue(string value)
        {
            // Replaces the held bar from its string form without expiring the solution.
            _rebarItem = ReinforcementHelper.GetRebarItem(value);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override Bitmap Icon => Properties.Resources.IconRebarCatalog;
    }
}
