/*
 * Defines plain attribute holders for Tekla rebar, hook, cover, group, mesh, strand, deforming and
 * numbering settings, plus Grasshopper wrappers (Goo) and parameters that carry some of them
 * through a definition. Each Goo here holds its object by reference, reports itself valid and
 * accepts only its own attribute type in CastFrom before deferring to the base class. The typed
 * Params create an empty matching Goo in InstantiateT, so conversion of incoming data runs through
 * that Goo's CastFrom. RebarAttributesParam instead admits any data and, once data is collected,
 * rewrites each item into a RebarAttributesGoo. The Primitive classes build the Tekla structures
 * from flat values.
 */
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;

using Rhino.Geometry;
using System;
using System.Collections;
using AllaTo.Tools;

namespace AllaTo.Types
{
    public class CoverAttributesGoo : GH_Goo<CoverAttributes>
    {
        public CoverAttributesGoo()
        { }

        public CoverAttributesGoo(CoverAttributes attr)
        {
            Value = attr;
        }

        #region GH_Goo<CoverAttributes>
        /// <summary>
        /// The copy reuses the same CoverAttributes reference, so field edits made through either
        /// wrapper are seen by both.
        /// </summary>
        public override IGH_Goo Duplicate()
        { return new CoverAttributesGoo(Value); }

        /// <summary>
        /// Always true, including when Value is null.
        /// </summary>
        public override bool IsValid
        { get { return true; } }

        /// <summary>
        /// Only a CoverAttributes object converts here; any other source is handed to the base
        /// GH_Goo conversion.
        /// </summary>
        public override bool CastFrom(object source)
        {
            if (source is CoverAttributes)
            {
                Value = source as CoverAttributes;
                return true;
            }
            else
                return base.CastFrom(source);
        }
        #endregion

        #region IGH_QuickCast Members

        public override string ToString()
        {
            return Value == null ? "No value" : Value.GetType().ToShortString();
        }

        public override string TypeDescription
        { get { return "Tekla rebar cover thickness attributes"; } }

        public override string TypeName
        { get { return typeof(CoverAttributes).ToShortString(); } }
        #endregion
    }

    /// <summary>
    /// Same wrapping pattern as CoverAttributesGoo, for a start and end hook pair held by
    /// reference.
    /// </summary>
    public class HookAttributesGoo : GH_Goo<HookAttributes>
    {
        public HookAttributesGoo()
        { }

        public HookAttributesGoo(HookAttributes attr)
        {
            Value = attr;
        }

        #region GH_Goo<HookAttributes>
        public override IGH_Goo Duplicate()
        { return new HookAttributesGoo(Value); }

        public override bool IsValid
        { get { return true; } }

        public override bool CastFrom(object source)
        {
            if (source is HookAttributes)
            {
                Value = source as HookAttributes;
                return true;
            }
            else
                return base.CastFrom(source);
        }
        #endregion

        #region IGH_QuickCast Members

        public override string ToString()
        {
            return Value == null ? "No value" : Value.GetType().ToShortString();
        }

        public override string TypeDescription
        { get { return "Tekla rebar hook attributes"; } }

        public override string TypeName
        { get { return typeof(HookAttributes).ToShortString(); } }
        #endregion
    }

    /// <summary>
    /// Blank items are CoverAttributesGoo, so incoming data that is not already the right Goo is
    /// converted through CoverAttributesGoo.CastFrom.
    /// </summary>
    public class CoverAttributesParam : Grasshopper.Kernel.GH_Param<GH_Goo<CoverAttributes>>
    {
        public CoverAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag)
            : base(tag)
        { }

        public CoverAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag, Grasshopper.Kernel.GH_ParamAccess access)
            : base(tag, access)
        { }

        protected override GH_Goo<CoverAttributes> InstantiateT()
        { return new CoverAttributesGoo(); }

        /// <summary>
        /// Fixed identifier for this parameter type; each Param in these files uses a distinct one,
        /// and changing it breaks recognition in saved definitions.
        /// </summary>
        public override Guid ComponentGuid
        { get { return new Guid("7d700685-fabe-4d2f-848d-5e71e5882488"); } }

        protected override System.Drawing.Bitmap Icon
        { get { return Properties.Resources.IconRebarCover; } }
    }

    /// <summary>
    /// Parameter for rebar group settings; blank items are RebarGroupAttributesGoo, whose CastFrom
    /// accepts only RebarGroupAttributes objects.
    /// </summary>
    public class RebarGroupAttributesParam : Grasshopper.Kernel.GH_Param<GH_Goo<RebarGroupAttributes>>
    {
        public RebarGroupAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag)
            : base(tag)
        { }

        public RebarGroupAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag, Grasshopper.Kernel.GH_ParamAccess access)
            : base(tag, access)
        { }

        protected override GH_Goo<RebarGroupAttributes> InstantiateT()
        { return new RebarGroupAttributesGoo(); }

        public override Guid ComponentGuid
        { get { return new Guid("698aeca3-902d-4132-8926-679206b74467"); } }

        protected override System.Drawing.Bitmap Icon
        { get { return Properties.Resources.IconRebarGroup; } }
    }

    /// <summary>
    /// Wrapper for RebarGroupAttributes, held by reference like the other Goo types here.
    /// </summary>
    public class RebarGroupAttributesGoo : GH_Goo<RebarGroupAttributes>
    {
        public RebarGroupAttributesGoo()
        { }

        public RebarGroupAttributesGoo(RebarGroupAttributes attr)
        {
            Value = attr;
        }

        #region GH_Goo<RebarGroupAttributes>
        public override IGH_Goo Duplicate()
        { return new RebarGroupAttributesGoo(Value); }

        public override bool IsValid
        { get { return true; } }

        public override bool CastFrom(object source)
        {
            if (source is RebarGroupAttributes)
            {
                Value = source as RebarGroupAttributes;
                return true;
            }
            else
                return base.CastFrom(source);
        }
        #endregion

        #region IGH_QuickCast Members

        public override string ToString()
        {
            return Value == null ? "No value" : Value.GetType().ToShortString();
        }

        public override string TypeDescription
        { get { return "Tekla rebar group attributes"; } }

        public override string TypeName
        { get { return typeof(RebarGroupAttributes).ToShortString(); } }
        #endregion
    }

    /// <summary>
    /// The wrapper that RebarAttributesParam converts every accepted input into.
    /// </summary>
    public class RebarAttributesGoo : GH_Goo<RebarAttributes>
    {
        public RebarAttributesGoo()
        { }

        public RebarAttributesGoo(RebarAttributes attr)
        {
            Value = attr;
        }

        #region GH_Goo<RebarAttributes>
        public override IGH_Goo Duplicate()
        { return new RebarAttributesGoo(Value); }

        public override bool IsValid
        { get { return true; } }

        public override bool CastFrom(object source)
        {
            if (source is RebarAttributes)
            {
                Value = source as RebarAttributes;
                return true;
            }
            else
                return base.CastFrom(source);
        }
        #endregion

        #region IGH_QuickCast Members

        public override string ToString()
        {
            return Value == null ? "No value" : Value.GetType().ToShortString();
        }

        public override string TypeDescription
        { get { return "Tekla rebar attributes"; } }

        public override string TypeName
        { get { return typeof(RebarAttributes).ToShortString(); } }
        #endregion
    }

    /// <summary>
    /// Parameter for hook pairs; blank items are HookAttributesGoo.
    /// </summary>
    public class HookAttributesParam : Grasshopper.Kernel.GH_Param<GH_Goo<HookAttributes>>
    {
        public HookAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag)
            : base(tag)
        { }

        public HookAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag, Grasshopper.Kernel.GH_ParamAccess access)
            : base(tag, access)
        { }

        protected override GH_Goo<HookAttributes> InstantiateT()
        { return new HookAttributesGoo(); }

        public override Guid ComponentGuid
        { get { return new Guid("c2e63648-1eec-4553-a83c-7b8b793ef843"); } }

        protected override System.Drawing.Bitmap Icon
        { get { return Properties.Resources.IconRebarHook; } }
    }

    /// <summary>
    /// Unlike the other Params, this one is typed on IGH_Goo, so Grasshopper lets any data in and
    /// conversion happens afterwards in OnVolatileDataCollected.
    /// </summary>
    public class RebarAttributesParam : Grasshopper.Kernel.GH_Param<IGH_Goo>
    {
        public RebarAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag)
            : base(tag)
        { }

        public RebarAttributesParam(Grasshopper.Kernel.IGH_InstanceDescription tag, Grasshopper.Kernel.GH_ParamAccess access)
            : base(tag, access)
        { }

        /// <summary>
        /// Blank items are generic object wrappers, matching the untyped data this parameter
        /// admits.
        /// </summary>
        protected override IGH_Goo InstantiateT()
        { return new GH_ObjectWrapper(); }

        /// <summary>
        /// Reports RebarAttributes as the type name even though stored items can be any Goo until
        /// conversion has run.
        /// </summary>
        public override string TypeName
        { get { return typeof(RebarAttributes).ToShortString(); } }

        /// <summary>
        /// Runs after data is collected and replaces items in place, branch by branch, so the tree
        /// keeps its shape. Items that cannot be converted become null and raise an error message
        /// on the parameter, so downstream components see a null instead of the original data.
        /// </summary>
        protected override void OnVolatileDataCollected()
        {
            foreach (var branch in m_data.Branches)
            {
                for (int i = 0; i < branch.Count; i++)
                {
                    var d = branch[i];
                    // Null slots and items already wrapped as RebarAttributes Goo need no
                    // conversion.
                    if (d == null | d is GH_Goo<RebarAttributes>)
                        continue;

                    // Unwraps a RebarAttributes object that arrived inside a generic object
                    // wrapper.
                    if (d is GH_ObjectWrapper && (d as GH_ObjectWrapper).Value is RebarAttributes)
                    {
                        branch[i] = new RebarAttributesGoo((d as GH_ObjectWrapper).Value as RebarAttributes);
                    }
                    else if (d is GH_String)
                    {
                        string s = (d as GH_String).Value;
                        var ra = new RebarAttributes();

                        // Check for rebar size name
                        var rebarItem = Catalog.ReinforcementHelper.GetRebarItem(s);
                        // When the catalog lookup returns an item, size, grade and its bend radius
                        // come from it, the radius as a one-element array; Class stays at 0.
                        if (rebarItem != null)
                        {
                            ra.Size = rebarItem.Size;
                            ra.Grade = rebarItem.Grade;
                            ra.RadiusValues = new[] { rebarItem.BendRadius };
                        }
                        else
                        {
                            // Without a catalog item, the text itself becomes the size, and if it
                            // also parses as an integer it sets the class too: "5" gives Size "5"
                            // and Class 5, while "B16" gives Size "B16" and Class 0.
                            ra.Size = s;

                            // Or check for rebar class
                            int rclass = -1;
                            if (int.TryParse(s, out rclass))
                            {
                                ra.Class = rclass;
                            }
                        }

                        branch[i] = new RebarAttributesGoo(ra);
                    }
                    else if (d is GH_Integer)
                    {
                        // Assume it is a rebar class
                        int rclass = (d as GH_Integer).Value;
                        // An integer is used both as the class and as the size text, so 7 gives
                        // Size "7" and Class 7.
                        branch[i] = new RebarAttributesGoo(
                            new RebarAttributes() { Size = rclass.ToString(), Class = rclass });
                    }
                    else if (d is GH_Number)
                    {
                        // Assume it is a rebar class
                        int rclass = (int)(d as GH_Number).Value;
                        // The cast truncates toward zero, so 12.7 gives Class 12 and Size "12",
                        // and -3.9 gives -3.
                        branch[i] = new RebarAttributesGoo(
                            new RebarAttributes() { Size = rclass.ToString(), Class = rclass });
                    }
                    else
                    {
                        // The message names both the Grasshopper type name and the .NET type of
                        // the rejected item.
                        AddRuntimeMessage(Grasshopper.Kernel.GH_RuntimeMessageLevel.Error,
                            "Data of type " + d.TypeName + " (" + d.GetType().ToString() +
                            ") could not be converted into RebarAttributes");
                        // Nulling the slot keeps branch indices aligned with the input while
                        // dropping the unusable value.
                        branch[i] = null;
                    }
                }
            }
        }

        public override Guid ComponentGuid
        { get { return new Guid("47c06b66-2335-432a-bf56-d720e890089a"); } }

        protected override System.Drawing.Bitmap Icon
        { get { return Properties.Resources.IconRebarAttributes; } }
    }

    /// <summary>
    /// Name, Size, Grade, RadiusValues and Class are written by XmlSerializer; the three fields
    /// marked XmlIgnore below are left out of XML output.
    /// </summary>
    public class RebarAttributes
    {
        public string Name;
        public string Size;
        public string Grade;
        public double[] RadiusValues;
        public int Class;

        [System.Xml.Serialization.XmlIgnore]
        public int? Phase = null;
        [System.Xml.Serialization.XmlIgnore]
        public Attributes UDAs;
        [System.Xml.Serialization.XmlIgnore]
        public Tekla.Structures.Model.NumberingSeries NumberingSeries = new Tekla.Structures.Model.NumberingSeries("", 1);
    }

    /// <summary>
    /// Start and end hook definitions of a bar; both fields are null until assigned.
    /// </summary>
    public class HookAttributes
    {
        public RebarHookData StartHook;
        public RebarHookData EndHook;
    }

    /// <summary>
    /// Flat form of HookAttributes with one shape value and three numbers per end, so hook data can
    /// be built from separate inputs.
    /// </summary>
    public class HookAttributesPrimitive
    {
        public Object StartHookShape; // a string that will be parsed to get the enumerated shape type
        public double StartHookAngle;
        public double StartHookRadius;
        public double StartHookLength;

        public Object EndHookShape; // a string that will be parsed to get the enumerated shape type
        public double EndHookAngle;
        public double EndHookRadius;
        public double EndHookLength;

        /// <summary>
        /// Builds a new HookAttributes with fresh RebarHookData for each end. When converting a
        /// shape value yields null, that end becomes CUSTOM_HOOK and still keeps the given angle,
        /// radius and length.
        /// </summary>
        public HookAttributes GetAttributes()
        {
            var attr = new HookAttributes();

            attr.StartHook = new RebarHookData()
            {
                Shape = StartHookShape.ObjectToEnumValue<RebarHookData.RebarHookShapeEnum>() ?? RebarHookData.RebarHookShapeEnum.CUSTOM_HOOK,
                Angle = StartHookAngle,
                Radius = StartHookRadius,
                Length = StartHookLength
            };

            attr.EndHook = new RebarHookData()
            {
                Shape = EndHookShape.ObjectToEnumValue<RebarHookData.RebarHookShapeEnum>() ?? RebarHookData.RebarHookShapeEnum.CUSTOM_HOOK,
                Angle = EndHookAngle,
                Radius = EndHookRadius,
                Length = EndHookLength
            };

            return attr;
        }
    }

    /// <summary>
    /// Cover offsets: the start and end point offsets each pair an offset type with a value, and
    /// OnPlaneOffsets is an untyped ArrayList.
    /// </summary>
    public class CoverAttributes
    {
        public ArrayList OnPlaneOffsets;
        public double FromPlaneOffset;
        public Tekla.Structures.Model.Reinforcement.RebarOffsetTypeEnum StartPointOffsetType;
        public double StartPointOffsetValue;
        public Tekla.Structures.Model.Reinforcement.RebarOffsetTypeEnum EndPointOffsetType;
        public double EndPointOffsetValue;
        public double StartFromPlaneOffset;
        public double EndFromPlaneOffset;
    }

    public class RebarGroupAttributes
    {
        public BaseRebarGroup.ExcludeTypeEnum ExcludeType;
        public double[] Spacings;
        public BaseRebarGroup.RebarGroupSpacingTypeEnum SpacingType;
        public RebarGroup.RebarGroupStirrupTypeEnum StirrupType;
    }

    public class ReinforcementAttributes
    {
        public ReinforcementAttributes() { }
    }

    public class SingleRebarAttributes
    {
        public SingleRebarAttributes() { }
    }

    public class BaseRebarGroupAttributes
    {
        public BaseRebarGroupAttributes() { }
    }

    public class RebarGroupAttributes2
    {
        public RebarGroupAttributes2() { }
    }

    public class CurvedRebarGroupAttributes
    {
        public CurvedRebarGroupAttributes() { }
    }

    public class CircleRebarGroupAttributes
    {
        public CircleRebarGroupAttributes() { }
    }

    public class RebarMeshAttributes
    {
        public string CatalogName;
        public RebarMesh.RebarMeshCrossBarLocationEnum CrossBarLocation;
        public ArrayList CrossDistances;
        public string CrossSize;
        public bool CutByFatherPartCuts;
        public double EndFromPlaneOffset;
        public RebarHookData EndHook;
        public Point EndPoint;
        public double FromPlaneOffset;
        public double LeftOverhangCross;
        public double LeftOverhangLongitudinal;
        public double Length;
        public ArrayList LongitudinalDistances;
        public string LongitudinalSize;
        public RebarMesh.RebarMeshSpacingMethodEnum LongitudinalSpacingMethod;
        public RebarMesh.RebarMeshTypeEnum MeshType;
        public Polygon Polygon;
        public double RightOverhangCross;
        public double RightOverhangLongitudinal;
        public double StartFromPlaneOffset;
        public RebarHookData StartHook;
        public Point StartPoint;
        public double Width;
    }

    public class RebarStrandAttributes
    {
        public Point EndPoint;
        public ArrayList Patterns;
        public double PullPerStrand;
        public string Size;
        public Point StartPoint;
        public ArrayList Unbondings;
    }

    public class DeformingAttributes
    {
        public DeformingData DeformingData;
        public Offset StartPointOffset;
        public Offset EndPointOffset;

        /// <summary>
        /// Copies the three Tekla objects field by field, so the clone can be edited without
        /// touching this instance. DeformingData, StartPointOffset and EndPointOffset must all be
        /// non-null, or this throws a NullReferenceException.
        /// </summary>
        public DeformingAttributes Clone()
        {
            return new DeformingAttributes()
            {
                DeformingData = new DeformingData() 
                { 
                    Angle=DeformingData.Angle, Angle2=DeformingData.Angle2, 
                    Cambering=DeformingData.Cambering, Shortening=DeformingData.Shortening
                },
                StartPointOffset = new Offset() 
                { 
                    Dx=StartPointOffset.Dx, Dy=StartPointOffset.Dy, Dz=StartPointOffset.Dz 
                }, 
                EndPointOffset = new Offset()
                { 
                    Dx=EndPointOffset.Dx, Dy=EndPointOffset.Dy, Dz=EndPointOffset.Dz
                }
            };
        }
    }

    /// <summary>
    /// Flat form of DeformingAttributes: Dx, Dy and Dz set the start point offset, and Dx2, Dy2 and
    /// Dz2 set the end point offset.
    /// </summary>
    public class DeformingAttributesPrimitive
    {
        public double Angle;
        public double Angle2;
        public double Cambering;
        public double Shortening;
        public double Dx;
        public double Dy;
        public double Dz;
        public double Dx2;
        public double Dy2;
        public double Dz2;

        /// <summary>
        /// Each call builds new Tekla objects, so returned attributes share nothing with earlier
        /// results.
        /// </summary>
        public DeformingAttributes GetAttributes()
        {
            return new DeformingAttributes()
                {
                    DeformingData = new DeformingData() { Angle=Angle, Angle2=Angle2, Cambering=Cambering, Shortening=Shortening },
                    StartPointOffset = new Offset() { Dx=Dx, Dy=Dy, Dz=Dz },
                    EndPointOffset = new Offset() { Dx=Dx2, Dy=Dy2, Dz=Dz2 }
                };
        }
    }

    public class NumberingAttributes
    {
        public NumberingSeries PartNumber;
        public NumberingSeries AssemblyNumber;
        public Part.CastUnitTypeEnum CastUnitType;
        public int PourPhase;

        /// <summary>
        /// Builds new NumberingSeries from each prefix and start number, so the copy's series are
        /// separate objects; PartNumber and AssemblyNumber must be non-null.
        /// </summary>
        public NumberingAttributes Clone()
        {
            return new NumberingAttributes()
                {
                    PartNumber = new Tekla.Structures.Model.NumberingSeries(this.PartNumber.Prefix, this.PartNumber.StartNumber),
                    AssemblyNumber = new Tekla.Structures.Model.NumberingSeries(this.AssemblyNumber.Prefix, this.AssemblyNumber.StartNumber),
                    CastUnitType = this.CastUnitType,
                    PourPhase = this.PourPhase
                };
        }
    }

    /// <summary>
    /// Flat form of NumberingAttributes, built from prefixes, start numbers, a cast unit type value
    /// and a pour phase.
    /// </summary>
    public class NumberingAttributesPrimitive
    {
        public string PartNumberPrefix;
        public int PartNumberStartNumber;
        public string AssemblyNumberPrefix;
        public int AssemblyNumberStartNumber;
        public Object CastUnitType;
        public int PourPhase;

        public NumberingAttributes GetAttributes()
        {
            var attr = new NumberingAttributes()
            {
                PartNumber = new Tekla.Structures.Model.NumberingSeries(this.PartNumberPrefix, this.PartNumberStartNumber),
                AssemblyNumber = new Tekla.Structures.Model.NumberingSeries(this.AssemblyNumberPrefix, this.AssemblyNumberStartNumber)
            };

            // When converting the cast unit value yields null, the result falls back to PRECAST.
            attr.CastUnitType = this.CastUnitType.ObjectToEnumValue<Part.CastUnitTypeEnum>() ?? Part.CastUnitTypeEnum.PRECAST;
            attr.PourPhase = this.PourPhase;
            return attr;
        }
    }
}
