/*
 * Turns a list of Rhino geometry, plus optional colour and line-type choices, into inputs for
 * creating Tekla control objects. GetSolverInput reads the three inputs and hands the geometry to
 * GeometryRhino2Tekla.GetControlObjectInput. It splits the result into point, line, circle, arc,
 * polycurve and plane solver inputs, and each of these receives the same colour and line-type
 * lists. Problems are reported through runtime messages and the EmptyInputs and BadInputs flags.
 * The inputs and output declared here come before the ones the base class registers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using AllaTo.Tools;
using AllaTo.Types;
using AllaTo.Catalog;
//using AllaTo.Model;
using Rhino.Geometry;
using Grasshopper.Kernel.Parameters;
using Tekla.Structures.Geometry3d;
// ReSharper disable RedundantNameQualifier

namespace AllaTo.Components
{
    public class CreateConstructionObjectComponent : CreateModelObjectComponent
    {
        public CreateConstructionObjectComponent()
          : base(ParamInfos.CreateConstructionObjectComponent) { }

        // ################################ INPUT ######################################

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter(
                ParamInfos.ControlObjectGeometry.Name,
                ParamInfos.ControlObjectGeometry.NickName,
                ParamInfos.ControlObjectGeometry.Description,
                GH_ParamAccess.list
                );
            // ParamCount - 1 addresses the parameter just added, so each Optional assignment
            // affects only the one registered directly above it.
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddParameter(new EnumParam<ControlObjectColorEnum>(
                ParamInfos.ControlObjectColor,
                GH_ParamAccess.item,
                0));
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddParameter(new EnumParam<ControlObjectLineType>(
                ParamInfos.ControlObjectLineType,
                GH_ParamAccess.item,
                2));
            pManager[pManager.ParamCount - 1].Optional = true;

            // The base registration runs last, so these three inputs take the first indices and
            // the base class's parameters follow them.
            base.RegisterInputParams(pManager);
        }

        // ################################ OUTPUT #####################################

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(
               pManager,
               ParamInfos.TeklaControlObject);

            base.RegisterOutputParams(pManager);
        }

        // ################################ SOLVER #####################################
        // ########################## INPUT GATHERING ##################################

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            SolverInputs solverInputs = new SolverInputs(false, false);

            var geoInputs = new List<IGH_GeometricGoo>();
            var colorInputs = new List<object>();
            var lineTypeInputs = new List<object>();
            // Missing or empty geometry only sets EmptyInputs. The method keeps going and still
            // builds and returns the full set of solver inputs.
            if (!DA.GetDataList(ParamInfos.ControlObjectGeometry.Name, geoInputs) ||
                !geoInputs.Any())
            {
                solverInputs.EmptyInputs = true;
            }
            DA.GetDataList(ParamInfos.ControlObjectColor.Name, colorInputs);
            DA.GetDataList(ParamInfos.ControlObjectLineType.Name, lineTypeInputs);

            // Entries that EnumHelpers cannot convert become default(ControlObjectColorEnum)
            // rather than being dropped, so this list always has as many entries as colorInputs.
            var colors = colorInputs.Select(c =>
                EnumHelpers.ObjectToEnumValue<ControlObjectColorEnum>(c) ??
                default(ControlObjectColorEnum)).ToList();

            // Line types use the same per-entry conversion, with unconvertible entries falling
            // back to DASHED.
            var lineTypes = lineTypeInputs.Select(l =>
                EnumHelpers.ObjectToEnumValue<ControlObjectLineType>(l) ??
                ControlObjectLineType.DASHED).ToList();


            var result = GeometryRhino2Tekla.GetControlObjectInput(geoInputs, 99);

            // Here geometry was supplied but nothing came out of the conversion. A null first item
            // is treated as missing input (error and EmptyInputs), and any other first item as
            // unusable geometry (warning and BadInputs). Only the first item decides which case
            // applies.
            if (geoInputs.Any() && result.Count() == 0)
            {
                if (geoInputs.First() == null)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error,
                        ParamInfos.ControlObjectGeometry.Name + " input is null or invalid.");
                    solverInputs.EmptyInputs = true;
                }
                else
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning,
                        "Unable to extract points from supplied geometry.");
                    solverInputs.BadInputs = true;
                }
            }
            // Each geometry category gets its own solver input, added unconditionally in the order
            // points, lines, circles, arcs, polycurves, planes.
            var pointSolverInputs = new ControlPointSolverInput
            {
                Points = result.Points
            };
            solverInputs.Add(pointSolverInputs);

            var lineSolverInputs = new ControlLineSolverInput
            {
                Lines = result.Lines
            };
            solverInputs.Add(lineSolverInputs);

            var circleSolverInputs = new ControlCircleSolverInput
            {
                Circles = result.Circles
            };
            solverInputs.Add(circleSolverInputs);

            var arcSolverInputs = new ControlArcSolverInput
            {
                Arcs = result.Arcs
            };
            solverInputs.Add(arcSolverInputs);

            var polycurveSolverInputs = new ControlPolycurveSolverInput
            {
                Polycurves = result.Polycurves
            };
            solverInputs.Add(polycurveSolverInputs);

            var planaSolverInputs = new ControlPlaneSolverInput
            {
                Planes = result.Planes
            };
            solverInputs.Add(planaSolverInputs);

            if (!solverInputs.Any())
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning,
                    "Unable to extract construction object input from supplied geometry.");
            }

            // This cast requires every entry to implement IControlObjectSolverInput. All entries
            // receive the same colors and lineTypes list instances, so changing one list affects
            // every entry.
            foreach (IControlObjectSolverInput solverInput in solverInputs)
            {
                solverInput.Colors = colors;
                solverInput.LineTypes = lineTypes;
            }
            return solverInputs;
        }

        /// <summary>
        /// tertiary places the component in the third group of its toolbar panel.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.tertiary;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.ControlObject;

    }
}
