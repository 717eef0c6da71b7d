/*
 * A Grasshopper parameter that outputs Tekla control lines, either picked in Tekla or cast from
 * geometry, and keeps the model in step with its data. It tracks the control lines it currently
 * outputs, together with a plain segment copy of each. After each data collection it deletes
 * tracked lines that are no longer output and refreshes both lists. The segment copies are what
 * the file stores, and on reading or on a canvas double-click RecreateTeklaLines rebuilds the
 * lines from them. Each method here that deletes or inserts lines then calls
 * ModelInteractor.CommitChanges.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;
using Tekla.Structures.Geometry3d;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.GUI.Canvas;
using GH_IO.Serialization;
using System.Globalization;
using Point = Tekla.Structures.Geometry3d.Point;

namespace AllaTo.Types
{
    public class TeklaLineParam : TeklaModelObjectFloatingParam
    {
        public TeklaLineParam() :
            base(ParamInfos.LineParam,
            typeof(ControlLine))
        { }

        /// <summary>
        /// The control lines this parameter last output; only lines in this list are deleted by
        /// this class.
        /// </summary>
        private List<ControlLine> _currentControlLines = new List<ControlLine>();
        /// <summary>
        /// Copies of each tracked line's start and end points, rebuilt after every data collection.
        /// These copies are written to the file and used to recreate lines.
        /// </summary>
        private List<LineSegment> _currentLines = new List<LineSegment>();
        public override void CreateAttributes()
        {
            // These attributes make a canvas double-click recreate the lines.
            m_attributes = new TeklaLineParamAttributes(this);
        }
        protected override GH_Goo<ModelObject> InstantiateT()
        {
            // Empty items are created as TeklaLineGoo, so incoming data is cast through its line
            // conversions.
            return new TeklaLineGoo();
        }
        public override string TypeName
        {
            get
            {
                return (typeof(ControlLine)).ToShortString();
            }
        }
        public override void RemovedFromDocument(GH_Document document)
        {
            // Deletes every tracked line and commits before the base removal runs, so those lines
            // leave the model along with the parameter.
            foreach (var item in _currentControlLines)
            {
                item.Delete();
            }
            ModelInteractor.CommitChanges();
            base.RemovedFromDocument(document);
        }
        protected override void OnVolatileDataCollected()
        {
            base.OnVolatileDataCollected();
            // AllData(true) skips null items; every remaining item's ControlLine becomes part of
            // the new set.
            var newObjectsBeingUsed = m_data.AllData(true).Select(d => (d as GH_Goo<ModelObject>).Value as ControlLine).ToList();
            //delete if it isn't being used
            foreach  (var controlObject in _currentControlLines)
            {
                // For example, if A and B were tracked and the new data holds B and C, only A is
                // deleted and the tracked list becomes B and C.
                if (!newObjectsBeingUsed.Contains(controlObject))
                {
                    controlObject.Delete();
                }
            }
            ModelInteractor.CommitChanges();
            _currentControlLines = newObjectsBeingUsed;
            // Copies the geometry into new LineSegments so that saving works from these copies
            // rather than from the model objects.
            _currentLines = _currentControlLines.Select(p => new LineSegment(p.Line.StartPoint, p.Line.EndPoint)).ToList();
        }
        /// <summary>
        /// Deletes every tracked line and inserts a fresh one for each saved segment. It then
        /// replaces the persistent data with the new lines and expires the solution. Deleting comes
        /// first; otherwise the old and the new lines would both stay in the model.
        /// </summary>
        public void RecreateTeklaLines()
        {
            //delete old lines
            foreach (var item in _currentControlLines)
            {
                item.Delete();
            }
            _currentControlLines.Clear();
            //create new lines
            foreach (var item in _currentLines)
            {
                var line = NewControlLine(item);
                line.Insert();
                _currentControlLines.Add(line);
            }
            ModelInteractor.CommitChanges();

            //create new goos
            PersistentData.Clear();
            // The persistent data now holds exactly the new lines, one item per saved segment, in
            // segment order.
            SetPersistentData(_currentControlLines.Select(p => new TeklaLineGoo(p)).ToList());
            ExpireSolution(true);
        }
        public ControlLine NewControlLine(Point point1, Point point2)
        {
            return NewControlLine(new LineSegment(point1, point2));
        }
        /// <summary>
        /// Builds a green, solid, non-magnetic control line with zero extension. The line is not
        /// inserted, so callers must call Insert and commit.
        /// </summary>
        public ControlLine NewControlLine(LineSegment lineSegment)
        {
            var teklaLine = new ControlLine()
            {
                Color = ControlLine.ControlLineColorEnum.GREEN,
                Extension = 0,
                IsMagnetic = false,
                Line = lineSegment,
                LineType = ControlObjectLineType.SolidLine
            };
            return teklaLine;
        }
        public override bool Read(GH_IReader reader)
        {
            // The base data is read first. Without a Tekla connection, only that data is restored
            // and no model object is touched.
            bool copied = base.Read(reader);
            if (!ModelInteractor.IsConnected())
            {
                return copied;
            }
            // Any parse or model error in this block is swallowed, so the file still loads with
            // the base data.
            try
            {
                //lines
                string str = null;
                int i = 0;
                // Strings are read at index 0, 1, 2 and onward until one is missing, so a gap in
                // the indices ends the list there.
                while (reader.TryGetString("TeklaLines", i++, ref str))
                {
                    _currentLines.Add(ParseLineString(str));
                }
                //set current control lines
                _currentControlLines = PersistentData.Where(d => d != null).Select(d => (d.Value as ControlLine)).ToList();

                RecreateTeklaLines();
            }
            catch
            {
            }
            return copied;
        }
        public override bool Write(GH_IWriter writer)
        {
            bool copied = base.Write(writer);
            for (int i = 0; i < _currentLines.Count(); i++)
            {
                // Each segment is stored under the same key with its index, which the loop in Read
                // follows.
                writer.SetString("TeklaLines", i, GetLineString(_currentLines[i]));
            }
            return copied;
        }
        /// <summary>
        /// Joins six invariant-culture numbers with semicolons; for example, (0,0,0) to
        /// (1000,500,0) becomes "0;0;0;1000;500;0". The invariant culture keeps the decimal point a
        /// period in any system locale.
        /// </summary>
        private string GetLineString(LineSegment line)
        {
            var p1 = line.StartPoint;
            var p2 = line.EndPoint;
            return p1.X.ToString(CultureInfo.InvariantCulture) + ";" +
                p1.Y.ToString(CultureInfo.InvariantCulture) + ";" +
                p1.Z.ToString(CultureInfo.InvariantCulture) + ";" +
                p2.X.ToString(CultureInfo.InvariantCulture) + ";" +
                p2.Y.ToString(CultureInfo.InvariantCulture) + ";" +
                p2.Z.ToString(CultureInfo.InvariantCulture);
        }
        /// <summary>
        /// Reverses GetLineString. Null, or a string without exactly six parts, gives null, and a
        /// part that is not a number makes double.Parse throw.
        /// </summary>
        private LineSegment ParseLineString(string pointString)
        {
            if (pointString == null)
            {
                return null;
            }
            var splitBuffer = pointString.Split(';');
            if (splitBuffer.Length != 6)
            {
                return null;
            }
            var p1 = new Point(
                double.Parse(splitBuffer[0], CultureInfo.InvariantCulture),
                double.Parse(splitBuffer[1], CultureInfo.InvariantCulture),
                double.Parse(splitBuffer[2], CultureInfo.InvariantCulture));
            var p2 = new Point(
                double.Parse(splitBuffer[3], CultureInfo.InvariantCulture),
                double.Parse(splitBuffer[4], CultureInfo.InvariantCulture),
                double.Parse(splitBuffer[5], CultureInfo.InvariantCulture));
            return new LineSegment(p1, p2);
        }
        protected override GH_GetterResult Prompt_Singular(ref GH_Goo<ModelObject> value)
        {
            // The user picks two points in Tekla; a cancelled or incomplete pick returns cancel
            // and creates no line.
            var points = PickerHelper.GetPointsFromTekla(this, Tekla.Structures.Model.UI.Picker.PickPointEnum.PICK_TWO_POINTS);
            if (points == null || points.Count < 2)
            {
                return GH_GetterResult.cancel;
            }
            var line = NewControlLine(points[0], points[1]);
            line.Insert();
            value = new TeklaLineGoo(line);
            ModelInteractor.CommitChanges();
            return GH_GetterResult.success;
        }
        protected override GH_GetterResult Prompt_Plural(ref List<GH_Goo<ModelObject>> values)
        {
            // Each picked group becomes one inserted line, committed as soon as it is made. A null
            // result or an empty list of groups returns cancel.
            var pointGroups = PickerHelper.GetPointGroupsFromTekla(this, Tekla.Structures.Model.UI.Picker.PickPointEnum.PICK_TWO_POINTS);
            if (pointGroups == null)
            {
                return GH_GetterResult.cancel;
            }
            bool nonePicked = true;
            values = new List<GH_Goo<ModelObject>>();
            foreach (var pointGroup in pointGroups)
            {
                nonePicked = false;
                // Only the first two points of each group are used.
                var line = NewControlLine(pointGroup[0], pointGroup[1]);
                line.Insert();
                values.Add(new TeklaLineGoo(line));
                ModelInteractor.CommitChanges();
            }
            if (nonePicked)
            {
                return GH_GetterResult.cancel;
            }
            return GH_GetterResult.success;
        }
        public override GH_Exposure Exposure
        {
            get
            {
                // Primary exposure, unlike the tertiary exposure that TeklaControlObjectParam
                // gives its subclasses.
                return GH_Exposure.primary;
            }
        }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamLine;
            }
        }
    }
    /// <summary>
    /// A double-click first recreates the lines from their saved segments and then runs the base
    /// double-click, which refreshes the model objects.
    /// </summary>
    public class TeklaLineParamAttributes : TeklaModelObjectParamAttributes
    {
        public TeklaLineParamAttributes(TeklaLineParam owner) : base(owner)
        { }

        public override Grasshopper.GUI.Canvas.GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, Grasshopper.GUI.GH_CanvasMouseEvent e)
        {
            (Owner as TeklaLineParam).RecreateTeklaLines();
            return base.RespondToMouseDoubleClick(sender, e);
        }
    }
}
