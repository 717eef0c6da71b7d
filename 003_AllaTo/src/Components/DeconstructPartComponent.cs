/*
 * Base for components that deconstruct Tekla parts. It widens the accepted input types to include
 * boolean parts and registers profile, part-attribute, position and numbering outputs, plus an
 * optional deforming output. It also supplies SolvePartAttributes, which a subclass calls from its
 * own solve step with the retrieved objects. The output parameter objects are kept in fields
 * because the solver checks their downstream connections and rewrites their descriptions on every
 * run. Attribute objects are built only for outputs that have recipients.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using ParamInfos = AllaTo.Tools.ParamInfos;
using Tekla.Structures.Model;
using AllaTo.Types;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public abstract class DeconstructPartComponent : DeconstructModelObjectBaseComponent
    {
        /// <summary>
        /// These fields are set in RegisterOutputParams and read by SolvePartAttributes, so the
        /// solver relies on registration having run first.
        /// </summary>
        private IGH_Param _partAttributesParam;
        private IGH_Param _positionParam;
        private IGH_Param _numberingAttributesParam;
        private IGH_Param _deformingParam;
        /// <summary>
        /// Subclasses override this to true to register and fill the deforming-attributes output.
        /// </summary>
        public virtual bool ShowDeformingAttributesOutput => false;

        public DeconstructPartComponent(GH_InstanceDescription info) : base(info) { }

        protected override void RegisterInputParams(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
        {
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterModelObjectInputParam(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager,
    GH_InstanceDescription inputDescription, params System.Type[] types)
        {
            // A missing or empty type list falls back to Part. In either case BooleanPart is
            // appended below, so {Brep} becomes {Brep, BooleanPart}.
            if (types == null || !types.Any())
                //If no type is defined, default to parts
                types = new System.Type[]
                {
                    typeof(Tekla.Structures.Model.Part),
                };
            types = types.Concat(new System.Type[] { typeof(Tekla.Structures.Model.BooleanPart) }).ToArray();
            base.RegisterModelObjectInputParam(pManager, inputDescription, types);
        }

        protected override void RegisterOutputParams(Grasshopper.Kernel.GH_Component.GH_OutputParamManager pManager)
        {
            // The base outputs come first, then profile, part attributes, position, numbering and,
            // when enabled, deforming attributes, in that order.
            base.RegisterOutputParams(pManager);
            pManager.AddTextParameter(ParamInfos.Profile.Name, ParamInfos.Profile.NickName, ParamInfos.Profile.Description, GH_ParamAccess.list);
            _partAttributesParam = new Types.PartAttributesParam(ParamInfos.PartAttributes, GH_ParamAccess.list);
            pManager.AddParameter(_partAttributesParam);
            _positionParam = new Types.PositionParam(ParamInfos.Position, GH_ParamAccess.list);
            pManager.AddParameter(_positionParam);
            _numberingAttributesParam = new Types.NumberingAttributesParam(ParamInfos.NumberingAttributes, GH_ParamAccess.list);
            pManager.AddParameter(_numberingAttributesParam);
            // The deforming parameter is always created so SolvePartAttributes can query it. It is
            // only added to the component when ShowDeformingAttributesOutput is true; if it is not
            // added, its recipient check finds nothing.
            _deformingParam = new DeformingAttributesParam(ParamInfos.DeformingAttributes, GH_ParamAccess.list);
            if (ShowDeformingAttributesOutput) pManager.AddParameter(_deformingParam);

        }

        /// <summary>
        /// Fills a Hashtable with the object's user-defined properties and converts it with
        /// Attributes.Parse.
        /// </summary>
        private Attributes GetUDAs(ModelObject obj)
        {
            System.Collections.Hashtable ht = new System.Collections.Hashtable();
            obj.GetAllUserProperties(ref ht);
            return Tools.Attributes.Parse(ht);
        }

        protected void SolvePartAttributes(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            // The cast is lazy and only runs in the loop below: a non-Part element throws there,
            // while null passes through.
            var parts = objects.Cast<global::Tekla.Structures.Model.Part>();
            var profiles = new List<string>();
            var partsList = new List<PartAttributes>();
            var positions = new List<Position>();
            var numbersList = new List<NumberingAttributes>();
            var deformsList = new List<DeformingAttributes>();
            // Each flag is true only when the output is wired to a downstream parameter. Unwired
            // outputs skip building their objects and show a prompt to connect them instead of
            // their normal description.
            var hasPartAttributes = _partAttributesParam.Recipients.Any();
            var hasPosition = _positionParam.Recipients.Any();
            var hasNumbering = _numberingAttributesParam.Recipients.Any();
            var hasDeformings = _deformingParam.Recipients.Any();
            _partAttributesParam.Description = hasPartAttributes ? ParamInfos.PartAttributes.Description : ParamInfos.ConnectOutputToShowValue.Description;
            _positionParam.Description = hasPosition ? ParamInfos.Position.Description : ParamInfos.ConnectOutputToShowValue.Description;
            _numberingAttributesParam.Description = hasNumbering ? ParamInfos.NumberingAttributes.Description : ParamInfos.ConnectOutputToShowValue.Description;
            _deformingParam.Description = hasDeformings ? ParamInfos.DeformingAttributes.Description : ParamInfos.ConnectOutputToShowValue.Description;
            foreach (var p in parts)
            {
                if (p != null)
                {
                    // The profile string is written for every non-null part, whether or not
                    // anything is connected.
                    profiles.Add(p.Profile.ProfileString);
                    if (hasPartAttributes)
                    {
                        // Phase is null when GetPhase reports failure; the UDAs come from GetUDAs.
                        partsList.Add(new PartAttributes
                        {
                            Name = p.Name,
                            Profile = p.Profile.ProfileString,
                            Material = p.Material.MaterialString,
                            Finish = p.Finish,
                            Class = p.Class,
                            Phase = p.GetPhase(out Phase phase) ? phase.PhaseNumber : new int?(),
                            UDAs = GetUDAs(p)
                        });
                    }
                    if (hasPosition)
                    {
                        positions.Add(p.Position);
                    }

                    if (hasNumbering)
                    {
                        numbersList.Add(new NumberingAttributes
                        {
                            AssemblyNumber = p.AssemblyNumber,
                            CastUnitType = p.CastUnitType,
                            PartNumber = p.PartNumber,
                            PourPhase = p.PourPhase,
                        });
                    }
                    if (hasDeformings)
                    {
                        var def = new DeformingAttributes { DeformingData = p.DeformingData };
                        // Only beams and Breps supply start and end offsets; other part types keep
                        // only DeformingData.
                        if (p is Beam)
                        {
                            def.EndPointOffset = (p as Beam).EndPointOffset;
                            def.StartPointOffset = (p as Beam).StartPointOffset;
                        }
                        else if (p is Brep)
                        {
                            def.EndPointOffset = (p as Brep).EndPointOffset;
                            def.StartPointOffset = (p as Brep).StartPointOffset;
                        }
                        deformsList.Add(def);
                    }
                }
                else //else add a null value
                {
                    // A null input adds a null to each list. This keeps the profile output, and
                    // any connected output, index-aligned with the input.
                    profiles.Add(null);
                    partsList.Add(null);
                    positions.Add(null);
                    numbersList.Add(null);
                    deformsList.Add(null);
                }
            }

            DA.SetDataList(ParamInfos.Profile.Name, profiles);
            // Null entries stay null instead of being wrapped, so empty slots pass through as
            // nulls.
            DA.SetDataList(ParamInfos.PartAttributes.Name, partsList.Select(a => a == null ? null : new PartAttributesGoo(a)));
            DA.SetDataList(ParamInfos.Position.Name, positions.Select(p => p == null ? null : new PositionGoo(p)));
            DA.SetDataList(ParamInfos.NumberingAttributes.Name, numbersList.Select(n => n == null ? null : new NumberingAttributesGoo(n)));
            // This is guarded because the deforming output exists only when
            // ShowDeformingAttributesOutput is true.
            if (ShowDeformingAttributesOutput) DA.SetDataList(ParamInfos.DeformingAttributes.Name, deformsList.Select(d => d == null ? null : new DeformingAttributesGoo(d)));
        }
    }
}
