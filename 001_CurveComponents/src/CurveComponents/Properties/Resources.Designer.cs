namespace CurveComponents.Properties {
    using System.Reflection;
    
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("CurveComponents.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static System.Drawing.Bitmap ConicSection24
        {
            get
            {
                object obj = ResourceManager.GetObject("ConicSection24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap ConicSection24a
        {
            get
            {
                object obj = ResourceManager.GetObject("ConicSection24a", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap ConicSection24b
        {
            get
            {
                object obj = ResourceManager.GetObject("ConicSection24b", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap CurveCO_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurveCO_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap CurveEval24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurveEval24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap CurveEval24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurveEval24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap CurveExtremes_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurveExtremes_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap CurvePointRelation_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurvePointRelation_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap CurvesPointRelation_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurvesPointRelation_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Looks up a localized resource of type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap DecomposeCurve_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("DecomposeCurve_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
    }
}
