/*
 * Grasshopper wrapper and persistent parameter for Tekla points. Values are picked in Tekla: one
 * point for a single item, a polygon for a list. The parameter saves its points as
 * invariant-culture "X;Y;Z" strings under indexed "TeklaPoints" keys and rebuilds them on load.
 * Nothing extra is saved when the parameter has sources, so only locally held points are stored.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using System.Collections;
using System.Globalization;
using Tekla.Structures.Model.UI;
using AllaTo.Tools;
using Tekla.Structures.Geometry3d;
using Grasshopper.Kernel.Types;

namespace AllaTo.Types
{
    public class TeklaPointGooOLD : GH_Goo<Tekla.Structures.Geometry3d.Point>
    {
        public TeklaPointGooOLD()
        {
        }

        public TeklaPointGooOLD(Tekla.Structures.Geometry3d.Point point) : base(point)
        {
            this.Value = point;
        }

        public override IGH_Goo Duplicate()
        {
            // Returns the same instance, so every duplicate shares the wrapped point.
            return this;
        }

        public override bool IsValid
        {
            // Reports valid even when Value is null.
            get { return true; }
        }

        public override string ToString()
        {
            if (this.Value == null)
                return "No value";
            else
                return Value.ToString();
        }

        public override string TypeDescription
        {
            get
            {
                if (this.Value == null)
                    return typeof(Tekla.Structures.Geometry3d.Point).ToString();
                else
                    return this.Value.GetType().ToString();
            }
        }

        public override string TypeName
        {
            get
            {
                if (this.Value == null)
                    return typeof(Tekla.Structures.Geometry3d.Point).ToShortString();
                else
                    return this.Value.GetType().ToShortString();
            }
        }
    }

    public class TeklaPointParamOLD : GH_PersistentParam<GH_Goo<Tekla.Structures.Geometry3d.Point>>
    {
        public TeklaPointParamOLD(GH_InstanceDescription tag) : base(tag)
        { }

        public TeklaPointParamOLD(GH_InstanceDescription tag, GH_ParamAccess access) : this(tag)
        {
            this.Access = access;
        }

        protected override GH_Goo<Tekla.Structures.Geometry3d.Point> InstantiateT()
        {
            return new TeklaPointGooOLD();
        }

        public override bool Read(GH_IO.Serialization.GH_IReader reader)
        {
            bool read = base.Read(reader);
            // Drops whatever base.Read restored, so the persistent data comes only from the
            // "TeklaPoints" entries.
            this.PersistentData.Clear();
            List<Tekla.Structures.Geometry3d.Point> points = new List<Tekla.Structures.Geometry3d.Point>();
            string pointString = null;
            int i = 0;
            // Reads keys 0, 1, 2… and stops at the first missing index, so a gap in the indices
            // ends the list.
            while (reader.TryGetString("TeklaPoints", i++, ref pointString))
            {
                // A malformed entry parses to null and is still wrapped, giving a goo whose Value
                // is null.
                points.Add(ParsePointString(pointString));
            }
            this.SetPersistentData(points.Select(p => new TeklaPointGooOLD(p)));
            return read;
        }

        public override bool Write(GH_IO.Serialization.GH_IWriter writer)
        {
            bool write = base.Write(writer);
            // With incoming wires the data comes from upstream, so only the base state is written.
            if (this.SourceCount > 0)
                return write;
            // Flattens every branch into one list, so tree structure is lost and the points come
            // back as a single flat list on read.
            List<Tekla.Structures.Geometry3d.Point> points = this.VolatileData.AllData(true).Select(d => ((GH_Goo<Tekla.Structures.Geometry3d.Point>)d).Value).ToList();
            for(int i=0;i<points.Count;i++)
                writer.SetString("TeklaPoints", i, GetPointString(points[i]));
            return write;
        }

        protected override GH_GetterResult Prompt_Singular(ref GH_Goo<Tekla.Structures.Geometry3d.Point> value)
        {
            IList<Tekla.Structures.Geometry3d.Point> points = PickerHelper.GetPointsFromTekla(this, Picker.PickPointEnum.PICK_ONE_POINT);
            // A null or empty pick result is reported to Grasshopper as a cancel.
            if (points == null || !points.Any())
                return GH_GetterResult.cancel;
            // Only the first picked point is kept.
            value = new TeklaPointGooOLD(points.FirstOrDefault());
            return GH_GetterResult.success;
        }

        protected override GH_GetterResult Prompt_Plural(ref List<GH_Goo<Tekla.Structures.Geometry3d.Point>> values)
        {
            IList<Tekla.Structures.Geometry3d.Point> points = PickerHelper.GetPointsFromTekla(this, Picker.PickPointEnum.PICK_POLYGON);
            if (points == null || !points.Any())
                return GH_GetterResult.cancel;
            values = points.Select(p => new TeklaPointGooOLD(p)).Cast<GH_Goo<Tekla.Structures.Geometry3d.Point>>().ToList();
            return GH_GetterResult.success;
        }

        private string GetPointString(Tekla.Structures.Geometry3d.Point point)
        {
            return point.X.ToString(CultureInfo.InvariantCulture) + ";" + point.Y.ToString(CultureInfo.InvariantCulture) + ";" + point.Z.ToString(CultureInfo.InvariantCulture);
        }

        private Tekla.Structures.Geometry3d.Point ParsePointString(string pointString)
        {
            if (pointString == null) return null;
            // Needs exactly three tokens. "1;2" gives two and returns null, while a non-numeric
            // token makes double.Parse throw a FormatException.
            string[] tokens = pointString.Split(new char[] { ';' });
            if (tokens.Length != 3) return null;
            // The invariant culture matches GetPointString, so a decimal point is read the same
            // way on any system locale.
            return new Tekla.Structures.Geometry3d.Point(double.Parse(tokens[0], CultureInfo.InvariantCulture), double.Parse(tokens[1], CultureInfo.InvariantCulture), double.Parse(tokens[2], CultureInfo.InvariantCulture));
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary; }
        }

        public override Guid ComponentGuid
        {
            // This fixed GUID is how saved Grasshopper files find this parameter. Changing it
            // stops existing files from loading it.
            get { return new Guid("89fbff71-8c0a-4e9e-85d4-3f83eedf09a6"); }
        }

        protected override Bitmap Icon
        {
            get
            {
                return AllaTo.Properties.Resources.ParamPoint;
            }
        }
    }
}
