/*
 * Wraps the component catalog control in the shared catalog dialog and keeps the picked component
 * as a catalog item, which goes into and comes back out of the text box as its item string.
 */
using Tekla.Structures.Catalogs;

namespace AllaTo.Catalog
{
    /// <summary>Picks a component of the catalog; the text box holds its item string (name; number; type).</summary>
    public class ComponentCatalogForm : CatalogFormBase
    {
        readonly ComponentCatalogCustom componentCatalog;

        public ComponentItem SelectedItem { get; set; }

        public ComponentCatalogForm() : this(new ComponentCatalogCustom()) { }
        ComponentCatalogForm(ComponentCatalogCustom catalog) : base("Select Component", catalog)
        {
            componentCatalog = catalog;
            // A finished catalog selection gives only a name and number, so the item is looked up
            // again to show its full string, type included.
            componentCatalog.SelectionDone += (s, e) =>
                tb_Value.Text = ComponentHelper.GetComponentItemString(ComponentHelper.GetComponentItem(componentCatalog.SelectedName, componentCatalog.SelectedNumber));
        }

        protected override string Current => ComponentHelper.GetComponentItemString(SelectedItem);
        /// <summary>
        /// The typed text is parsed back into an item. A name not in the catalog still gives an
        /// item that carries that name.
        /// </summary>
        protected override void Accept(string text) => SelectedItem = ComponentHelper.GetComponentItem(text);
    }
}
