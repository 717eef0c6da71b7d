/*
 * Holds the default attribute sets applied when Tekla objects are created, kept in public static
 * fields and mirrored to an XML file beside the plug-in assembly. The static constructor first
 * fills every field with hard-coded values, then reads the file. Because each instance property
 * forwards to a static field, deserializing an instance overwrites the statics and serializing one
 * writes them out. A missing or unreadable file is replaced by one holding the current values, so
 * user edits take effect on the next load.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using static Grasshopper.Instances;
using AllaTo.Types;
using Tekla.Structures.Model;
using Tekla.Structures;

namespace AllaTo.Tools
{
    public class DefaultAttributes
    {
        /// <summary>
        /// Set in the static constructor. It stays null if locating the assembly fails, in which
        /// case reads report false and writes fail.
        /// </summary>
        private static string _defaultAttributesFilePath;
        /// <summary>
        /// Exists only to be handed to the serializer; the state it carries lives in the static
        /// fields.
        /// </summary>
        private static DefaultAttributes _instance;
        /// <summary>
        /// Joined to the assembly's folder to form the file path.
        /// </summary>
        private const string _defaultAttributesFileName = "RallaDex.DefaultAttributes.xml";

        /// <summary>
        /// Live defaults read by callers; a successful ReadAttributes replaces them with the file's
        /// contents.
        /// </summary>
        public static PartAttributes SteelBeam;
        public static PartAttributes SteelColumn;
        public static PartAttributes Plate;
        public static PartAttributes SteelItem;

        public static PartAttributes ConcreteBeam;
        public static PartAttributes ConcreteColumn;
        public static PartAttributes Panel;
        public static PartAttributes Slab;
        public static PartAttributes PadFooting;
        public static PartAttributes StripFooting;
        public static PartAttributes ConcreteItem;
        public static PartAttributes BeamExtruder;

        public static RebarAttributes SingleBar;
        public static RebarAttributes Rebar;
        public static RebarGroupAttributes RebarGroup;

        private DefaultAttributes()
        {
        }

        /// <summary>
        /// Runs once, on first use of the type. The hard-coded values are assigned before the file
        /// is read, so any entry missing from the file keeps its built-in value.
        /// </summary>
        static DefaultAttributes()
        {
            SteelBeam = new PartAttributes()
            {
                Name = "BEAM",
                Profile = "HEA300",
                Material = "Steel_Undefined",
                Finish = "",
                Class = "3"
            };
            SteelColumn = new PartAttributes
            {
                Name = "COLUMN",
                Profile = "HEA400",
                Material = "Steel_Undefined",
                Finish = "",
                Class = "7"
            };
            Plate = new PartAttributes
            {
                Name = "PLATE",
                Profile = "PL10",
                Material = "Steel_Undefined",
                Finish = "",
                Class = "99"
            };
            SteelItem = new PartAttributes
            {
                Name = "ITEM",
                Profile = "Default",
                Material = "Misc_Undefined",
                Finish = "",
                Class = "105"
            };

            ConcreteBeam = new PartAttributes
            {
                Name = "BEAM",
                Profile = "800*400",
                Material = "Concrete_Undefined",
                Finish = "",
                Class = "11"
            };
            ConcreteColumn = new PartAttributes
            {
                Name = "COLUMN",
                Profile = "400*400",
                Material = "Concrete_Undefined",
                Finish = "",
                Class = "1"
            };
            Panel = new PartAttributes {Name = "PANEL", 
                Profile = "2800*160", 
                Material = "Concrete_Undefined",
                Finish = "", 
                Class = "1"
            };
            Slab = new PartAttributes
            {
                Name = "SLAB",
                Profile = "200",
                Material = "Concrete_Undefined",
                Finish = "",
                Class = "11"
            };
            PadFooting = new PartAttributes
            {
                Name = "PAD FOOTING",
                Profile = "1500*1500",
                Material = "Concrete_Undefined",
                Finish = "",
                Class = "8"
            };
            StripFooting = new PartAttributes
            {
                Name = "STRIP FOOTING",
                Profile = "300*600",
                Material = "Concrete_Undefined",
                Finish = "",
                Class = "8"
            };
            ConcreteItem = new PartAttributes
            {
                Name = "CONCRETE ITEM",
                Profile = "Concrete_Default",
                Material = "Concrete_Undefined",
                Finish = "",
                Class = "107"
            };
            BeamExtruder = new PartAttributes
            {
                Name = "BEAM",
                Profile = "800*6000",
                Material = "Concrete_Undefined",
                Finish = "",
                Class = "1"
            };
            
            // SingleBar and Rebar differ only in Class.
            SingleBar = new RebarAttributes
            {
                Name = "REBAR",
                Size = "12",
                Grade = "Undefined",
                RadiusValues = new[] {30.0},
                Class = 11,
                NumberingSeries = new NumberingSeries("", 1)
            };

            Rebar = new RebarAttributes
            {
                Name = "REBAR",
                Size = "12",
                Grade = "Undefined",
                RadiusValues = new[] {30.0},
                Class = 3,
                NumberingSeries = new NumberingSeries("", 1)
            };


            // Only spacing, spacing type, exclude type and stirrup type are set here; every other
            // group attribute keeps whatever RebarGroupAttributes initialises it to.
            RebarGroup = new RebarGroupAttributes()
            {
                Spacings = new double[] {200.0},
                SpacingType = BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_SPACE_FLEX_AT_BOTH,
                ExcludeType = BaseRebarGroup.ExcludeTypeEnum.EXCLUDE_TYPE_NONE,
                StirrupType = Tekla.Structures.Model.RebarGroup.RebarGroupStirrupTypeEnum.STIRRUP_TYPE_POLYGONAL,
            };

            // Any exception while building the path or reading the file, such as the assembly not
            // being found, is swallowed and leaves the hard-coded values in place.
            try
            {
                _defaultAttributesFilePath = Path.Combine(
                    Path.GetDirectoryName(ComponentServer.FindAssembly(RallaDexInfo.AssemblyId).Location),
                    _defaultAttributesFileName);


                // A write is attempted only when the read failed, so a valid file is never
                // rewritten at startup.
                if (!ReadAttributes())
                {
                    _instance = new DefaultAttributes();
                    WriteAttributes();
                }
            }
            catch
            {
                // Guarantees a non-null instance for WriteAttributes even when setup failed.
                _instance = new DefaultAttributes();
            }
        }

        /// <summary>
        /// Uses the default path when no argument is given. Returns true only after a complete
        /// deserialization; any failure yields false.
        /// </summary>
        public static bool ReadAttributes(string filePath = null)
        {
            filePath = filePath ?? _defaultAttributesFilePath;
            try
            {
                // File.Exists returns false for a null path, so an unset default path ends here.
                if (!File.Exists(filePath)) return false;
                using (var fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read))
                using (var xmlReader = XmlReader.Create(fileStream))
                {
                    var deserializer = new XmlSerializer(typeof(DefaultAttributes));
                    // The deserializer writes each element through the matching property setter,
                    // which is where the static fields change; elements absent from the file leave
                    // their fields untouched.
                    _instance = ((DefaultAttributes) deserializer.Deserialize(xmlReader));
                }

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Serializes the current static values through the instance. Returns false on any failure,
        /// including a null path.
        /// </summary>
        public static bool WriteAttributes(string filePath = null)
        {
            filePath = filePath ?? _defaultAttributesFilePath;
            try
            {
                // FileMode.Create truncates an existing file, so the output fully replaces what
                // was there.
                using (var fileStream = new FileStream(filePath, FileMode.Create, FileAccess.ReadWrite))
                {
                    var serializer = new XmlSerializer(typeof(DefaultAttributes));
                    var ns = new XmlSerializerNamespaces();
                    // Registering an empty prefix for the empty namespace stops the serializer
                    // from adding the usual xsi and xsd declarations to the root element.
                    ns.Add(string.Empty, string.Empty);
                    serializer.Serialize(fileStream, (object) _instance, ns);
                }

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// XmlAnyElement on an XmlComment property makes the serializer emit this text as an XML
        /// comment in the file rather than as an element.
        /// </summary>
        [XmlAnyElement("DefaultAttributesXMLComment")]
        public XmlComment DefaultAttributesXMLComment
        {
            get
            {
                return new XmlDocument().CreateComment(
                    "\n  This file contains the default attribute values that are being applied to Tekla objects created from Grasshopper.\n  To change the default values, you can modify the values in this file using a text editor. Then save the file (in the same folder as the RallaDex.gha) and restart Rhino and Grasshopper.\n  To reset the default values, delete this file. It will be regenerated the next time you launch Grasshopper.\n  ");
            }
            // The empty setter keeps the comment text fixed, whatever the file being read
            // contains.
            set { }
        }

        /// <summary>
        /// Read-only view of the resolved path; null when the static constructor could not resolve
        /// it.
        /// </summary>
        public static string DefaultAttributesFilePath => _defaultAttributesFilePath;


        /// <summary>
        /// Every property from here on reads and writes its static field, which is what makes the
        /// static state serializable through a single instance; the property names become the
        /// element names in the file.
        /// </summary>
        public PartAttributes SteelBeamAttributes
        {
            get { return SteelBeam; }
            set { SteelBeam = value; }
        }

        public PartAttributes SteelColumnAttributes
        {
            get { return SteelColumn; }
            set { SteelColumn = value; }
        }

        public PartAttributes PlateAttributes
        {
            get { return Plate; }
            set { Plate = value; }
        }

        public PartAttributes SteelItemAttributes
        {
            get { return SteelItem; }
            set { SteelItem = value; }
        }

        public PartAttributes ConcreteBeamAttributes
        {
            get { return ConcreteBeam; }
            set { ConcreteBeam = value; }
        }

        public PartAttributes ConcreteColumnAttributes
        {
            get { return ConcreteColumn; }
            set { ConcreteColumn = value; }
        }

        public PartAttributes PanelAttributes
        {
            get { return Panel; }
            set { Panel = value; }
        }

        public PartAttributes SlabAttributes
        {
            get { return Slab; }
            set { Slab = value; }
        }

        public PartAttributes PadFootingAttributes
        {
            get { return PadFooting; }
            set { PadFooting = value; }
        }

        public PartAttributes StripFootingAttributes
        {
            get { return StripFooting; }
            set { StripFooting = value; }
        }

        public PartAttributes ConcreteItemAttributes
        {
            get { return ConcreteItem; }
            set { ConcreteItem = value; }
        }

        public PartAttributes BeamExtruderAttributes
        {
            get { return BeamExtruder; }
            set { BeamExtruder = value; }
        }

        public RebarAttributes SingleBarAttributes
        {
            get { return SingleBar; }
            set { SingleBar = value; }
        }

        public RebarAttributes RebarAttributes
        {
            get { return Rebar; }
            set { Rebar = value; }
        }

        /// <summary>
        /// Last of the forwarded sets. A new default set needs both a static field and a property
        /// like these to reach the file.
        /// </summary>
        public RebarGroupAttributes RebarGroupAttributes
        {
            get { return RebarGroup; }
            set { RebarGroup = value; }
        }
    }
}
