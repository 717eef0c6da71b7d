namespace AllaTo.Components
{
    using GH_IO.Serialization;
    using Grasshopper.Kernel;
    using AllaTo.Tools;
    using AllaTo.Types;

    /// <summary>
    /// The Tekla Position Grasshopper Component
    /// </summary>
    /// <seealso cref="AllaTo.Components.TeklaComponentBase" />
    public class PositionComponent : TeklaComponentBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PositionComponent"/> class.
        /// </summary>
        public PositionComponent()
            : base(ParamInfos.PositionComponent)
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
        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconPosition;

        /// <summary>
        /// Creates the attributes.
        /// </summary>
        public override void CreateAttributes()
        {
            // Custom attributes hold the chosen placement that the user picks on the canvas.
            this.m_attributes = new PositionComponentAttributes(this);
        }

        /// <summary>
        /// Writes the specified writer.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <returns>bool</returns>
        public override bool Write(GH_IWriter writer)
        {
            // The placement is saved as the enum's name text so that Read can parse it back.
            writer.SetString(ParamInfos.Position.Name, ((PositionComponentAttributes)this.m_attributes).CurrentPosition.ToString());

            return base.Write(writer);
        }

        /// <summary>
        /// Reads the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>bool</returns>
        public override bool Read(GH_IReader reader)
        {
            var enumString = string.Empty;
            // TryGetString leaves enumString empty when the key is missing, and the parse then
            // fails.
            reader.TryGetString(ParamInfos.Position.Name, ref enumString);
            // An older file, a missing key or a bad value falls back to Center and Bottom, the
            // same as the default set at registration.
            if (!System.Enum.TryParse(enumString, out PositionComponentAttributes.Position currentPosition))
            {
                currentPosition = PositionComponentAttributes.Position.Center | PositionComponentAttributes.Position.Bottom;
            }

            ((PositionComponentAttributes)this.m_attributes).CurrentPosition = currentPosition;

            // The placement must be restored before base.Read, which reads the rest of the saved
            // state.
            return base.Read(reader);
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="da">The DA object is used to retrieve from inputs and store in outputs.</param>
        protected override void SolveInstance(IGH_DataAccess da)
        {
            // set up inputs
            var depthOffset = 0D;
            // The offsets start at zero and are used as-is when their inputs give no data.
            var planeOffset = 0D;
            var rotationOffset = 0D;
            // The rotation offset is only read when both the depth and plane offsets were read, so
            // without them rotation stays zero.
            if (da.GetData(ParamInfos.DepthOffsetInput.Name, ref depthOffset) &&
                da.GetData(ParamInfos.PlaneOffsetInput.Name, ref planeOffset))
            {
                da.GetData(ParamInfos.RotationOffsetInput.Name, ref rotationOffset);
            }

            // The placement flags map to Tekla enums; Top is checked before Mid and Bottom, and
            // Left before Center and Right. When no flag matches, depth falls back to BEHIND and
            // plane to MIDDLE.
            var pos = ((PositionComponentAttributes)this.m_attributes).CurrentPosition;
            var position = new Tekla.Structures.Model.Position
            {
                Depth = pos.HasFlag(PositionComponentAttributes.Position.Top)
                            ? Tekla.Structures.Model.Position.DepthEnum.FRONT
                            : pos.HasFlag(PositionComponentAttributes.Position.Mid)
                                ? Tekla.Structures.Model.Position.DepthEnum.MIDDLE
                                : pos.HasFlag(PositionComponentAttributes.Position.Bottom)
                                    ? Tekla.Structures.Model.Position.DepthEnum.BEHIND
                                    : Tekla.Structures.Model.Position.DepthEnum.BEHIND,
                Plane = pos.HasFlag(PositionComponentAttributes.Position.Left)
                            ? Tekla.Structures.Model.Position.PlaneEnum.LEFT
                            : pos.HasFlag(PositionComponentAttributes.Position.Center)
                                ? Tekla.Structures.Model.Position.PlaneEnum.MIDDLE
                                : pos.HasFlag(PositionComponentAttributes.Position.Right)
                                    ? Tekla.Structures.Model.Position.PlaneEnum.RIGHT
                                    : Tekla.Structures.Model.Position.PlaneEnum.MIDDLE,
                Rotation = Tekla.Structures.Model.Position.RotationEnum.TOP,
                DepthOffset = depthOffset,
                PlaneOffset = planeOffset,
                RotationOffset = rotationOffset,
            };
            da.SetData(ParamInfos.Position.Name, new PositionGoo(position));
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        /// <param name="pManager">Parameter Manager</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The registration order is plane, rotation, depth, but SolveInstance reads them by
            // name, so the order does not affect the values.
            pManager.AddNumberParameter(ParamInfos.PlaneOffsetInput.Name, ParamInfos.PlaneOffsetInput.NickName, ParamInfos.PlaneOffsetInput.Description, GH_ParamAccess.item, 0);
            pManager.AddParameter(new RotationParam(ParamInfos.RotationOffsetInput, GH_ParamAccess.item, 0D));
            pManager.AddNumberParameter(ParamInfos.DepthOffsetInput.Name, ParamInfos.DepthOffsetInput.NickName, ParamInfos.DepthOffsetInput.Description, GH_ParamAccess.item, 0);
            for (var i = 0; i < pManager.ParamCount; i++)
            {
                // All offsets are optional and default to zero.
                pManager[i].Optional = true;
            }

            CreateAttributes(); ((PositionComponentAttributes)this.m_attributes).CurrentPosition = PositionComponentAttributes.Position.Center | PositionComponentAttributes.Position.Bottom;
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        /// <param name="pManager">Parameter Manager</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // A single Position item is output for each solve.
            pManager.AddParameter(new PositionParam(ParamInfos.Position, GH_ParamAccess.item));
        }
    }
}
