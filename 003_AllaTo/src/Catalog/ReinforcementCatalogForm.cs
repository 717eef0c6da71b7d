using System.Windows.Forms;
using Tekla.Structures.Catalogs;

namespace AllaTo.Catalog
{
    /// <summary>Picks a rebar item; the text box holds "size; grade; bend radius".</summary>
    public class ReinforcementCatalogForm : CatalogFormBase
    {
        public RebarItem SelectedItem { get; set; }

        public ReinforcementCatalogForm() : base("Select Reinforcement", new Label()) { }

        protected override string Current => ReinforcementHelper.GetRebarItemString(SelectedItem);
        protected override void Accept(string text) => SelectedItem = ReinforcementHelper.GetRebarItem(text) ?? SelectedItem;
    }
}
