/*
 * Builds one deforming-attributes value from ten optional numeric inputs: two angles, cambering,
 * shortening, and start and end point offsets along X, Y and Z. SolveInstance reads each input by
 * its registered name straight into a member of a DeformingAttributesPrimitive. Whenever a read
 * yields nothing, it substitutes zero. It then wraps the result of GetAttributes in a
 * DeformingAttributesGoo for the single output. RegisterInputParams and SolveInstance must stay in
 * step: every name read in SolveInstance has to be a registered input, and the name passed to
 * SetData must match the registered output.
 */
namespace AllaTo.Components
{
    using Grasshopper.Kernel;
    using AllaTo.Tools;
    using AllaTo.Types;

    /// <summary>
    /// The Tekla DeformingAttributes Grasshopper Component
    /// </summary>
    /// <seealso cref="AllaTo.Components.TeklaComponentBase" />
    public class DeformingAttributesComponent : TeklaComponentBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DeformingAttributesComponent"/> class.
        /// </summary>
        public DeformingAttributesComponent()
            : base(ParamInfos.DeformingAttributesComponent)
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
        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconDeforming;

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="dataAccess">The DA object is used to retrieve from inputs and store in outputs.</param>
        protected override void SolveInstance(IGH_DataAccess dataAccess)
        {
            // setup input options
            var attributes = new DeformingAttributesPrimitive();
            // GetData writes through ref into the primitive's Angle member, so that member has to
            // be a field rather than a property. When the read returns false, the field is set to
            // zero so the result always holds a defined number.
            if (!dataAccess.GetData(ParamInfos.DeformingDataAngle.Name, ref attributes.Angle))
            {
                attributes.Angle = 0;
            }

            if (!dataAccess.GetData(ParamInfos.DeformingDataAngle2.Name, ref attributes.Angle2))
            {
                attributes.Angle2 = 0;
            }

            // Cambering and shortening follow the same read-or-zero pattern, so a disconnected or
            // empty input gives 0.
            if (!dataAccess.GetData(ParamInfos.DeformingDataCambering.Name, ref attributes.Cambering))
            {
                attributes.Cambering = 0;
            }

            if (!dataAccess.GetData(ParamInfos.DeformingDataShortening.Name, ref attributes.Shortening))
            {
                attributes.Shortening = 0;
            }

            // Dx, Dy and Dz hold the start point offset, and Dx2, Dy2 and Dz2 below hold the end
            // point offset. Each is read from its own named input.
            if (!dataAccess.GetData(ParamInfos.StartPointOffsetX.Name, ref attributes.Dx))
            {
                attributes.Dx = 0;
            }

            if (!dataAccess.GetData(ParamInfos.StartPointOffsetY.Name, ref attributes.Dy))
            {
                attributes.Dy = 0;
            }

            if (!dataAccess.GetData(ParamInfos.StartPointOffsetZ.Name, ref attributes.Dz))
            {
                attributes.Dz = 0;
            }

            if (!dataAccess.GetData(ParamInfos.EndPointOffsetX.Name, ref attributes.Dx2))
            {
                attributes.Dx2 = 0;
            }

            if (!dataAccess.GetData(ParamInfos.EndPointOffsetY.Name, ref attributes.Dy2))
            {
                attributes.Dy2 = 0;
            }

            if (!dataAccess.GetData(ParamInfos.EndPointOffsetZ.Name, ref attributes.Dz2))
            {
                attributes.Dz2 = 0;
            }

            // GetAttributes turns the filled primitive into the object that is wrapped for output.
            // One item is produced per solve, which matches the item access of the output
            // parameter.
            dataAccess.SetData(ParamInfos.DeformingAttributes.Name, new DeformingAttributesGoo(attributes.GetAttributes()));
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        /// <param name="pManager">Parameter Manager</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Each input is registered with item access and a default of 0, so every solve
            // iteration sees one number per input. The same zero is the fallback in SolveInstance.
            pManager.AddNumberParameter(ParamInfos.DeformingDataAngle.Name, ParamInfos.DeformingDataAngle.NickName, ParamInfos.DeformingDataAngle.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.DeformingDataAngle2.Name, ParamInfos.DeformingDataAngle2.NickName, ParamInfos.DeformingDataAngle2.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.DeformingDataCambering.Name, ParamInfos.DeformingDataCambering.NickName, ParamInfos.DeformingDataCambering.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.DeformingDataShortening.Name, ParamInfos.DeformingDataShortening.NickName, ParamInfos.DeformingDataShortening.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.StartPointOffsetX.Name, ParamInfos.StartPointOffsetX.NickName, ParamInfos.StartPointOffsetX.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.StartPointOffsetY.Name, ParamInfos.StartPointOffsetY.NickName, ParamInfos.StartPointOffsetY.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.StartPointOffsetZ.Name, ParamInfos.StartPointOffsetZ.NickName, ParamInfos.StartPointOffsetZ.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.EndPointOffsetX.Name, ParamInfos.EndPointOffsetX.NickName, ParamInfos.EndPointOffsetX.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.EndPointOffsetY.Name, ParamInfos.EndPointOffsetY.NickName, ParamInfos.EndPointOffsetY.Description, GH_ParamAccess.item, 0);
            pManager.AddNumberParameter(ParamInfos.EndPointOffsetZ.Name, ParamInfos.EndPointOffsetZ.NickName, ParamInfos.EndPointOffsetZ.Description, GH_ParamAccess.item, 0);
            // Marks all ten inputs as optional so the component still solves with nothing wired.
            // ParamCount covers exactly the parameters added above.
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
            // Single item output, registered under the name that SolveInstance uses as its key in
            // SetData.
            pManager.AddParameter(new DeformingAttributesParam(ParamInfos.DeformingAttributes, GH_ParamAccess.item));
        }
    }
}
