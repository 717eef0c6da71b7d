/*
 * Converts Tekla model objects into Rhino geometry: meshes and breps of objects and their
 * sub-objects, a planar brep bounded by a contour plate's outline, and a closed polyline from a
 * list of Tekla points. GetMeshes and GetBreps walk the model tree and hand each object to GetMesh
 * or GetBrep, which use GeometryHelper to turn solids and surface polymeshes into Rhino types.
 * Assemblies are expanded through an identifier-keyed collection of their main, secondary and
 * sub-assembly parts. Other objects descend through GetChildren when recursion is requested or
 * when a component is being split.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AllaTo.Data;
using Tekla.Structures.Model;
using Rhino.Geometry;
using Grasshopper.Kernel.Data;
using Tekla.Structures.Geometry3d;
using Tekla.Structures;
using TS = Tekla.Structures.Model;
using Tekla.Structures.Model.UI;
using Brep = Rhino.Geometry.Brep;

namespace AllaTo.Tools
{
    internal static class GeometryTekla2Rhino
    {
        // Mesh
        // ----------------
        public static List<Mesh> GetMeshes(ModelObject obj, bool splitComponents, bool recursive)
        {
            var outlist = new List<Mesh>();

            // Mesh Obj
            // --------
            // Tekla Component is NOT splitted
            if (!(obj is BaseComponent && splitComponents))
            {
                var subM = GetMesh(obj);
                if (subM != null) { outlist.Add(subM); }
            }

            // The assembly gets its own mesh above and then one per collected part. Parts are
            // always walked with recursive set to true, whatever the caller passed.
            if (obj is Assembly)
            {
                var children = GetAssemblyParts(obj as Assembly);
                foreach (var child in children) { outlist.AddRange(GetMeshes(child, splitComponents, true)); }
            }
            else if (obj is BaseComponent && splitComponents || !(obj is BaseComponent) && recursive)
            {
                var children = obj.GetChildren();
                while (children.MoveNext())
                {
                    var tmp = GetMeshes(children.Current, splitComponents, recursive);
                    outlist.AddRange(tmp);
                }
            }

            return outlist;
        }

        public static Mesh GetMesh(ModelObject obj, bool includeComponents = true)
        {
            if (obj is TS.BaseComponent)
            {
                if (includeComponents)
                {
                    // Child meshes are merged by recursing with includeComponents at its default
                    // of true, so nested components flatten into this mesh. With no children, an
                    // empty mesh is returned rather than null.
                    var mesh = new Mesh();
                    var children = obj.GetChildren();
                    while (children.MoveNext())
                    {
                        var subM = GetMesh(children.Current);
                        // Null or invalid child meshes are dropped so that one bad child does not
                        // spoil the merged result.
                        if (subM != null && subM.IsValid) { mesh.Append(subM); }
                    }
                    return mesh;
                }
                else { return null; }
            }
            else if (obj is SurfaceObject)
            {
                return GeometryHelper.GetRhinoMesh((obj as SurfaceObject).Polymesh);
            }
            else
            {
                var solid = GeometryHelper.GetSolid(obj);
                return GeometryHelper.GetRhinoMesh(solid);
            }
        }

        public static List<Brep> GetBreps(ModelObject obj, bool splitComponents, bool recursive)
        {
            var outlist = new List<Brep>();

            // Brep Obj
            // --------
            if (!(obj is BaseComponent && splitComponents))
            {
                var subB = GetBrep(obj);
                if (subB != null) { outlist.Add(subB); }
            }

            if (obj is TS.Assembly)
            {
                var children = GetAssemblyParts(obj as TS.Assembly);
                foreach (var child in children) { outlist.AddRange(GetBreps(child, splitComponents, true)); }
            }
            else if ((obj is TS.BaseComponent && splitComponents) || (!(obj is TS.BaseComponent) && recursive))
            {
                var children = obj.GetChildren();
                while (children.MoveNext())
                {
                    var tmp = GetBreps(children.Current, splitComponents, recursive);
                    outlist.AddRange(tmp);
                }
            }

            return outlist;
        }

        private static Brep GetBrep(ModelObject obj, bool includeComponents = true)
        {
            if (obj is TS.BaseComponent)
            {
                if (includeComponents)
                {
                    // Children are appended into one brep. A component without children yields an
                    // empty Brep, not null.
                    var brep = new Brep();
                    var children = obj.GetChildren();
                    while (children.MoveNext())
                    {
                        var subB = GetBrep(children.Current);
                        if (subB != null && subB.IsValid) { brep.Append(subB); }
                    }
                    return brep;
                }
                else { return null; }
            }
            else if (obj is SurfaceObject)
            {
                return GeometryHelper.GetRhinoBrep((obj as SurfaceObject).Polymesh);
            }
            else
            {
                var solid = GeometryHelper.GetSolid(obj);
                return GeometryHelper.GetRhinoBrep(solid);
            }
        }

        private static IList<ModelObject> GetAssemblyParts(Assembly ass)
        {
            return GetAssemblyPartsRecursive(ass).Values.ToList();
        }

        /// <summary>
        /// Keying by Identifier means a part reached more than once, for example through a
        /// sub-assembly, is stored once; a later entry replaces an earlier one with the same key.
        /// </summary>
        private static Dictionary<Identifier, ModelObject> GetAssemblyPartsRecursive(Assembly ass)
        {
            Dictionary<Identifier, ModelObject> parts = new Dictionary<Identifier, ModelObject>();

            var mainPart = ass.GetMainPart();
            if (mainPart != null)
            {
                parts[mainPart.Identifier] = mainPart;
            }

            var secondaries = ass.GetSecondaries();
            foreach (ModelObject secPart in secondaries)
            {
                if (secPart != null)
                {
                    parts[secPart.Identifier] = secPart;
                }
            }
            var subAssemblies = ass.GetSubAssemblies();
            foreach (var subAssembly in subAssemblies)
            {
                // Each sub-assembly is collected recursively and then merged into this level's
                // dictionary.
                var subPartsDict = GetAssemblyPartsRecursive((Assembly)subAssembly);
                foreach (var kvp in subPartsDict)
                {
                    parts[kvp.Key] = kvp.Value;
                }
            }

            return parts;
        }

        // Contour
        public static Brep GetBoundary(ContourPlate plate)
        {
            // Select loads the plate's current properties from the model before its contour points
            // are read.
            plate.Select();
            var tpoints = plate.Contour.ContourPoints.Cast<Tekla.Structures.Geometry3d.Point>();
            var rpoints = tpoints.Select(p=>GeometryHelper.GetRhinoPoint(p)).ToList();
            var c = new PolylineCurve(rpoints);
            // An open outline is closed by repeating its first point, since a planar brep needs a
            // closed boundary.
            if (!c.IsClosed)
            {
                rpoints.Add(rpoints.First()); // Close the curve 
                c = new PolylineCurve(rpoints);
            }

            // Only the first brep is returned. When creation fails, the validity log and planarity
            // check are added to the exception text to show the cause.
            var breps = Brep.CreatePlanarBreps(c, GeometryHelper.RhinoIsPlanarTolerance);
            if (breps == null || breps.Length == 0)
            {
                string message = "Failed to extract brep surface from plate or slab.";
                string log = "";
                if (!c.IsValidWithLog(out log))
                {
                    message += " Boundary is not valid (log: " + log + ").";
                }
                if (!c.IsPlanar(GeometryHelper.RhinoIsPlanarTolerance))
                {
                    message += " Boundary is not planar.";
                }
                throw new Exception(message);
            }

            return breps[0];
        }

        public static PolylineCurve GetPolylineCurve(List<Tekla.Structures.Geometry3d.Point> teklaPoints, Tekla.Structures.Geometry3d.Vector seamPointDirection = null)
        {
            // First check if list is empty
            if ((teklaPoints) == null || !teklaPoints.Any()) return null;

            Queue<Tekla.Structures.Geometry3d.Point> contour = new Queue<Tekla.Structures.Geometry3d.Point>(teklaPoints);

            // Apply seam point logic
            if (seamPointDirection != null)
            {
                double distanceTolerance = 1;
                int i = 0;
                int maxIndex = 0;
                double max = Double.MinValue;
                foreach (var p in contour)
                {
                    var w = seamPointDirection.Dot(new Tekla.Structures.Geometry3d.Vector(p));
                    if (w > max - distanceTolerance)
                    {
                        max = Math.Max(w, max);
                        maxIndex = i;
                    }
                    i++;
                }
                // Moving maxIndex points from the front to the back keeps their cyclic order while
                // making the chosen point the start.
                for (int k = 0; k < maxIndex; k++)
                {
                    contour.Enqueue(contour.Dequeue());
                }
            }

            var tpoints = contour.Select(p=>GeometryHelper.GetRhinoPoint(p));
            var rpoints = tpoints.ToList();
            // The first point is appended without checking whether the input was already closed.
            rpoints.Add(rpoints.First()); // Close the curve 

            return new PolylineCurve(rpoints);
        }
    }
}
