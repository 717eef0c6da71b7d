namespace AllaTo.Components
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Grasshopper.Kernel;
    using Grasshopper.Kernel.Data;
    using Grasshopper.Kernel.Parameters;
    using Grasshopper.Kernel.Types;
    using AllaTo.Tools;
    using AllaTo.Types;
    using Tekla.Structures.Model;

    /// <summary>
    /// The Tekla ComponentInput Grasshopper Component
    /// </summary>
    /// <seealso cref="Grasshopper.Kernel.IGH_VariableParameterComponent" />
    /// <seealso cref="AllaTo.Components.TeklaComponentBase" />
    public class ComponentInputComponent : TeklaComponentBase, IGH_VariableParameterComponent
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ComponentInputComponent"/> class.
        /// </summary>
        public ComponentInputComponent()
            : base(ParamInfos.ComponentInputComponent)
        {
        }

        /// <summary>
        /// Gets the exposure.
        /// </summary>
        /// <value>
        /// The exposure.
        /// </value>
        public override GH_Exposure Exposure => GH_Exposure.quarternary;

        /// <summary>
        /// Gets the icon.
        /// </summary>
        /// <value>
        /// The icon.
        /// </value>
        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconComponentInput;

        /// <summary>
        /// Determines whether this instance can insert parameter.
        /// </summary>
        /// <param name="side">Side</param>
        /// <param name="index">Index</param>
        /// <returns>bool</returns>
        public bool CanInsertParameter(GH_ParameterSide side, int index)
        {
            // Only the input side is variable; the single output list always stays fixed.
            return side == GH_ParameterSide.Input;
        }

        /// <summary>
        /// Determines whether this instance can remove parameter.
        /// </summary>
        /// <param name="side">Side</param>
        /// <param name="index">Index</param>
        /// <returns>bool</returns>
        public bool CanRemoveParameter(GH_ParameterSide side, int index)
        {
            // At least one input must remain, because SolveInstance reads data[0] to size the
            // output.
            return side == GH_ParameterSide.Input && this.Params.Input.Count > 1;
        }

        /// <summary>
        /// Creates the parameter.
        /// </summary>
        /// <param name="side">Side</param>
        /// <param name="index">Index</param>
        /// <returns>IGH_Param</returns>
        public IGH_Param CreateParameter(GH_ParameterSide side, int index)
        {
            // New inputs match the registered one: generic objects read as a whole tree, so each
            // branch becomes one component input.
            var param = new Param_GenericObject
            {
                Name = ParamInfos.ComponentInputInput.Name,
                NickName = ParamInfos.ComponentInputInput.NickName,
                Description = ParamInfos.ComponentInputInput.Description,
                Access = GH_ParamAccess.tree,
            };
            // Recompute at once so the output reflects the changed number of inputs.
            this.ExpireSolution(true);

            return param;
        }

        /// <summary>
        /// Destroys the parameter.
        /// </summary>
        /// <param name="side">Side</param>
        /// <param name="index">Index</param>
        /// <returns>bool</returns>
        public bool DestroyParameter(GH_ParameterSide side, int index)
        {
            // Recompute after removal; the remaining inputs are reread by index on the next solve.
            this.ExpireSolution(true);

            return true;
        }

        /// <summary>
        /// Variables the parameter maintenance.
        /// </summary>
        public void VariableParameterMaintenance()
        {
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="dataAccess">The DA object is used to retrieve from inputs and store in outputs.</param>
        protected override void SolveInstance(IGH_DataAccess dataAccess)
        {
            try
            {
                // One jagged array per input: [input][branch][item], all drawn from the same
                // branch order.
                var data = new IGH_Goo[this.Params.Input.Count][][];

                for (var i = 0; i < this.Params.Input.Count; i++)
                {
                    // If any input cannot supply its tree, the whole solve stops and no output is
                    // set.
                    if (!dataAccess.GetDataTree(i, out GH_Structure<IGH_Goo> structure))
                    {
                        return;
                    }

                    var list = structure.Branches.Select(branch => branch.ToArray()).ToArray();
                    data[i] = list;
                }

                // Every input must have the same branch count, since branch i of each input is
                // merged into the i-th ComponentInput. For example, 3 branches on one input and 2
                // on another are rejected here.
                if (data.Select(i => i.Length).Distinct().Count() != 1)
                {
                    this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Inputs are not of equal length and/or not properly grafted");
                    return;
                }

                var complist = new List<ComponentInputGoo>();
                // One ComponentInputGoo is made per branch index, so the output list length equals
                // the shared branch count.
                for (var i = 0; i < data[0].Length; i++)
                {
                    var ci = new ComponentInput();
                    for (var j = 0; j < data.Length; j++)
                    {
                        // An empty branch adds nothing to this ComponentInput, and the other
                        // inputs still contribute.
                        var input = data[j][i];
                        if (input != null && input.Any())
                        {
                            // THIS IS SLOPPY AF BUT IT ALLOWS US TO USE RHINO/GH <-> TEKLA CONVERSIONS
                            // CHECKING THE FIRST INPUT ONLY
                            // IT NEEDS TO BE SORTED OUT BUT THIS SHOULD WORK IN ALL CURRENT CASES
                            // AND ONLY IN CASES THAT ADDITIONALLY WOULD THROW AN ERROR AS THEY
                            // ARE MIXED INPUT ON ONE BRANCH
                            input = input.Select(inp =>
                            {
                                // Control points are turned into Rhino points so they take the
                                // geometry path below, not the model-object path.
                                if (inp is GH_Goo<ModelObject> goo
                                    && goo.Value is ControlPoint controlPoint)
                                {
                                    return new GH_Point(controlPoint.Point.GetRhinoPoint());
                                }

                                return inp;
                            }).ToArray();

                            // ALL IS WELL, WE HANDLE CONVERSIONS AS APPROPRIATE
                            if (input[0] is GH_Goo<ModelObject>)
                            {
                                // The cast assumes every item on the branch is a model object, as
                                // judged from the first item only; a mixed branch throws here and
                                // the error ends up in the catch below.
                                var list = input.Select(g => ((GH_Goo<ModelObject>)g).Value).ToList();
                                if (list.Count == 1)
                                {
                                    // A single object and a list of objects go through different
                                    // ComponentInput calls.
                                    ci.AddInputObject(list[0]);
                                }
                                else if (list.Count > 1)
                                {
                                    ci.AddInputObjects(new System.Collections.ArrayList(list));
                                }
                            }
                            else if (input[0] is IGH_GeometricGoo geoms)
                            {
                                // Geometry on one branch is merged into one ordered list of
                                // boundary points. The point count then decides the input kind:
                                // one position, two positions, or a polygon.
                                var points = GeometryRhino2Tekla.GetMergedBoundaryPoints(input.Cast<IGH_GeometricGoo>(), false, 99);
                                if (points.Count == 1)
                                {
                                    ci.AddOneInputPosition(points[0]);
                                }
                                else if (points.Count == 2)
                                {
                                    ci.AddTwoInputPositions(points[0], points[1]);
                                }
                                else if (points.Count > 2)
                                {
                                    // Three or more points become a polygon input, in the order
                                    // they were merged.
                                    ci.AddInputPolygon(new Tekla.Structures.Model.Polygon
                                    { Points = new System.Collections.ArrayList(points.ToList()) });
                                }
                            }
                            else
                            {
                                // A null first item is reported apart from a wrong type, so the
                                // message can name an empty input node.
                                if (input[0] == null)
                                {
                                    this.AddRuntimeMessage(
                                        GH_RuntimeMessageLevel.Error,
                                        "Empty input detected in input node " + j);
                                }
                                else
                                {
                                    this.AddRuntimeMessage(
                                        GH_RuntimeMessageLevel.Error,
                                        "Unrecognized object of type " + input[0].TypeName +
                                        " detected in input node " + j);
                                }

                                // Any unusable branch aborts the whole solve, so no partial list
                                // is output.
                                return;
                            }
                        }
                    }

                    var goo = new ComponentInputGoo(ci);
                    complist.Add(goo);
                }

                // The output is only set when every branch was handled.
                dataAccess.SetDataList(ParamInfos.CustomComponentInput.Name, complist);
            }
            catch (Exception e)
            {
                // Exceptions, such as a failed cast on a mixed branch, become component errors
                // instead of escaping to Grasshopper.
                this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, e.Message);
            }
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        /// <param name="pManager">Parameter Manager</param>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGenericParameter(ParamInfos.ComponentInputInput.Name, ParamInfos.ComponentInputInput.NickName, ParamInfos.ComponentInputInput.Description, GH_ParamAccess.tree);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        /// <param name="pManager">Parameter Manager</param>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGenericParameter(ParamInfos.CustomComponentInput.Name, ParamInfos.CustomComponentInput.NickName, ParamInfos.CustomComponentInput.Description, GH_ParamAccess.list);
        }
    }
}
