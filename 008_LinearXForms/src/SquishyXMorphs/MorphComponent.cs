/*
 * Shared base for the morph components. It fixes their ribbon category and exposure and provides
 * two helpers. SolveInstanceHelper either morphs a copy of the geometry or moves a copy rigidly to
 * where the morph sends its bounding-box centre. EnsureRigidInputData runs in Read before the base
 * class reads. If the reader has no param_input chunk at the rigid input's index, it writes one
 * holding a single false. Splop and Sporph pass index 5, Stretch passes 3 and Taper passes 6.
 */
using Grasshopper.Kernel;
using Rhino.Geometry;

using Grasshopper;

namespace SquishyXMorphs
{
    public abstract class MorphComponent : GH_Component
{
    protected MorphComponent(string name, string nickname, string description)
        : base(name, nickname, description, "变换", "变形") { }

    public override GH_Exposure Exposure => GH_Exposure.secondary | GH_Exposure.obscure;

    /// <summary>
    /// Helper function that will apply morph to the incoming geometry.  All morph
    /// components use this function to solve for instances because they only differ by the
    /// kind of morph they use.
    /// </summary>
    public Grasshopper.Kernel.Types.IGH_GeometricGoo SolveInstanceHelper(Rhino.Geometry.SpaceMorph morph, Grasshopper.Kernel.Types.IGH_GeometricGoo geometry, bool rigid)
    {
        Grasshopper.Kernel.Types.IGH_GeometricGoo output = null;

        // A null morph or null geometry makes the helper return null.
        if (morph != null && geometry != null)
        {
            if (rigid)
            {
                // Rigid mode morphs only a WorldXY-oriented plane centred on the bounding box,
                // then applies the resulting plane-to-plane move and rotation, so the copy's shape
                // is never distorted.
                var bbox = geometry.GetBoundingBox(Transform.Identity);
                var local_plane = Plane.WorldXY;
                var xform = Transform.Identity;

                local_plane.Origin = bbox.Center;
                Plane target_plane = local_plane;
                // If the plane cannot be morphed, source and target planes match, so the transform
                // is identity and the copy stays in place.
                if (!morph.Morph(ref target_plane))
                    target_plane = local_plane;

                xform = Transform.PlaneToPlane(local_plane, target_plane);

                var duplicate = geometry.DuplicateGeometry();
                output = duplicate.Transform(xform);
            }
            else
                output = geometry.DuplicateGeometry().Morph(morph);
        }
        return output;
    }

    protected static void EnsureRigidInputData(GH_IO.Serialization.GH_IReader reader, int index)
    {
        // An existing chunk is left untouched, so stored rigid values are kept.
        if (reader.ChunkExists("param_input", index))
            return;

        // Only a GH_Chunk reader can have chunks added; other readers are left as they are.
        var device = reader as GH_IO.Serialization.GH_Chunk;
        if (device == null)
            return;

        {
            // The new chunk has no sources and one persistent-data branch {0} with one item,
            // false, so the rigid input reads as false.
            var chunk = device.CreateChunk("param_input", index);
            chunk.SetInt32("SourceCount", 0);
            {
                var sourcechunk = chunk.CreateChunk("PersistentData");
                sourcechunk.SetInt32("Count", 1);
                var branch = sourcechunk.CreateChunk("Branch", 0);
                branch.SetInt32("Count", 1);
                branch.SetString("Path", "{0}");
                var item = branch.CreateChunk("Item", 0);
                item.SetBoolean("boolean", false);
            }
        }
    }

}

}
