/*
 * Defines a Grasshopper parameter for Tekla ControlPoints that owns the points it puts into the
 * model. Picking one point or a polygon of points in Tekla inserts new ControlPoints and commits
 * them. After each data collection, tracked points that are no longer in the data are deleted, and
 * copies of the survivors' coordinates are kept in _currentPoints. Write saves those coordinates,
 * not the Tekla objects. On load, when a model is connected, RecreateTeklaPoints deletes the
 * tracked points, inserts fresh ones at the saved coordinates and makes them the persistent data.
 * Removing the param from the document deletes every tracked point.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;
using AllaTo.Tools;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model.UI;

namespace AllaTo.Types
{
    public class TeklaPointParam : TeklaModelObjectFloatingParam
    {
        /// <summary>
        /// These are the points this param currently owns in the model. The list is replaced as a
        /// whole after each data collection and decides which points get deleted.
        /// </summary>
        private List<Tekla.Structures.Model.ControlPoint> _currentControlPoints = new List<Tekla.Structures.Model.ControlPoint>();
        /// <summary>
        /// These coordinate copies of the owned points are the only point data that is written to
        /// and read back from the file.
        /// </summary>
        private List<Tekla.Structures.Geometry3d.Point> _currentPoints = new List<Point>();

        /// <summary>
        /// The second argument restricts the param to ControlPoint objects, and the descriptor
        /// supplies its labels and panel.
        /// </summary>
        public TeklaPointParam() : base(ParamInfos.PointParam, new[] { typeof(Tekla.Structures.Model.ControlPoint) })
        {
        }

        public override void CreateAttributes()
        {
            m_attributes = new TeklaPointParamAttributes(this);
        }

        protected override GH_Goo<Tekla.Structures.Model.ModelObject> InstantiateT() => new TeklaPointGoo();

        public override string TypeName
        {
            get { return typeof(Tekla.Structures.Model.ControlPoint).ToShortString(); }
        }

        public override void RemovedFromDocument(GH_Document document)
        {
            //Delete points in Tekla.
            foreach (var point in _currentControlPoints)
            {
                // Every tracked point is deleted, including points the user picked, because this
                // param inserted them.
                point.Delete();
            }
            // A single commit after all the deletions applies them to the model together.
            ModelInteractor.CommitChanges();
            base.RemovedFromDocument(document);
        }

        protected override void OnVolatileDataCollected()
        {
            base.OnVolatileDataCollected();
            // Each item's Value is cast to ControlPoint, so a value of any other ModelObject type
            // would throw an InvalidCastException here.
            var controlPoints = m_data.AllData(true).Select(d => (Tekla.Structures.Model.ControlPoint)((GH_Goo<Tekla.Structures.Model.ModelObject>)d).Value).ToList();
            foreach (var current in _currentControlPoints)
            {
                // Contains uses the list's default equality. A point is kept only if the same
                // object is still present in the new data, or if ControlPoint's own Equals says it
                // matches.
                if (controlPoints.Contains(current)) continue;
                current.Delete(); //delete objects that no longer are being used.
            }
            ModelInteractor.CommitChanges();
            _currentControlPoints = controlPoints;
            // A new Point is created for each surviving ControlPoint. These are what Write later
            // saves, for example (1.5, 2, 3) becomes 1.5;2;3.
            _currentPoints = _currentControlPoints.Select(p => new Tekla.Structures.Geometry3d.Point(p.Point)).ToList();
        }

        public void RecreateTeklaPoints()
        {
            foreach (var control in _currentControlPoints)
            {
                // The old model objects are deleted before the replacements are inserted, so the
                // commit below leaves only the new set in the model.
                control.Delete();
            }
            _currentControlPoints.Clear();
            foreach (var point in _currentPoints)
            {
                var control = new Tekla.Structures.Model.ControlPoint(point);
                control.Insert();
                _currentControlPoints.Add(control);
            }
            ModelInteractor.CommitChanges();
            // The persistent data is rebuilt from the new points, and ExpireSolution(true) then
            // triggers a new solve so downstream components see them.
            PersistentData.Clear();
            SetPersistentData(_currentControlPoints.Select(p => new TeklaPointGoo(p)).ToList());
            ExpireSolution(true);
        }

        public override bool Read(GH_IO.Serialization.GH_IReader reader)
        {
            var readResult = base.Read(reader);
            // Without a Tekla connection only the base data is loaded. The saved coordinates are
            // not read and no points are recreated.
            if (!ModelInteractor.IsConnected()) return readResult;
            try
            {
                string currentPointString = null;
                int index = 0;
                // It reads TeklaPoints entries at index 0, 1, 2 and so on until one is missing,
                // matching the indices that Write uses.
                while (reader.TryGetString("TeklaPoints", index++, ref currentPointString))
                {
                    _currentPoints.Add(ParsePointString(currentPointString));
                }
                // The loaded persistent ControlPoints become the tracked set, so
                // RecreateTeklaPoints deletes them before inserting the new ones.
                _currentControlPoints = PersistentData.Where(d => d != null).Select(d => (Tekla.Structures.Model.ControlPoint)d.Value).ToList();
                RecreateTeklaPoints();
            }
            catch
            {
                //ignored
            }
            // Any exception while reading or recreating points is swallowed, so the method still
            // returns only the result of base.Read.
            return readResult;
        }

        public override bool Write(GH_IO.Serialization.GH_IWriter writer)
        {
            var baseWrite = base.Write(writer);
            for (int i = 0; i < _currentPoints.Count; i++)
            {
                // Each point is written under the key TeklaPoints with its list index, and Read
                // loops over that same key.
                writer.SetString("TeklaPoints", i, GetPointString(_currentPoints[i]));
            }
            return baseWrite;
        }

        private string GetPointString(Point point)
        {
            // The invariant culture always uses a dot as the decimal mark, so the semicolon stays
            // an unambiguous separator in any locale. For example, X = 1.5, Y = 2 and Z = 3 gives
            // 1.5;2;3.
            return point.X.ToString(CultureInfo.InvariantCulture) + ';' + point.Y.ToString(CultureInfo.InvariantCulture) + ';' + point.Z.ToString(CultureInfo.InvariantCulture);
        }

        private Point ParsePointString(string pointString)
        {
            if (pointString == null) return null;
            var tokens = pointString.Split(';');
            // Text that does not split into exactly three tokens returns null instead of throwing.
            // A token that is not a number still throws from double.Parse, under the invariant
            // culture.
            if (tokens.Length != 3) return null;
            return new Point(double.Parse(tokens[0], CultureInfo.InvariantCulture),
                double.Parse(tokens[1], CultureInfo.InvariantCulture),
                double.Parse(tokens[2], CultureInfo.InvariantCulture));
        }

        protected override GH_GetterResult Prompt_Singular(ref GH_Goo<Tekla.Structures.Model.ModelObject> value)
        {
            // It asks the user to pick one point in Tekla.
            var points = this.GetPointsFromTekla(Picker.PickPointEnum.PICK_ONE_POINT);
            // No points, or a null result, is treated as a cancelled pick, and nothing is
            // inserted.
            if (points == null || !points.Any()) return GH_GetterResult.cancel;
            // Only the first picked point is used. It is inserted and committed straight away, so
            // it exists in the model before Grasshopper stores the value.
            var newControl = new Tekla.Structures.Model.ControlPoint(points.FirstOrDefault());
            newControl.Insert();
            value = new TeklaPointGoo(newControl);
            ModelInteractor.CommitChanges();
            return GH_GetterResult.success;
        }

        protected override GH_GetterResult Prompt_Plural(ref List<GH_Goo<Tekla.Structures.Model.ModelObject>> values)
        {
            // The user picks a polygon, and every vertex becomes a point.
            var tekPoints = this.GetPointsFromTekla(Picker.PickPointEnum.PICK_POLYGON);

            if (tekPoints == null || !tekPoints.Any()) return GH_GetterResult.cancel;
            values = new List<GH_Goo<Tekla.Structures.Model.ModelObject>>();
            foreach (var point in tekPoints)
            {
                var control = new Tekla.Structures.Model.ControlPoint(point);
                control.Insert();
                // Each picked point becomes its own inserted ControlPoint. All of them are
                // committed together after the loop.
                values.Add(new TeklaPointGoo(control));
            }
            ModelInteractor.CommitChanges();
            return GH_GetterResult.success;
        }

        public override GH_Exposure Exposure
        {
            // Primary exposure puts the param in the first group of its panel.
            get { return GH_Exposure.primary; }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Resources.ParamPoint; }
        }
    }
}
