using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Special;


namespace CurveComponents
{
    /// <summary>
    /// Upgrade the InterpCurve to utilize chord-based knot spacings.
    /// </summary>
    public class Component_InterpCurveUpgrader : IGH_UpgradeObject
    {
        /// <summary>
        ///   Gets the date-time stamp when this upgrader was created. Grasshopper
        /// requires this DateTime stamp to make sure later upgraders always
        /// overrule earlier upgraders.
        /// </summary>
        public DateTime Version
        {
            // Grasshopper uses this stamp to order upgraders; a later stamp overrules an earlier
            // one for the same source GUID.
            get { return new DateTime(2012, 4, 2, 16, 00, 00); }
        }
        /// <summary>
        ///   Gets the GUID of the object this upgrader will replace.
        /// </summary>
        public Guid UpgradeFrom
        {
            // Must match the obsolete component's ComponentGuid.
            get { return new Guid("{F5EA9D41-F062-487e-8DBF-7666CA53FBCD}"); }
        }

        /// <summary>
        ///   Gets the GUID of the object that will be introduced by this upgrader.
        /// </summary>
        public Guid UpgradeTo
        {
            // Must match Component_InterpCurve's ComponentGuid.
            get { return new Guid("{2B2A4145-3DFF-41d4-A8DE-1EA9D29EEF33}"); }
        }

        /// <summary>
        ///   Upgrades the specified target.
        /// </summary>
        /// <param name="target">The target which will be replaced by an instance of the same object as defined in <see cref="UpgradeTo"/>.</param>
        /// <param name="document">The document that contains the <paramref name="target"/>.</param>
        /// <returns>An <b>undited</b> replacement object.</returns>
        public IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document)
        {
            //Replace direct GUIDs
            IGH_Component component = GH_UpgradeUtil.SwapComponents((IGH_Component)target, UpgradeTo);
            // No replacement is returned if the swap fails.
            if(component == null) return null;

            //add new parameters
            Param_Integer param = new Param_Integer();
            param.NickName = "K";
            param.Name = "节点样式";
            param.Description = "节点间距(0=均匀,1=弦长,2=弦长平方根)";
            // Persistent value 0 keeps uniform knots, so an upgraded file gives the same curve as
            // the old component, whose new default would otherwise be chord spacing.
            param.SetPersistentData(0);

            // Registered after the swap, so it becomes input 3, the index the new SolveInstance
            // reads for knot style.
            component.Params.RegisterInputParam(param);

            return component;
        }
    }
}
