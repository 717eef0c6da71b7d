/*
 * Upgrades Component_InterpCurveWithTangents_OBSOLETEASWELL (UpgradeFrom) to
 * Component_InterpCurveWithTangents (UpgradeTo), matched by their ComponentGuid values. The extra
 * degree input of the older layout is removed along the way.
 */
using System;
using Grasshopper.Kernel;

namespace CurveComponents
{
    public class Component_InterpCurveWithTangentsUpgrader2 : IGH_UpgradeObject
    {
        public DateTime Version { get { return new DateTime(2017, 1, 30, 13, 48, 0); } }
        public Guid UpgradeFrom { get { return new Guid("{50870118-BE51-4872-AB3C-410D79F2356E}"); } }
        public Guid UpgradeTo { get { return new Guid("{75EB156D-D023-42F9-A85E-2F2456B8BCCE}"); } }

        public IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document)
        {
            var swap = GH_UpgradeUtil.SwapComponents((IGH_Component)target, UpgradeTo);
            // A failed swap returns null, leaving the target as it was.
            if (swap == null) return null;

            // In the older component, index 1 is the degree input D, which the newer component
            // lacks. It is unregistered, and OnParametersChanged is called afterwards so the
            // change is applied.
            var knotStyle = swap.Params.Input[1];
            swap.Params.UnregisterInputParameter(knotStyle);
            swap.Params.OnParametersChanged();

            return swap;
        }
    }
}
