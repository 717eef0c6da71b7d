using System;
using Grasshopper.Kernel;

namespace AllaTo.Components
{
    /// <summary>
    /// Generic AllaTo Catalog GH component
    /// </summary>
    public abstract class CatalogBaseComponent : TeklaComponentBase
    {
        public CatalogBaseComponent(GH_InstanceDescription info) : base(info) { }

        /// <summary>
        /// Allows us to provide our own component attributes that handle mouse double-click events.
        /// </summary>
        public override void CreateAttributes()
        {
            // These custom attributes replace the default ones so that a double-click on the
            // component can be handled.
            m_attributes = new CatalogBaseComponentAttributes(this);
        }

        protected override void AppendAdditionalComponentMenuItems(System.Windows.Forms.ToolStripDropDown menu)
        {
            base.AppendAdditionalComponentMenuItems(menu);

            Menu_AppendSeparator(menu);

            // The context-menu entry gives a second route to the same catalog picker.
            Menu_AppendItem(menu, "Pick from catalog...", PickFromCatalogMenuItem_Clicked);
        }

        private void PickFromCatalogMenuItem_Clicked(object sender, EventArgs e)
        {
            PickFromCatalog();
        }

        #region Abstract members

        /// <summary>
        /// Opens catalog window and allows the user to pick a dropdown item programmatically
        /// </summary>
        public abstract void PickFromCatalog();

        #endregion

        /// <summary>
        /// Updates the message of this component to provide visual feedback as to the selected value.
        /// </summary>
        protected void SetMessage(string message)
        {
            // Null or whitespace shows as "[not set]", so an unselected catalog item is still
            // visible on the canvas.
            message = !string.IsNullOrWhiteSpace(message) ? message : "[not set]";
            // Messages longer than 12 characters are cut to 10 plus an ellipsis, so
            // "ABCDEFGHIJKLM" shows as "ABCDEFGHIJ…".
            if (message.Length > 12)
            {
                // Ellipsis keeps message visually less overwhelming
                message = message.Substring(0, 10) + "…";
            }
            Message = message;
        }
    }
}
