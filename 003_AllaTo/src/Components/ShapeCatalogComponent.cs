/*
 * Lets the user pick a shape from the Tekla catalog and outputs its name. The component has no
 * inputs, and the picked name is kept in a field that is saved with the document.
 */
using Grasshopper.Kernel;
using AllaTo.Catalog;
using AllaTo.Properties;
using AllaTo.Tools;
using System.Drawing;
using GH_IO.Serialization;

namespace AllaTo.Components
{
    public class ShapeCatalogComponent : CatalogBaseComponent
    {
        string _shape;
 
        public ShapeCatalogComponent() : base(ParamInfos.ShapeCatalogComponent)
        {
            _shape = null;
        }

        public override bool Write(GH_IWriter writer)
        {
            writer.SetString(ParamInfos.Shape.Name, _shape);
            return base.Write(writer);
        }

        public override bool Read(GH_IReader reader)
        {
            // A document saved without a shape keeps the null default.
            reader.TryGetString(ParamInfos.Shape.Name, ref _shape);
            return base.Read(reader);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {

        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Shape.Name, ParamInfos.Shape.NickName, ParamInfos.Shape.Description, GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            SetMessage(_shape);
            // An empty string is output while nothing has been picked.
            DA.SetData(ParamInfos.Shape.Name, _shape ?? "");
        }


        public override void PickFromCatalog()
        {
            var pick = Catalogs.PickShape(_shape);
            // Only a non-null pick that differs from the current name is stored and triggers a
            // recompute; any other result leaves the component untouched.
            if (pick != null && pick != _shape)
            {
                _shape = pick;
                ExpireSolution(true);
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override Bitmap Icon => Resources.IconShape;
    }
}
