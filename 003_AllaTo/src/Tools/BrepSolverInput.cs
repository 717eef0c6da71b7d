/*
 * Creates Brep parts whose profile is a catalog shape built from a faceted brep. When a brep
 * exists for index i, the shape catalog is worked on under a shared lock. There it searches for a
 * stored shape with the same fingerprint and, if one is found, reuses its name as the profile;
 * otherwise it inserts the new shape. The start and end points then come from EndpointsCollection,
 * or default to a segment 1000 long along X.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.CatalogInternal;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Tekla.Structures.Model.Operations;

namespace AllaTo.Tools
{
    class BrepSolverInput : PartSolverInput<Brep>
    {
        public IList<FacetedBrep> Breps { get; set; }

        public IList<Tuple<Point, Point>> EndpointsCollection { get; set; }

        /// <summary>
        /// Backing field for AllEdgesVisible, which chooses between Insert and InsertUsingNormals
        /// when a new shape is stored.
        /// </summary>
        private bool _allEdgesVisible = false;

        public override int Count
        {
            // Takes the larger of the two counts; with 3 profiles and 5 endpoint pairs, 5 breps
            // are made.
            get { return Math.Max(Profiles != null ? Profiles.Count : 0, 
                EndpointsCollection != null ? EndpointsCollection.Count : 0); }
        }

        public bool AllEdgesVisible
        {
            get { return _allEdgesVisible; }
            set { _allEdgesVisible = value; }
        }

        public override ModelObject NewModelObject()
        {
            Brep brep = new Brep();

            // New breps are centred in depth and plane and are cast in place.
            brep.Position.Depth = Position.DepthEnum.MIDDLE;
            brep.Position.Plane = Position.PlaneEnum.MIDDLE;
            brep.CastUnitType = Part.CastUnitTypeEnum.CAST_IN_PLACE;

            return brep;
        }

        protected override void PreModifyObject(int i, Brep brep)
        {
            // Without a brep for index i, the catalog is left alone and Profiles[i] is used as it
            // stands.
            if (Breps != null && Breps.Count > i)
            {
                // Create shape (or get existing if exists) - only if the shape will be inserted
                ShapeItem newShape = new ShapeItem
                {
                    Name = Profiles[i],
                    ShapeFacetedBrep = Breps[i],
                    UpAxis = ShapeUpAxis.Z_Axis
                };
                try
                {
                    // ShapeCatalog is not thread safe!
                    lock (Locks.ShapeCatalogLock)
                    {
                        newShape.Delete();

                        // First check whether there is existing shape with the same fingerprint
                        ShapeItem existingShape = null;
                        // A stored shape counts as a match when either its Fingerprint or its
                        // GeometryHash equals this value.
                        string fingerprint = Polymesh.Fingerprint(newShape.ShapeFacetedBrep);

                        // The whole catalog is enumerated only after this check reports a match.
                        if (ShapeHandler.ExistsByFingerprint(fingerprint))
                        {
                            ShapeItemEnumerator shapeItems = new CatalogHandler().GetShapeItems();
                            while (shapeItems.MoveNext())
                            {
                                var item = shapeItems.Current;
                                if ((item.Fingerprint != null && item.Fingerprint.Equals(fingerprint))
                                    || (item.GeometryHash != null && item.GeometryHash.Equals(fingerprint)))
                                {
                                    existingShape = item;
                                    break;
                                }
                            }
                        }

                        if (existingShape != null)
                        {
                            // The matching shape's name replaces the profile in Profiles itself,
                            // so later reads of Profiles[i] see the reused name.
                            Profiles[i] = existingShape.Name;
                        }
                        else
                        {
                            if (AllEdgesVisible) newShape.Insert();
                            else newShape.InsertUsingNormals();
                        }
                    }
                }
                catch (Exception exc)
                {
                    // Rewraps any catalog failure with a message and keeps the original as the
                    // inner exception.
                    throw new Exception("Error when deleting and inserting ShapeItem: " + exc.Message, exc);
                }
            }

            if (EndpointsCollection != null && EndpointsCollection.Any())
            {
                Tuple<Point, Point> p = EndpointsCollection.ElementAtOrLast(i);

                brep.StartPoint = p.Item1;
                // When the second point is null or equals the first, the end point becomes the
                // start plus (1000, 0, 0), so the brep never has zero length.
                brep.EndPoint = p.Item2 != null && p.Item1 != p.Item2 ? p.Item2 : p.Item1 + new Point(1000, 0, 0);
            }
            else
            {
                // With no endpoint data at all, every brep runs from the origin to (1000, 0, 0).
                brep.StartPoint = new Point(0, 0, 0);
                brep.EndPoint = new Point(1000, 0, 0);
            }

            base.PreModifyObject(i, brep);
        }
    }
}
