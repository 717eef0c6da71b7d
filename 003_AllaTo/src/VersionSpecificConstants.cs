using System;
using System.Security.Cryptography;
using System.Text;

namespace AllaTo
{
    /// <summary>
    /// Values that differ between link builds: the tab the objects sit on, and each class's fixed GUID.
    /// </summary>
    public static class VersionSpecificConstants
    {
        public static readonly string TabHeading = "Tekla";

        /// <summary>A GUID fixed by the class's full name, so a class keeps it across runs and files.</summary>
        public static Guid GetGuid(Type type)
        {
            using (var md5 = MD5.Create())
                return new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes("AllaTo:" + type.FullName)));
        }
    }
}
