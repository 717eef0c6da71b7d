// Stand-in for the host SDK: tab icons and names a library sets, finding a library by id, and the object-changed event.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Grasshopper.Kernel
{
    public partial class GH_ComponentServer
    {
        internal readonly Dictionary<string, Bitmap> CategoryIcons = new Dictionary<string, Bitmap>();
        internal readonly Dictionary<string, string> CategoryShortNames = new Dictionary<string, string>();
        internal readonly Dictionary<string, char> CategorySymbols = new Dictionary<string, char>();
        public void AddCategoryIcon(string category, Bitmap icon) => CategoryIcons[category] = icon;
        public void AddCategoryShortName(string category, string shortName) => CategoryShortNames[category] = shortName;
        public void AddCategorySymbolName(string category, char symbol) => CategorySymbols[category] = symbol;
        public GH_AssemblyInfo FindAssembly(Guid id) => Libraries.FirstOrDefault(l => l.Id == id);
    }

    public abstract partial class GH_AssemblyInfo
    {
        /// <summary>The file the library was loaded from.</summary>
        public string Location => GetType().Assembly.Location;
    }

    public delegate void GH_ObjectChangedEventHandler(IGH_DocumentObject sender, GH_ObjectChangedEventArgs e);

    public abstract partial class GH_DocumentObject
    {
        public event GH_ObjectChangedEventHandler ObjectChanged;
        /// <summary>Raises ObjectChanged for this object.</summary>
        public void OnObjectChanged(GH_ObjectEventType type) => ObjectChanged?.Invoke(this, new GH_ObjectChangedEventArgs(this, type));
    }
}

namespace Grasshopper
{
    /// <summary>The host's user settings that libraries read.</summary>
    public static partial class CentralSettings
    {
        static bool _fullNames;
        public static bool CanvasFullNames { get => _fullNames; set { _fullNames = value; CanvasFullNamesChanged?.Invoke(); } }
        public static event Action CanvasFullNamesChanged;
    }
}
