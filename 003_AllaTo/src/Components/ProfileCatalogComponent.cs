/*
 * A catalog component that has no inputs and keeps one profile name. The name is saved and
 * restored with the Grasshopper document. Each solve shows it as the message and outputs it as
 * text. Picking from the catalog starts from the current profile. Only a non-null result that
 * differs from the current one is stored, and that change triggers a new solve.
 */
using System.Drawing;
using Grasshopper.Kernel;
using AllaTo.Catalog;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class ProfileCatalogComponent : CatalogBaseComponent
    {
        /// <summary>
        /// Null until a profile is chosen or loaded from a saved document.
        /// </summary>
        private string _profile;

        public ProfileCatalogComponent()
          : base(ParamInfos.ProfileCatalogComponent)
        {
            _profile = null;
        }

        public override bool Write(GH_IO.Serialization.GH_IWriter writer)
        {
            // Stored under the Profile parameter name, the same key Read uses to get it back.
            writer.SetString(ParamInfos.Profile.Name, _profile);
            return base.Write(writer);
        }

        public override bool Read(GH_IO.Serialization.GH_IReader reader)
        {
            reader.TryGetString(ParamInfos.Profile.Name, ref _profile);
            return base.Read(reader);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager) { }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Profile.Name, ParamInfos.Profile.NickName, ParamInfos.Profile.Description, GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            SetMessage(_profile);
            // A null profile becomes an empty string so the output is never null.
            DA.SetData(ParamInfos.Profile.Name, _profile ?? "");
        }

        public override void PickFromCatalog()
        {
            var profile = Catalogs.PickProfile(_profile);
            // Ignoring null or identical results means picking the same profile again does not
            // expire the solution.
            if (profile != null && profile != _profile)
            {
                _profile = profile;
                // Triggers a recompute so SolveInstance publishes the newly picked profile.
                ExpireSolution(true);
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconProfile;
    }
}
