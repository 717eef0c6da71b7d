/*
 * Hosts the profile catalog control in the shared catalog dialog and passes the profile between
 * them as plain text.
 */
using Tekla.Structures.Dialog.UIControls;

namespace AllaTo.Catalog
{
    public class ProfileCatalogForm : CatalogFormBase
    {
        readonly ProfileCatalog profileCatalog;

        public string SelectedProfile { get; set; }

        public ProfileCatalogForm() : this(new ProfileCatalog()) { }
        ProfileCatalogForm(ProfileCatalog catalog) : base("Set Profile", catalog)
        {
            profileCatalog = catalog;
            // When the catalog is asked to select, it first gets the typed text as its current
            // profile. A finished selection writes its profile back into the text box.
            profileCatalog.SelectClicked += (s, e) => profileCatalog.SelectedProfile = tb_Value.Text;
            profileCatalog.SelectionDone += (s, e) => tb_Value.Text = profileCatalog.SelectedProfile;
        }

        protected override string Current => SelectedProfile;
        protected override void Accept(string text) => SelectedProfile = text;
    }
}
