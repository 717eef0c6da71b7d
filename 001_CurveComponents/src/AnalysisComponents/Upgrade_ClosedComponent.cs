/*
 * Upgrades saved instances of the obsolete Closed component, found by its ID, to the current
 * Closed component. The swapped-in component is given the Periodic output that the current version
 * has.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using System;

namespace AnalysisComponents
{
    public class Upgrade_ClosedComponent : IGH_UpgradeObject
    {
        public Guid UpgradeFrom
        {
            get { return new Guid("{F2030FA9-DB3F-437e-9B50-5607DB6DAF87}"); }
        }

        public Guid UpgradeTo
        {
            get { return new Guid("{323F3245-AF49-4489-8677-7A2C73664077}"); }
        }

        public DateTime Version
        {
            get { return new DateTime(2011, 12, 7, 16, 15, 0); }
        }

        public IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document)
        {
            var original = target as IGH_Component;
            // A target that is not a component is not upgraded, and null is returned.
            if (original == null) return null;
            var replacement = GH_UpgradeUtil.SwapComponents(original, UpgradeTo);

            // This boolean output matches the second output that Component_Closed registers, with
            // the same name, nickname and description.
            var pPeriodic = new Param_Boolean();
            pPeriodic.Name = "周期性";
            pPeriodic.NickName = "P";
            pPeriodic.Description = "True为曲线是周期的";
            replacement.Params.RegisterOutputParam(pPeriodic);

            return replacement;
        }
    }
}
