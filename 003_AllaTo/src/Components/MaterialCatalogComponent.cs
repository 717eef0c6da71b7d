/*
 * A catalog component that has no inputs and holds one material name chosen through a picker. The
 * name is stored in the Grasshopper document through Write and Read. Each solve shows it as the
 * component message and outputs it as text. PickFromCatalog opens the picker with the current
 * name. It only stores a non-null, different result, and then triggers a new solve.
 */
using System.Drawing;
using Grasshopper.Kernel;
using AllaTo.Catalog;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class MaterialCatalogComponent : CatalogBaseComponent
    {
        /// <summary>
        /// Stays null until a material is picked or read back from a saved document.
        /// </summary>
        private string _material;

        public MaterialCatalogComponent()
          : base(ParamInfos.MaterialCatalogComponent)
        {
            _material = null;
        }

        public override bool Write(GH_IO.Serialization.GH_IWriter writer)
        {
            // The key is the Material parameter name, and Read must look up the same key to
            // restore the value.
            writer.SetString(ParamInfos.Material.Name, _material);
            return base.Write(writer);
        }

        public override bool Read(GH_IO.Serialization.GH_IReader reader)
        {
            reader.TryGetString(ParamInfos.Material.Name, ref _material);
            return base.Read(reader);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager) { }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Material.Name, ParamInfos.Material.NickName, ParamInfos.Material.Description, GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            SetMessage(_material);
            // A null name is output as an empty string, so the text output always carries a value.
            DA.SetData(ParamInfos.Material.Name, _material ?? "");
        }

        public override void PickFromCatalog()
        {
            var material = Catalogs.PickMaterial(_material);
            // A null result or an unchanged name keeps the current state and avoids a needless
            // recompute.
            if (material != null && material != _material)
            {
                _material = material;
                // Expiring the solution reruns SolveInstance so the message and output show the
                // new name.
                ExpireSolution(true);
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;
        protected override Bitmap Icon => Properties.Resources.IconMaterial;
    }
}
