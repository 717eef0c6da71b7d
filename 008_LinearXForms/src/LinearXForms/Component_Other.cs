using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;
using Rhino.Geometry;
using Rhino.RTree;

namespace LinearXForms
{
  #region Speaker

  //           _====_
  //
  // _[]_____/_o 0_o_\_
  // .       [__|      ;
  //        |  | O O O|
  //         \_/____O_/
  //          |  |__|__|
  //          |__|__|__|

  #endregion Speaker
}
