namespace AllaTo.Components
{
    using Grasshopper.Kernel;
    using AllaTo.Tools;
    using AllaTo.Types;
    using Tekla.Structures.Model;

    /// <summary>
    /// The Tekla NumberingAttributes Grasshopper Component
    /// </summary>
    /// <seealso cref="AllaTo.Components.TeklaComponentBase" />
    public class NumberingAttributesComponent : TeklaComponentBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NumberingAttributesComponent"/> class.
        /// </summary>
        public NumberingAttributesComponent()
            : base(ParamInfos.NumberingAttributesComponent)
        {
        }

        /// <summary>
        /// Gets the exposure.
        /// </summary>
        /// <value>
        /// The exposure.
        /// </value>
        public override GH_Exposure Exposure => GH_Exposure.secondary;

        /// <summary>
        /// Gets the icon.
        /// </summary>
        /// <value>
        /// The icon.
        /// </value>
        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconNumbering;

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="dataAccess">The DA object is used to retrieve from inputs and store in outputs.</param>
        protected override void SolveInstance(IGH_DataAccess dataAccess)
        {
            // setup input options
            var attributes = new NumberingAttributesPrimitive();

            // part and assembly naming things
            if (!dataAccess.GetData(ParamInfos.PartNumberPrefix.Name, ref attributes.PartNumberPrefix))
            {
                // A missing prefix becomes null, while the registered default is an empty string;
                // the two are passed on as given.
                attributes.PartNumberPrefix = null;
            }

            if (!dataAccess.GetData(ParamInfos.PartNumberStartNumber.Name, ref attributes.PartNumberStartNumber))
            {
                // This fallback is zero, while the registered default start number is 1.
                attributes.PartNumberStartNumber = 0;
            }

            if (!dataAccess.GetData(ParamInfos.AssemblyNumberPrefix.Name, ref attributes.AssemblyNumberPrefix))
            {
                attributes.AssemblyNumberPrefix = null;
            }

            if (!dataAccess.GetData(ParamInfos.AssemblyNumberStartNumber.Name, ref attributes.AssemblyNumberStartNumber))
            {
                attributes.AssemblyNumberStartNumber = 0;
            }

            // position things
            if (!dataAccess.GetData(ParamInfos.CastUnitType.Name, ref attributes.CastUnitType))
            {
                // A missing cast unit type is left as null for the attributes to handle.
                attributes.CastUnitType = null;
            }

            if (!dataAccess.GetData(ParamInfos.PourPhase.Name, ref attributes.PourPhase))
            {
                attributes.PourPhase = 0;
            }

            dataAccess.SetData(ParamInfos.NumberingAttributes.Name, new NumberingAttributesGoo(attributes.GetAttributes()));
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        /// <param name="pManager">Parameter Manager</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.PartNumberPrefix.Name, ParamInfos.PartNumberPrefix.NickName, ParamInfos.PartNumberPrefix.Description, GH_ParamAccess.item, string.Empty);
            pManager.AddIntegerParameter(ParamInfos.PartNumberStartNumber.Name, ParamInfos.PartNumberStartNumber.NickName, ParamInfos.PartNumberStartNumber.Description, GH_ParamAccess.item, 1);
            pManager.AddTextParameter(ParamInfos.AssemblyNumberPrefix.Name, ParamInfos.AssemblyNumberPrefix.NickName, ParamInfos.AssemblyNumberPrefix.Description, GH_ParamAccess.item, string.Empty);
            pManager.AddIntegerParameter(ParamInfos.AssemblyNumberStartNumber.Name, ParamInfos.AssemblyNumberStartNumber.NickName, ParamInfos.AssemblyNumberStartNumber.Description, GH_ParamAccess.item, 1);

            // The cast unit type is chosen from the enum, with 0 as its default.
            pManager.AddParameter(new EnumParam<Part.CastUnitTypeEnum>(ParamInfos.CastUnitType, GH_ParamAccess.item, 0));
            pManager.AddIntegerParameter(ParamInfos.PourPhase.Name, ParamInfos.PourPhase.NickName, ParamInfos.PourPhase.Description, GH_ParamAccess.item, 0);

            // All inputs are optional, so any subset can be left unconnected.
            for (var i = 0; i < pManager.ParamCount; i++)
            {
                pManager[i].Optional = true;
            }
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        /// <param name="pManager">Parameter Manager</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddParameter(new NumberingAttributesParam(ParamInfos.NumberingAttributes, GH_ParamAccess.item));
        }
    }
}
