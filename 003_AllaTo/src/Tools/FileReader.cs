/*
 * Stores and reloads lists of GUID strings in files through DataSerializer, resolving relative
 * paths against a "Grasshopper" folder inside the current Tekla model folder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    static class FileReader
    {
        static string _defaultFolderPath;
        /// <summary>
        /// Runs once, on the class's first use, so a Tekla model must be reachable then; the
        /// default folder is never reassigned afterwards.
        /// </summary>
        static FileReader()
        {
            _defaultFolderPath = Path.Combine(new Model().GetInfo().ModelPath, "Grasshopper");
        }

        static private string GetFullPath(string filePath)
        {
            if (!Path.IsPathRooted(filePath))
            {
                // For example, "sel.xml" becomes the model folder's Grasshopper\sel.xml, while
                // rooted paths pass through untouched.
                filePath = Path.Combine(_defaultFolderPath, filePath);
            }
            return filePath;
        }
        static public List<string> LoadGuids(string filePath)
        {
            // Null signals a blank path or a failed load, which callers can tell apart from an
            // empty list read from a file with no objects.
            if (string.IsNullOrWhiteSpace(filePath)) return null;

            filePath = GetFullPath(filePath);

            SerializedObjectContainer container = null;
            if (!DataSerializer.Load(filePath, out container)) return null;

            var guids = container.Objects.Select(o => o.Guid).ToList();

            return guids;
        }
        static public bool SaveGuids(string filePath, IEnumerable<string> guids)
        {
            if (string.IsNullOrWhiteSpace(filePath)) return false;

            // A null list saves an empty container, and the target folder is created first so a
            // new subfolder under the default path works.
            guids = guids ?? Enumerable.Empty<string>();

            filePath = GetFullPath(filePath);

            Directory.CreateDirectory(Path.GetDirectoryName(filePath));

            var container = new SerializedObjectContainer()
            {
                Objects = guids.Select(g => new SerializedObjectContainerObject() { Guid = g }).ToArray()
            };
            return DataSerializer.Save(filePath, container);
        }
        static public bool DeleteGuids(string filePath)
        {
            // Any exception from path resolution or deletion is reported as false rather than
            // thrown.
            try
            {
                filePath = GetFullPath(filePath);
                File.Delete(filePath);
                return true;
            }
            catch
            {
                return false;
            }
        }
    }
}
