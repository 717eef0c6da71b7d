/*
 * Reads a PDB text file line by line, taking each value from fixed-width columns. ATOM and HETATM
 * lines become Atom entries keyed by serial, and CONECT lines add bonds both ways through Bonds.
 * Atom maps an element symbol to its atomic number. AtomParam is a hidden Grasshopper list
 * parameter that carries wrapped objects.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace IOComponents.PDBFile
{
  /// <summary>
  /// The atoms (ATOM and HETATM records, keyed by serial) and bonds (CONECT records) of a PDB file.
  /// </summary>
  public class Molecule
  {
    public Dictionary<int, Atom> Atoms { get; } = new Dictionary<int, Atom>();
    public Bonds Bonds { get; } = new Bonds();

    /// <summary>
    /// Reads a PDB file; returns null when the file can't be read or holds no atoms.
    /// </summary>
    public static Molecule Parse(string path)
    {
      try
      {
        var molecule = new Molecule();
        foreach (var line in File.ReadLines(path))
        {
          // Field trims padding and returns an empty string past the end of the line, so short
          // lines give empty fields instead of throwing. For example, "ATOM  " trims to "ATOM".
          var record = Field(line, 0, 6);
          if (record == "ATOM" || record == "HETATM")
          {
            var atom = new Atom
            {
              Serial = int.Parse(Field(line, 6, 5), CultureInfo.InvariantCulture),
              Name = Field(line, 12, 4),
              Residue = Field(line, 17, 3),
              Coordinate = new Point3d(Number(line, 30), Number(line, 38), Number(line, 46)),
            };
            var symbol = Field(line, 76, 2);
            // When the element-symbol columns are blank, the first letter of the atom name after
            // its leading digits is used, so the name "1HG" gives "H" and element 1. An empty or
            // all-digit name makes Substring throw an ArgumentException, so the whole parse
            // returns null.
            atom.ElementNumber = Atom.ElementNumberOf(symbol.Length > 0 ? symbol : atom.Name.TrimStart('0', '1', '2', '3', '4', '5', '6', '7', '8', '9').Substring(0, 1));
            // A repeated serial overwrites the earlier atom.
            molecule.Atoms[atom.Serial] = atom;
          }
          else if (record == "CONECT")
          {
            var from = int.Parse(Field(line, 6, 5), CultureInfo.InvariantCulture);
            // Bonded serials sit in 5-column fields at columns 11, 16, 21 and 26. A field cut
            // short by the end of the line is not read.
            for (int column = 11; column + 5 <= line.Length && column < 31; column += 5)
            {
              var to = Field(line, column, 5);
              if (to.Length > 0) molecule.Bonds.Add(from, int.Parse(to, CultureInfo.InvariantCulture));
            }
          }
        }
        // A file with only bond records, or with no records at all, gives null.
        return molecule.Atoms.Count == 0 ? null : molecule;
      }
      catch (Exception e) when (e is IOException || e is FormatException || e is UnauthorizedAccessException || e is ArgumentException)
      {
        // An unreadable file, a bad number or a rejected path all give null; other exceptions
        // propagate.
        return null;
      }
    }

    static string Field(string line, int start, int length) =>
      start >= line.Length ? string.Empty : line.Substring(start, Math.Min(length, line.Length - start)).Trim();

    /// <summary>
    /// The invariant culture makes the decimal point parse the same on any locale. An empty
    /// coordinate field throws FormatException and so fails the whole parse.
    /// </summary>
    static double Number(string line, int start) =>
      double.Parse(Field(line, start, 8), NumberStyles.Float, CultureInfo.InvariantCulture);
  }

  /// <summary>
  /// Bonded atom serials for each atom serial; a bond is listed under both of its atoms.
  /// </summary>
  public class Bonds
  {
    public Dictionary<int, int[]> BondData { get; } = new Dictionary<int, int[]>();

    public void Add(int a, int b)
    {
      Link(a, b);
      Link(b, a);
    }

    void Link(int from, int to)
    {
      // When the serial has no bonds yet, TryGetValue leaves list null.
      BondData.TryGetValue(from, out var list);
      list = list ?? new int[0];
      // A bond listed twice in CONECT records stays a single entry.
      if (Array.IndexOf(list, to) >= 0) return;
      // The array grows by one slot for each new bond, copying the old entries.
      Array.Resize(ref list, list.Length + 1);
      list[list.Length - 1] = to;
      BondData[from] = list;
    }
  }

  public class Atom
  {
    const string Elements = "H He Li Be B C N O F Ne Na Mg Al Si P S Cl Ar K Ca Sc Ti V Cr Mn Fe Co Ni Cu Zn Ga Ge As Se Br Kr " +
      "Rb Sr Y Zr Nb Mo Tc Ru Rh Pd Ag Cd In Sn Sb Te I Xe Cs Ba La Ce Pr Nd Pm Sm Eu Gd Tb Dy Ho Er Tm Yb Lu Hf Ta W Re Os Ir Pt Au Hg " +
      "Tl Pb Bi Po At Rn Fr Ra";

    public int Serial { get; set; }
    public string Name { get; set; }
    public string Residue { get; set; }
    public Point3d Coordinate { get; set; }
    /// <summary>Atomic number; 0 for an unknown element symbol.</summary>
    public int ElementNumber { get; set; }

    public static int ElementNumberOf(string symbol)
    {
      // The symbol's position in the space-separated list plus one is its atomic number, matched
      // case-insensitively. For example, "C" is sixth and gives 6, and "fe" gives 26. Symbols that
      // are not in the list, including the empty string, give 0.
      var symbols = Elements.Split(' ');
      for (int i = 0; i < symbols.Length; i++)
        if (string.Equals(symbols[i], symbol, StringComparison.OrdinalIgnoreCase)) return i + 1;
      return 0;
    }

    public override string ToString() => $"Atom {Serial} {Name} ({ElementNumber}) {Coordinate}";
  }

  /// <summary>
  /// Output parameter that carries the atoms of a molecule.
  /// </summary>
  public class AtomParam : GH_Param<GH_ObjectWrapper>
  {
    public AtomParam()
      : base("原子", "Atom", "PDB文件中的原子", "Params", "Input", GH_ParamAccess.list)
    {
    }

    public override Guid ComponentGuid => new Guid("{5C3F0C55-3A0B-4F31-9B0E-6A2D7D3E1A41}");

    /// <summary>
    /// Hidden keeps the parameter off the toolbar panels.
    /// </summary>
    public override GH_Exposure Exposure => GH_Exposure.hidden;
  }
}
