/*
 * Base for solver inputs that write Tekla parts. For each index i it applies optional attribute
 * lists in a fixed order: part attributes, numbering, position, deforming data, then profile,
 * before the base hook. Each list entry is the one ElementAtOrLast returns for i. A null or empty
 * list, or a null entry, leaves the part untouched. Assigning PartAttributes also derives the base
 * Phases and UDAs lists.
 */
using Grasshopper;
using Grasshopper.Kernel;
using AllaTo.Types;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public abstract class PartSolverInput<T> : SolverInput<T>, IPartSolverInput where T : Part
    {
        private IList<PartAttributes> _partAttributes;

        public IList<string> Profiles { get; set; }

        public IList<PartAttributes> PartAttributes
        {
            get
            {
                return _partAttributes;
            }

            set
            {
                // As in the assembly input: per-index Phase and UDAs with null for null entries, a
                // list with no values becomes null, and assigning null changes neither.
                if (value != null)
                {
                    var partPhases = value.Select(a => a == null ? null : a.Phase).ToList();
                    Phases = partPhases.Any(p => p.HasValue) ? partPhases : null;

                    var partUDAs = value.Select(a => a == null ? null : a.UDAs).ToList();
                    UDAs = partUDAs.Any(u => u != null) ? partUDAs : null;
                }
                _partAttributes = value;
            }
        }

        /// <summary>
        /// Supplies missing fields for parts without a valid identifier; it must be set whenever
        /// PartAttributes has a non-null entry for such a part.
        /// </summary>
        public PartAttributes DefaultPartAttributes { get; set; }

        public IList<Position> Positions { get; set; }

        public IList<NumberingAttributes> NumberingAttributes { get; set; }

        public IList<DeformingAttributes> DeformingAttributes { get; set; }

        protected override void PreModifyObject(int i, T part)
        {
            // ApplyPartAttributes may set the profile, but ApplyProfile runs last and overrides it
            // when Profiles has an entry.
            ApplyPartAttributes(i, part);
            ApplyNumberingAttributes(i, part);
            ApplyPositions(i, part);
            ApplyDeformingAttributes(i, part);
            ApplyProfile(i, part);

            base.PreModifyObject(i, part);
        }

        private void ApplyPartAttributes(int i, T part)
        {
            if (PartAttributes == null || !PartAttributes.Any())
                return;

            var partAttr = PartAttributes.ElementAtOrLast(i);
            if (partAttr == null)
                return;

            // Each field falls back separately: a null Class on an existing part keeps its class
            // while a given Name still replaces its name. Material is replaced by a new Material
            // object built from the chosen string.
            if (part.Identifier.IsValid())
            {
                // Existing beams have already all properties -> if null, just keep old value
                part.Class = partAttr.Class ?? part.Class;
                part.Finish = partAttr.Finish ?? part.Finish;
                part.Material = new Material { MaterialString = partAttr.Material ?? part.Material.MaterialString };
                part.Name = partAttr.Name ?? part.Name;
                part.Profile.ProfileString = partAttr.Profile ?? part.Profile.ProfileString;
            }
            else
            {
                // New beams are instantiated with default settings depending on the client language
                // TS automatically throws a conversion exception if part properties are not in english -> set default properties
                part.Class = partAttr.Class ?? DefaultPartAttributes.Class;
                part.Finish = partAttr.Finish ?? DefaultPartAttributes.Finish;
                part.Material = new Material { MaterialString = partAttr.Material ?? DefaultPartAttributes.Material };
                part.Name = partAttr.Name ?? DefaultPartAttributes.Name;
                part.Profile.ProfileString = partAttr.Profile ?? DefaultPartAttributes.Profile;
            }
        }

        private void ApplyNumberingAttributes(int i, T part)
        {
            if (NumberingAttributes == null || !NumberingAttributes.Any())
                return;

            var numberingAttr = NumberingAttributes.ElementAtOrLast(i);
            if (numberingAttr == null)
                return;

            // All four numbering fields are replaced together from one entry, including any null
            // values it holds.
            part.PartNumber = numberingAttr.PartNumber;
            part.AssemblyNumber = numberingAttr.AssemblyNumber;
            part.CastUnitType = numberingAttr.CastUnitType;
            part.PourPhase = numberingAttr.PourPhase;
        }

        private void ApplyPositions(int i, T part)
        {
            if (Positions == null || !Positions.Any())
                return;

            var pos = Positions.ElementAtOrLast(i);
            if (pos == null)
                return;

            part.Position = pos;
        }

        private void ApplyDeformingAttributes(int i, T part)
        {
            if (DeformingAttributes == null || !DeformingAttributes.Any())
                return;

            var deformAttr = DeformingAttributes.ElementAtOrLast(i);
            if (deformAttr == null)
                return;

            // Start and end offsets are copied only for Beam and Brep; other part types receive
            // just the deforming data.
            part.DeformingData = deformAttr.DeformingData;

            if (part is Beam)
            {
                (part as Beam).StartPointOffset = deformAttr.StartPointOffset;
                (part as Beam).EndPointOffset = deformAttr.EndPointOffset;
            }
            else if (part is Brep)
            {
                (part as Brep).StartPointOffset = deformAttr.StartPointOffset;
                (part as Brep).EndPointOffset = deformAttr.EndPointOffset;
            }
        }

        private void ApplyProfile(int i, T part)
        {
            // Apply profile at last since some profiles cannot be applied before other options are adjusted
            if (Profiles != null && Profiles.Any() && Profiles.ElementAtOrLast(i) != null)
                part.Profile.ProfileString = Profiles.ElementAtOrLast(i).Trim();
        }
    }
}
