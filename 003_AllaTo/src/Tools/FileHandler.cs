/*
 * Saves and loads lists of GUID strings as an XML container through DataSerializer. Relative file
 * names are resolved under a Grasshopper folder inside the current Tekla model folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace AllaTo.Tools
{
    /// <summary>
    /// Provides helper methods for save/load guids to/from a file
    /// </summary>
    internal static class FileHandler
    {
        private static string _defaultSubFolderPath;
        
        static FileHandler()
        {
            _defaultSubFolderPath = @"Grasshopper";
        }

        /// <summary>
        /// Returns null for a blank path, or when the file is missing or cannot be read as a
        /// container.
        /// </summary>
        public static List<string> LoadGuids(string filePath)
        {
            if (String.IsNullOrWhiteSpace(filePath)) return null;
            filePath = GetFullPath(filePath);
            SerializedObjectContainer objectContainer;
            if (!DataSerializer.Load(filePath, out objectContainer)) return null;
            return objectContainer.Objects.Select(o => o.Guid).ToList();
        }

        public static bool SaveGuids(string filePath, IEnumerable<string> guids)
        {
            if (String.IsNullOrWhiteSpace(filePath)) return false;
            guids = guids ?? Enumerable.Empty<string>();
            filePath = GetFullPath(filePath);
            // Creates the target folder first, since saving into a missing directory would fail. A
            // null guid list saves an empty container.
            Directory.CreateDirectory(Path.GetDirectoryName(filePath));
            var objectContainer = new SerializedObjectContainer()
            {
                Objects = guids.Select(g => new SerializedObjectContainerObject() {Guid = g}).ToArray()
            };
            return DataSerializer.Save(filePath, objectContainer);
        }

        public static bool DeleteGuids(string filePath)
        {
            try
            {
                filePath = GetFullPath(filePath);
                // File.Delete does not throw for a missing file, so this also returns true when
                // there was nothing to delete.
                File.Delete(filePath);
                return true;
            }
            catch
            {
                return false;
            }
        }

        private static string GetFullPath(string filePath)
        {
            // Rooted paths are used as given. Example: "ids.xml" becomes the model path, then
            // Grasshopper, then ids.xml.
            if (!Path.IsPathRooted(filePath))
            {
                filePath = Path.Combine(ModelInteractor.Model.GetInfo().ModelPath,_defaultSubFolderPath,filePath);
            }
            return filePath;
        }
    }
}
