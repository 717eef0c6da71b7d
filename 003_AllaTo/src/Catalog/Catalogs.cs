/*
 * Keeps one shared instance of each catalog dialog, created once in the static constructor and
 * reused for every pick. Each Pick method seeds its form with the caller's current value, shows it
 * modally at the mouse cursor, and returns the chosen value on OK or null on any other dialog
 * result. On OK, the string pickers turn a null selection into an empty string, so callers can
 * tell a cancel (null) from an empty choice ("").
 */
using System.Windows.Forms;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Dialog;
using Tekla.Structures.Geometry3d;

namespace AllaTo.Catalog
{
    public static class Catalogs
    {
        public static MaterialCatalogForm MaterialCatalog { get; private set; }
        public static ProfileCatalogForm ProfileCatalog { get; private set; }
        public static ShapeCatalogForm ShapeCatalog { get; private set; }
        public static ComponentCatalogForm ComponentCatalog { get; private set; }
        public static ReinforcementCatalogForm ReinforcementCatalog { get; private set; }

        /// <summary>
        /// Runs once, on first use of the class. The forms then live for the rest of the process,
        /// so anything a form holds, such as its last selection, carries over into the next pick.
        /// </summary>
        static Catalogs()
        {
            MaterialCatalog = new MaterialCatalogForm();
            ProfileCatalog = new ProfileCatalogForm();
            ShapeCatalog = new ShapeCatalogForm();
            ComponentCatalog = new ComponentCatalogForm();
            ReinforcementCatalog = new ReinforcementCatalogForm();
        }

        public static string PickMaterial(string currentMaterial)
        {
            MaterialCatalog.SelectedMaterial = currentMaterial;
            if (ShowDialog(MaterialCatalog) == DialogResult.OK)
                return MaterialCatalog.SelectedMaterial ?? "";
            return null;
        }

        public static string PickProfile(string currentProfile)
        {
            ProfileCatalog.SelectedProfile = currentProfile;
            if (ShowDialog(ProfileCatalog) == DialogResult.OK)
                return ProfileCatalog.SelectedProfile ?? "";
            return null;
        }

        public static string PickShape(string currentShape)
        {
            ShapeCatalog.SelectedShape = currentShape;
            if (ShowDialog(ShapeCatalog) == DialogResult.OK)
                return ShapeCatalog.SelectedShape ?? "";
            return null;
        }

        public static ComponentItem PickComponent(ComponentItem currentItem)
        {
            // A null item leaves the form's previous selection in place, so the dialog opens on
            // whatever was picked last.
            if(currentItem!=null)
                ComponentCatalog.SelectedItem = currentItem;
            if (ShowDialog(ComponentCatalog) == DialogResult.OK)
                return ComponentCatalog.SelectedItem;
            return null;
        }

        public static RebarItem PickReinforcement(RebarItem currentItem)
        {
            if (currentItem != null)
                ReinforcementCatalog.SelectedItem = currentItem;
            if (ShowDialog(ReinforcementCatalog) == DialogResult.OK)
                return ReinforcementCatalog.SelectedItem;
            return null;
        }

        private static DialogResult ShowDialog(ApplicationFormBase form)
        {
            // Puts the form's top-left corner at the cursor, in screen coordinates. ShowDialog
            // then blocks until the form sets its DialogResult or is closed.
            form.SetDesktopLocation(Cursor.Position.X, Cursor.Position.Y);
            return form.ShowDialog();
        }
    }
}
