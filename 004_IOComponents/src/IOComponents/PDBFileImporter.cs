/*
 * Parses a protein data bank file given as a path input, outputs its atoms and one line per bond,
 * and previews the atoms as a colored point cloud. BeforeSolveInstance creates a fresh cloud once
 * per solution. Each SolveInstance call adds its atoms to that cloud, with a color picked by
 * element number. AfterSolveInstance stores the cloud's bounding box for ClippingBox, so
 * DrawViewportWires can draw the points within it.
 */
using Grasshopper.Kernel;
using Rhino.Geometry;
using System.Drawing;
using System.Collections.Generic;
using IOComponents.PDBFile;
using IOComponents.Properties;

namespace IOComponents
{
  public class PDBFileImporter : GH_Component
  {
    public PDBFileImporter()
      : base("导入PDB", "PDB",
          "从蛋白质数据库 * .pdb文件导入数据",
          "Params", "Input")
    {
    }

    protected override Bitmap Icon => Resources.ImportPDB_24x24;

    public override GH_Exposure Exposure => GH_Exposure.quarternary | GH_Exposure.obscure;

    public override System.Guid ComponentGuid => new System.Guid("{383929C0-6515-4899-8B4B-3BD0D0B32471}");

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      // ExpireOnFileEvent makes the component recompute when the chosen file changes on disk.
      var filepath = new Grasshopper.Kernel.Parameters.Param_FilePath
      {
        FileFilter = "蛋白质数据库文件(*.pdb)|*.pdb",
        ExpireOnFileEvent = true
      };
      pManager.AddParameter(filepath, "文件", "F", "*.pdb文件的位置", Grasshopper.Kernel.GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      var atom = new AtomParam();
      pManager.AddParameter(atom, "原子", "A", "PDB文件中的全部原子", Grasshopper.Kernel.GH_ParamAccess.list);
      pManager.AddLineParameter("键", "B", "原子之间的键", Grasshopper.Kernel.GH_ParamAccess.list);
    }

    #region Display
    /// <summary>
    /// The cloud collects points from every SolveInstance call of one solution, so all files given
    /// as paths show in the preview together.
    /// </summary>
    PointCloud m_displayCloud;
    BoundingBox m_displayBox;

    protected override void BeforeSolveInstance()
    {
      // The previous cloud is disposed before it is replaced.
      if (null != m_displayCloud)
      {
        m_displayCloud.Dispose();
        m_displayCloud = null;
      }

      m_displayCloud = new PointCloud();
      m_displayBox = BoundingBox.Empty;
    }

    protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
    {
      string filepath = null;
      if (!DA.GetData(0, ref filepath))
        return;
      // A blank path returns silently, with no outputs and no message.
      if (string.IsNullOrWhiteSpace(filepath))
        return;

      var pdbfile = Molecule.Parse(filepath);
      if(null==pdbfile)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "文件无法解析");
        return;
      }

      // The capacity is the number of atoms that have bond entries, not the final line count.
      var bonds = new List<Line>(pdbfile.Bonds.BondData.Count);
      foreach (var item in pdbfile.Bonds.BondData)
      {
        var a = item.Key;
        for (int j = 0; j < item.Value.Length; j++)
        {
          var b = item.Value[j];
          // Each bond is listed from both atoms, so only the entry with the smaller key first is
          // kept. For example, 5 -> [7] and 7 -> [5] give one line from atom 5 to atom 7; a pair
          // with an atom not found in Atoms is dropped.
          if(a<b)
          {
            if (pdbfile.Atoms.TryGetValue(a, out Atom atomA) &&
              pdbfile.Atoms.TryGetValue(b, out Atom atomB))
            {
              bonds.Add(new Line(atomA.Coordinate, atomB.Coordinate));
            }
          }
        }
      }

      DA.SetDataList(0, pdbfile.Atoms.Values);
      DA.SetDataList(1, bonds);

      
      //https://en.wikipedia.org/wiki/CPK_coloring
      foreach (var item in pdbfile.Atoms.Values)
      {
        var color = Color.Black;
        // Colors are chosen by element number; any number not listed here is drawn HotPink.
        switch(item.ElementNumber)
        {
          case 1:
            color = Color.White;
            break;
          case 6:
            color = Color.Black;
            break;
          case 7:
            color = Color.DarkBlue;
            break;
          case 8:
            color = Color.Red;
            break;
          case 9:
          case 17:
            color = Color.DarkGreen;
            break;
          case 35:
            color = Color.Maroon;
            break;
          case 53:
            color = Color.DarkViolet;
            break;
          case 2:
          case 10:
          case 18:
          case 36:
          case 54:
            color = Color.Cyan;
            break;
          case 15:
            color = Color.Orange;
            break;
          case 16:
            color = Color.Yellow;
            break;
          case 5:
            color = Color.Salmon;
            break;
          case 3:
          case 11:
          case 19:
          case 37:
          case 55:
            color = Color.Violet;
            break;
          case 4:
          case 12:
          case 20:
          case 38:
          case 56:
          case 88:
            color = Color.DarkGreen;
            break;
          case 22:
            color = Color.Gray;
            break;
          case 26:
            color = Color.DarkOrange;
            break;
          default:
            color = Color.HotPink;
            break;
        }
        m_displayCloud.Add(item.Coordinate, color);
      }
    }

    protected override void AfterSolveInstance()
    {
      // The bounding box is taken once, after all iterations, so the clipping box covers every
      // point drawn.
      if (null != m_displayCloud)
        m_displayBox = m_displayCloud.GetBoundingBox(true);
    }

    public override BoundingBox ClippingBox => m_displayBox;

    public override void DrawViewportWires(Grasshopper.Kernel.IGH_PreviewArgs args)
    {
      base.DrawViewportWires(args);
      // Points are drawn at size 4, and only when the cloud holds any.
      if (null != m_displayCloud && m_displayCloud.Count > 0)
        args.Display.DrawPointCloud(m_displayCloud, 4);
    }
    #endregion
  }
}
