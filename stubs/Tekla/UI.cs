// Stand-in for the structural CAD program's API: model UI (picker kinds); no window or interaction exists.
namespace Tekla.Structures.Model.UI
{
    public partial class Picker
    {
        public enum PickPointEnum { PICK_ONE_POINT, PICK_TWO_POINTS, PICK_POLYGON }
        public enum PickObjectEnum { PICK_ONE_OBJECT, PICK_ONE_PART, PICK_ONE_REINFORCEMENT, PICK_ONE_BOLTGROUP, PICK_ONE_WELD }
        public enum PickObjectsEnum { PICK_N_OBJECTS, PICK_N_PARTS, PICK_N_REINFORCEMENTS, PICK_N_BOLTGROUPS, PICK_N_WELDS }
    }
}
