/*
 * A value list that fills its items from the input it feeds. At the start of each document
 * solution it looks for the first recipient that is either an integer parameter with named values
 * or a fixed-string parameter, and copies those names into its list. The recipient last handled is
 * kept in _oldRecipient, so the list is rebuilt only when that recipient changes. Double-clicking,
 * handled by the attributes class, clears _oldRecipient and forces a rebuild. Selections survive a
 * rebuild when an item with the same name and expression reappears, and the list takes the
 * recipient's nickname.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Special;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;

namespace AllaTo.Components
{
    public class AutoValueListComponent : GH_ValueList
    {
        /// <summary>
        /// Recipient last used to build the list, compared by reference on each solution start so
        /// an unchanged recipient is skipped. Null means no list has been built yet or a rebuild
        /// was requested.
        /// </summary>
        private IGH_Param _oldRecipient;

        public AutoValueListComponent()
        {
            Name = ParamInfos.AutoValueListComponent.Name;
            NickName = ParamInfos.AutoValueListComponent.NickName;
            Description = ParamInfos.AutoValueListComponent.Description;
            Category = ParamInfos.AutoValueListComponent.Category;
            SubCategory = ParamInfos.AutoValueListComponent.SubCategory;

            // Clearing first leaves the placeholder as the only item until a usable recipient is
            // connected.
            ListItems.Clear();
            ListItems.Add(new GH_ValueListItem("Connect me!", "-1"));
        }


        public override void CreateAttributes()
        {
            m_attributes = new AutoValueListComponentAttributes(this);
        }

        /// <summary>
        /// Subscribes to the given document; removal unsubscribes from the same document.
        /// </summary>
        public override void AddedToDocument(GH_Document document)
        {
            base.AddedToDocument(document);
            document.SolutionStart += Document_SolutionStart;
        }

        public override void RemovedFromDocument(GH_Document document)
        {
            base.RemovedFromDocument(document);
            document.SolutionStart -= Document_SolutionStart;
        }

        private void Document_SolutionStart(object sender, GH_SolutionEventArgs e)
        {
            // Only two kinds of recipient can supply items: a Param_Integer whose HasNamedValues
            // is true, or any Param_FixedString. Because && binds tighter than ||, the
            // named-values test applies only to the integer case.
            var firstRecipientParam = Recipients.FirstOrDefault(r =>
                    r is Param_Integer iparam && iparam.HasNamedValues ||
                    r is Param_FixedString);
            // Nothing to do when no usable recipient exists or the usable one is the same instance
            // as last time.
            if (firstRecipientParam is null || firstRecipientParam == _oldRecipient)
            {
                // Wires exist but none of them supplies names. The first recipient is remembered
                // so the notice is written once rather than on every solution. For example,
                // connecting only a plain number input sets _oldRecipient to it and shows the
                // notice; later solutions return early because _oldRecipient is no longer null.
                if (firstRecipientParam is null && _oldRecipient is null && Recipients.Any())
                {
                    _oldRecipient = Recipients.First();
                    ListItems.Clear();
                    ListItems.Add(new GH_ValueListItem("[no named values for the connected input]", "-1"));
                    ExpireSolution(true);
                }
                return;
            }
            _oldRecipient = firstRecipientParam;
            // The snapshot is taken before ListItems is cleared, because SelectedItems is read
            // from the current items.
            var oldSelectedItems = SelectedItems.ToList();
            if (firstRecipientParam is Param_Integer iparam)
            {
                // Named values are read by reflection from the non-public instance field
                // m_namedValues. If the field is not found, the null-conditional yields null and
                // the method returns. The old items then stay, while _oldRecipient already points
                // at the new recipient.
                var namedValues = (IList)typeof(Param_Integer)
                    .GetField("m_namedValues", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    ?.GetValue(iparam);
                if (namedValues is null) return;
                ListItems.Clear();
                foreach (var valueItem in namedValues)
                {
                    // Each entry's public Name and Value fields are read by reflection. The item
                    // expression is the integer written as text, so picking an item sends that
                    // number to the input.
                    var name = (string)valueItem
                        .GetType().GetField("Name", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)
                        ?.GetValue(valueItem);
                    var val = (int)valueItem
                        .GetType().GetField("Value", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)
                        ?.GetValue(valueItem);
                    var listItem = new GH_ValueListItem(name, val.ToString());
                    ListItems.Add(listItem);
                }
            }
            else if (firstRecipientParam is Param_FixedString fixedStringParam)
            {
                var fixedStrings = fixedStringParam.FixedStrings;
                if (fixedStrings is null) return;
                ListItems.Clear();
                foreach (var fixedString in fixedStrings)
                {
                    // The expression wraps the string in double quotes so it is evaluated as a
                    // text literal. For example, the fixed string Steel becomes an item named
                    // Steel with expression "Steel".
                    var listItem = new GH_ValueListItem(fixedString, "\"" + fixedString + "\"");
                    ListItems.Add(listItem);
                }
            }

            // An item is selected only if an item with the same Name and Expression was selected
            // before the rebuild. Items with no earlier match end up unselected.
            foreach (var vi in ListItems)
            {
                vi.Selected = oldSelectedItems.Any(v => v.Name == vi.Name && v.Expression == vi.Expression);
            }

            NickName = firstRecipientParam.NickName;

            ExpireSolution(true);
        }

        /// <summary>
        /// Clearing _oldRecipient makes the next solution start treat the current recipient as new
        /// and rebuild the list.
        /// </summary>
        public void RecomputeComponent()
        {
            _oldRecipient = null;
            ExpireSolution(true);
        }


        public override GH_Exposure Exposure => GH_Exposure.quarternary;
        protected override Bitmap Icon => Properties.Resources.IconAutoValueList;
        public override Guid ComponentGuid => VersionSpecificConstants.GetGuid(GetType());

    }

    public class AutoValueListComponentAttributes : GH_ValueListAttributes
    {
        public AutoValueListComponentAttributes(AutoValueListComponent owner) :
            base(owner)
        {
        }
        /// <summary>
        /// Replaces the base double-click behaviour entirely, since base is not called. Returns
        /// Handled so the event goes no further.
        /// </summary>
        public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            (Owner as AutoValueListComponent).RecomputeComponent();
            return GH_ObjectResponse.Handled;
        }
    }
}
