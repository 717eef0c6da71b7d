/*
 * Grasshopper parameter that holds Tekla control polylines and mirrors its data as green control
 * lines and polycurves in the connected Tekla model. Each solution deletes the control objects it
 * inserted last time, inserts fresh copies of the collected data, commits, and caches their point
 * geometry in _currentLines. Write stores that cache as semicolon-separated coordinate strings,
 * and Read restores it and calls RecreateTeklaPolylines to redraw the objects. Picking in Tekla,
 * double-clicking the parameter and removing it from the document all share the same insert, track
 * and delete cycle on _currentControlLines.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using GH_IO.Serialization;
using AllaTo.Properties;
using AllaTo.Tools;
using Tekla.Structures.Model.UI;
using TeklaGeometry = Tekla.Structures.Geometry3d;
using TeklaModel = Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaPolylineParam : TeklaModelObjectFloatingParam
    {
        // PersistentData contains last recorded polylines.

        private List<TeklaModel.ModelObject> _currentControlLines = new List<TeklaModel.ModelObject>();
        /// <summary>
        /// Point geometry of the inserted objects, rebuilt after every solution; Write saves it and
        /// RecreateTeklaPolylines redraws from it. The list above holds the objects actually
        /// inserted in the model, which are deleted before replacements are added.
        /// </summary>
        private List<TeklaGeometry.PolyLine> _currentLines = new List<TeklaGeometry.PolyLine>();

        public TeklaPolylineParam()
            : base(ParamInfos.PolylineParam, new Type[] { typeof(TeklaModel.ControlPolycurve), typeof(TeklaModel.ControlLine) })
        {
        }

        // Add custom parameter attributes to bake the components.
        public override void CreateAttributes()
        {
            m_attributes = new TeklaPolylineParamAttributes(this);
        }

        // Must use ControlPolyLine class.
        protected override GH_Goo<TeklaModel.ModelObject> InstantiateT()
        {
            return new TeklaPolylineGoo();
        }

        public override string TypeName
        {
            get
            {
                return "Tekla Polyline";
            }
        }

        public override void RemovedFromDocument(GH_Document document)
        {
            // Every control object this parameter inserted is deleted and committed before the
            // base removal, so none stay behind in the model.
            foreach (TeklaModel.ModelObject Line in _currentControlLines)
            {
                Line.Delete();
            }

            ModelInteractor.CommitChanges();

            base.RemovedFromDocument(document);
        }

        protected override void OnVolatileDataCollected()
        {
            base.OnVolatileDataCollected();
            // Without a Tekla connection the collected data is left as is and neither list
            // changes.
            if (!IsConnectedToTekla()) return; // Solution Expired

            // Collect fixed ref objects
            var referenceObjects = m_data.AllData(true).Select(d => (d as GH_Goo<TeklaModel.ModelObject>).Value).ToList();

            // Delete controlLines in the model.
            foreach (TeklaModel.ModelObject Line in _currentControlLines)
                Line.Delete();

            _currentControlLines.Clear();  // clear the ControlLine (list)

            // ** FILL IN CONTROL LINES **

            // now_import themto the model and _currentLines.
            foreach (TeklaModel.ModelObject reference in referenceObjects)
            {
                // Each data item is copied into a new green object built from its line or
                // polycurve geometry rather than being inserted itself.
                TeklaModel.ModelObject CL = NewControlPolyline(reference);  // Create ControlLine object.
                CL.Insert(); //add the ControlLine

                _currentControlLines.Add(CL);
            }

            // A single commit after all inserts makes the whole batch visible in Tekla.
            ModelInteractor.CommitChanges();

            _currentLines = _currentControlLines
            .Select(p =>
            {
                IEnumerable<TeklaGeometry.Point> points;

                // A ControlLine holds a LineSegment instead of a polycurve, so its two end points
                // are taken directly.
                if (!(p is TeklaModel.ControlPolycurve))  // ad hoc fix for ControlLine since it does not have 'Geometry.'
                    points = new TeklaGeometry.Point[] { (p as TeklaModel.ControlLine).Line.StartPoint, (p as TeklaModel.ControlLine).Line.EndPoint };
                else
                    points = GeometryHelper.GetPolylinePoints((p as TeklaModel.ControlPolycurve).Geometry);

                return new TeklaGeometry.PolyLine(points);
            })
            .ToList();
        }

        public override IEnumerable<TeklaModel.ModelObject> GetReferencedModelObjects()
        {
            // Returns the live list, so callers also see the replacements made by later solutions.
            return _currentControlLines;
        }

        #region Tekla Control Line methods

        public void RecreateTeklaPolylines()
        {
            // If the property exists, then clear the currentControlLines collection.
            if (_currentLines.Count > 0)
            {
                // Delete lines in the model.
                foreach (TeklaModel.ModelObject Line in _currentControlLines)
                {
                    Line.Delete();
                }
                _currentControlLines.Clear();  // clear the ControlLine (list)
            }

            // From the Line list, create Tekla ControlLines for display.
            foreach (TeklaGeometry.PolyLine polyline in _currentLines)
            {
                // Objects are rebuilt from the cached geometry, so the model again matches what
                // Write would save.
                TeklaModel.ModelObject Line = NewControlPolyline(polyline);  // Create ControlLine object.
                Line.Insert(); //add the ControlLine

                _currentControlLines.Add(Line);
            }

            ModelInteractor.CommitChanges();

            // If there are no sources, then save the (displayed) lines to be persistent until a new connection is made to Tekla.
            if (SourceCount == 0)
            {
                // With nothing wired in, the new objects become the persistent data so they remain
                // until a source is connected; expiring then runs a new solution over them.
                PersistentData.Clear();
                SetPersistentData(_currentControlLines.Select(l => new TeklaPolylineGoo(l)).ToList());
                ExpireSolution(true);
            }
        }

        public TeklaModel.ModelObject NewControlPolyline(IEnumerable<TeklaGeometry.Point> points)
        {
            return NewControlPolyline(new TeklaGeometry.PolyLine(points));
        }

        public TeklaModel.ModelObject NewControlPolyline(TeklaGeometry.PolyLine polyLine)
        {
            // Two points give a ControlLine and more give a ControlPolycurve; for example, three
            // picked points produce a two-segment polycurve.
            if (polyLine.Points.Count > 2)
                return NewControlPolyline(new TeklaGeometry.Polycurve(polyLine));
            else
                return NewControlPolyline(new TeklaGeometry.LineSegment(polyLine.Points[0] as TeklaGeometry.Point, polyLine.Points[1] as TeklaGeometry.Point));
        }

        public TeklaModel.ModelObject NewControlPolyline(TeklaModel.ModelObject controlPolyLine)
        {
            if (controlPolyLine is TeklaModel.ControlLine)
                return NewControlPolyline((controlPolyLine as TeklaModel.ControlLine).Line);

            if (controlPolyLine is TeklaModel.ControlPolycurve)
                return NewControlPolyline((controlPolyLine as TeklaModel.ControlPolycurve).Geometry);

            // Objects of any other kind produce null.
            return null;
        }

        public TeklaModel.ModelObject NewControlPolyline(TeklaGeometry.Polycurve polyCurve)
        {
            return new TeklaModel.ControlPolycurve
            {
                Color = TeklaModel.ControlObjectColorEnum.GREEN,
                LineType = TeklaModel.ControlObjectLineType.SolidLine,

                Geometry = polyCurve
            };
        }

        public TeklaModel.ModelObject NewControlPolyline(TeklaGeometry.LineSegment line)
        {
            return new TeklaModel.ControlLine
            {
                Color = TeklaModel.ControlLine.ControlLineColorEnum.GREEN,
                Extension = 0, // Else Tekla will interpret Line as a Vector!
                IsMagnetic = false,
                Line = line,
                LineType = TeklaModel.ControlObjectLineType.SolidLine
            };
        }
        #endregion

        public override bool Read(GH_IReader reader)
        {
            // Base data is always read; the stored coordinates are restored only when a Tekla
            // model is connected.
            bool result = BaseRead(reader);
            if (!ModelInteractor.IsConnected()) return result;

            try
            {
                string lineString = null;
                int i = 0;
                // Reads the indexed TeklaPolylines entries from 0 upward until one is missing,
                // matching the indices written by Write.
                while (reader.TryGetString("TeklaPolylines", i++, ref lineString))
                {
                    _currentLines.Add(ParseLineString(lineString));
                }

                //Put all ControlLines and cached data back into the list.
                _currentControlLines = this.PersistentData
                    .Where(d => d != null).Select(d => d.Value).ToList();

                // The persistent objects are placed in _currentControlLines first, so when any
                // coordinates were read RecreateTeklaPolylines deletes those objects before
                // inserting fresh ones from the parsed geometry.
                RecreateTeklaPolylines();
            }
            catch
            {
            }

            return result;
        }

        public override bool Write(GH_IWriter writer)
        {
            bool result = BaseWrite(writer);

            for (int i = 0; i < _currentLines.Count; i++)
                writer.SetString("TeklaPolylines", i, GetLineString(_currentLines[i]));

            return result;
        }

        private string GetLineString(TeklaGeometry.PolyLine line)
        {
            StringBuilder builder = new StringBuilder();
            foreach (TeklaGeometry.Point point in line.Points.Cast<TeklaGeometry.Point>())
            {
                // Each point appends X;Y;Z; in invariant culture, so points (0,0,0) and (1000,0,0)
                // give 0;0;0;1000;0;0; whatever the system decimal separator is.
                builder.Append(point.X.ToString(CultureInfo.InvariantCulture) + ";" +
                    point.Y.ToString(CultureInfo.InvariantCulture) + ";" +
                    point.Z.ToString(CultureInfo.InvariantCulture) + ";");
            }
            return builder.ToString();
        }

        private TeklaGeometry.PolyLine ParseLineString(string lineString)
        {
            if (lineString == null) return null;
            // Empty entries are dropped, so the trailing semicolon does not count and the example
            // above splits into six values, giving two points. Fewer than six values, or a count
            // not divisible by three, returns null.
            string[] vectors = lineString.Split(";".ToCharArray(), System.StringSplitOptions.RemoveEmptyEntries);
            if (vectors.Length < 6 || vectors.Length % 3 != 0) return null;

            var points = new List<TeklaGeometry.Point>();
            for (int i = 0; i < vectors.Length; i += 3)
            {
                var point = new TeklaGeometry.Point(
                    double.Parse(vectors[i], CultureInfo.InvariantCulture),
                    double.Parse(vectors[i + 1], CultureInfo.InvariantCulture),
                    double.Parse(vectors[i + 2], CultureInfo.InvariantCulture)
                    );
                points.Add(point);
            }

            return new TeklaGeometry.PolyLine(points);
        }

        protected override GH_GetterResult Prompt_Singular(ref GH_Goo<TeklaModel.ModelObject> value)
        {
            var points = PickerHelper.GetPointsFromTekla(this, Picker.PickPointEnum.PICK_POLYGON);
            // Fewer than two picked points cannot form a line, so the prompt is cancelled.
            if (points == null || points.Count < 2) return GH_GetterResult.cancel;

            TeklaModel.ModelObject Line = NewControlPolyline(points);
            // Inserted and committed at once, then tracked so that the next solution or the
            // removal of the parameter deletes it.
            Line.Insert();
            ModelInteractor.CommitChanges();
            _currentControlLines.Add(Line);

            value = new TeklaPolylineGoo(Line);
            return GH_GetterResult.success;
        }

        protected override GH_GetterResult Prompt_Plural(ref List<GH_Goo<TeklaModel.ModelObject>> values)
        {
            var pointGroups = PickerHelper.GetPointGroupsFromTekla(this, Picker.PickPointEnum.PICK_POLYGON);
            if (pointGroups == null) return GH_GetterResult.cancel;

            bool AllResultsNull = true;
            values = new List<GH_Goo<TeklaModel.ModelObject>>();
            // Groups with fewer than two points are skipped, and the result is cancel only when no
            // group was usable; each line is committed as soon as it is inserted.
            foreach (var polylinePoints in pointGroups.Where(g => g.Count >= 2))
            {
                AllResultsNull = false;

                TeklaModel.ModelObject Line = NewControlPolyline(polylinePoints);
                Line.Insert();
                ModelInteractor.CommitChanges();
                _currentControlLines.Add(Line);

                values.Add(new TeklaPolylineGoo(Line));
            }

            return AllResultsNull ? GH_GetterResult.cancel : GH_GetterResult.success;
        }

        public override GH_Exposure Exposure
        {
            get
            {
                return GH_Exposure.primary;
            }
        }

        protected override Bitmap Icon
        {
            get
            {
                return Resources.ParamPolyline;
            }
        }
    }
}
