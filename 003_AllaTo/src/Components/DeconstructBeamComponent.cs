/*
 * Splits Tekla beams and polybeams into Grasshopper outputs. Each beam becomes a straight line
 * between its start and end points, and each polybeam becomes a polyline through its contour
 * points. It also outputs each object's beam type, but only while the beam-type output has a
 * downstream connection. After its own outputs, it passes the same object list to the inherited
 * part-attribute handling. The beam-type parameter is created during output registration and kept
 * in a field, so registration must run before solving.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using AllaTo.Tools;
using Rhino.Geometry;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class DeconstructBeamComponent : DeconstructPartComponent
    {
        /// <summary>
        /// Overrides the base flag to true for this component.
        /// </summary>
        public override bool ShowDeformingAttributesOutput => true;
        /// <summary>
        /// Set in RegisterOutputParams, so it is null until outputs are registered. SolveInstance
        /// reads its recipients and rewrites its description.
        /// </summary>
        private IGH_Param _beamTypeParam;

        public DeconstructBeamComponent() : base(ParamInfos.DeconstructBeamComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Registered before the base inputs so the beam object is the first input. It accepts
            // both Beam and PolyBeam instances.
            base.RegisterModelObjectInputParam(pManager, ParamInfos.TeklaBeamInput, typeof(Beam), typeof(PolyBeam));

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // Output order is curve first, then the base outputs, then beam type last.
            pManager.AddCurveParameter(ParamInfos.Curve.Name, ParamInfos.Curve.NickName, ParamInfos.Curve.Description, GH_ParamAccess.list);

            base.RegisterOutputParams(pManager);

            _beamTypeParam = new Param_String
            {
                Name = ParamInfos.BeamType.Name,
                NickName = ParamInfos.BeamType.NickName,
                Description = ParamInfos.BeamType.Description,
                Access = GH_ParamAccess.list
            };

            pManager.AddParameter(_beamTypeParam);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var curves = new List<Curve>();
            var beamTypeStrings = new List<string>();

            // Fixed to true, so a curve is always built for each Beam and PolyBeam.
            var beamCurveEnabled = true;
            // Beam types are collected only when something is wired to that output. Otherwise the
            // description is replaced with a prompt to connect it, and this check repeats on every
            // solve.
            var beamTypeEnabled = _beamTypeParam.Recipients.Any(); 
            _beamTypeParam.Description = beamTypeEnabled ? ParamInfos.BeamType.Description : ParamInfos.ConnectOutputToShowValue.Description;

            foreach (var obj in objects)
            {
                if (obj is Beam)
                {
                    var beam = obj as Beam;
                    if (beamCurveEnabled)
                    {
                        // Uses only the two definition points, so the result is always a single
                        // straight segment.
                        var curve = new LineCurve(GeometryHelper.GetRhinoPoint(beam.StartPoint), GeometryHelper.GetRhinoPoint(beam.EndPoint));
                        curves.Add(curve);
                    }

                    if (beamTypeEnabled)
                    {
                        beamTypeStrings.Add(beam.Type.ToString());
                    }
                }
                else if (obj is PolyBeam)
                {
                    var beam = obj as PolyBeam;
                    if (beamCurveEnabled)
                    {
                        // Cast turns each contour item into a Tekla point before conversion. The
                        // polyline follows the contour's point order.
                        var curve = new PolylineCurve(beam.Contour.ContourPoints.Cast<Tekla.Structures.Geometry3d.Point>().Select(p => GeometryHelper.GetRhinoPoint(p)));
                        curves.Add(curve);
                    }

                    if (beamTypeEnabled)
                    {
                        beamTypeStrings.Add(beam.Type.ToString());
                    }
                }
                else
                {
                    // A null curve keeps the curve list index-aligned with the input objects when
                    // an item is neither Beam nor PolyBeam.
                    curves.Add(null);
                    beamTypeStrings.Add(null);
                }
            }

            DA.SetDataList(ParamInfos.Curve.Name, curves);
            DA.SetDataList(ParamInfos.BeamType.Name, beamTypeStrings);

            // Runs after this component's own outputs are set and receives the same unfiltered
            // object list.
            SolvePartAttributes(DA, objects);
        }

        protected override Bitmap Icon => Properties.Resources.DeconstructBeam;
    }
}
