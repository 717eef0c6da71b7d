// Stand-in for the structural CAD program's API: model UI (picker, selection in the views); no window or interaction exists.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Tekla.Structures.Model.UI
{
    // Picking works on what is selected in the views; with nothing to pick the user is taken to have interrupted.
    public partial class Picker
    {
        public enum PickPointEnum { PICK_ONE_POINT, PICK_TWO_POINTS, PICK_POLYGON }
        public enum PickObjectEnum { PICK_ONE_OBJECT, PICK_ONE_PART, PICK_ONE_REINFORCEMENT, PICK_ONE_BOLTGROUP, PICK_ONE_WELD }
        public enum PickObjectsEnum { PICK_N_OBJECTS, PICK_N_PARTS, PICK_N_REINFORCEMENTS, PICK_N_BOLTGROUPS, PICK_N_WELDS }

        static List<ModelObject> Selected(Func<ModelObject, bool> kind)
        {
            var list = new ModelObjectSelector().GetSelectedObjects().Cast<ModelObject>().Where(kind).ToList();
            if (list.Count == 0) throw new ApplicationException("User interrupt");
            return list;
        }
        static Func<ModelObject, bool> Kind(string name) =>
            name.EndsWith("PART") || name.EndsWith("PARTS") ? (o => o is Part)
            : name.Contains("REINFORCEMENT") ? (o => o is Reinforcement)
            : name.Contains("BOLTGROUP") ? (o => o is BoltGroup)
            : name.Contains("WELD") ? (o => o is BaseWeld) : (Func<ModelObject, bool>)(o => true);

        public ModelObject PickObject(PickObjectEnum type, string prompt) => Selected(Kind(type.ToString()))[0];
        public ModelObjectEnumerator PickObjects(PickObjectsEnum type, string prompt) => new ModelObjectEnumerator(Selected(Kind(type.ToString())));
        // No view to pick points in.
        public ArrayList PickPoints(PickPointEnum type, string prompt) => throw new ApplicationException("User interrupt");
    }

    public partial class ModelObjectSelector
    {
        static List<int> _selected = new List<int>();
        public bool Select(ArrayList objects)
        {
            lock (Model.Sync) _selected = objects.OfType<ModelObject>().Where(o => o.Identifier.IsValid()).Select(o => o.Identifier.ID).ToList();
            return true;
        }
        public ModelObjectEnumerator GetSelectedObjects()
        {
            lock (Model.Sync) return new ModelObjectEnumerator(_selected.Select(Model.Load).Where(o => o != null).ToList());
        }
    }
}
