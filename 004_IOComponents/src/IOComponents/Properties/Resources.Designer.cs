namespace IOComponents.Properties {
    /// <summary>
    ///   A strongly-typed resource class for the part's icons, backed by Resources.resx.
    /// </summary>
    internal class Resources {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("IOComponents.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap ImportPDB_24x24 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("ImportPDB_24x24");
        internal static global::System.Drawing.Bitmap InputData_24x24 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("InputData_24x24");
        internal static global::System.Drawing.Bitmap OutputData_24x24 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("OutputData_24x24");
    }
}
