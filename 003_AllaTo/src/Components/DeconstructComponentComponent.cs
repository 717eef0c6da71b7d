/*
 * Breaks each Tekla component-type object into outputs: names, descriptions, user attributes,
 * non-control-point children, input type labels and the input objects themselves. SolveInstance
 * casts every incoming object to BaseComponent and walks them in order. Each one gets branch
 * {iteration; i} in the attribute, children and input-type trees, and each of its inputs gets a
 * deeper branch {iteration; i; j}. Which kind of input is read depends on the first matching
 * runtime type: Component, Connection, CustomPart, Detail or Seam. The output indices saved during
 * registration are what SolveInstance later uses to write the trees.
 */
using System.Collections;
using System.Drawing;
using System.Linq;
using System.Collections.Generic;
using Grasshopper.Kernel;
using AllaTo.Properties;
using AllaTo.Tools;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using AllaTo.Catalog;
using AllaTo.Types;
using Rhino.Geometry;
using Tekla.Structures;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Attributes = AllaTo.Tools.Attributes;
using InputItem = Tekla.Structures.Model.InputItem;
using Point = Tekla.Structures.Geometry3d.Point;
using ControlPoint = Tekla.Structures.Model.ControlPoint;

namespace AllaTo.Components
{
    public class DeconstructComponentComponent : DeconstructModelObjectBaseComponent
    {
        protected override Bitmap Icon => Resources.DeconstructComponent;

        /// <summary>
        /// Indices returned by the output manager. The tree outputs are written by index, while the
        /// name and description lists are written by parameter name.
        /// </summary>
        private int _attributesOutputParamIndex;
        private int _childrenOutputParamIndex;
        private int _inputObjectsOutputParamIndex;
        private int _inputTypesOutputParamIndex;


        public DeconstructComponentComponent()
            : base(ParamInfos.DeconstructComponentComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Registered before base.RegisterInputParams, so the component input comes ahead of
            // any inputs the base class adds.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaComponent, typeof(BaseComponent));

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.ComponentItem.Name, ParamInfos.ComponentItem.NickName,
                ParamInfos.ComponentItem.Description, GH_ParamAccess.item);
            pManager.AddTextParameter(ParamInfos.ComponentDescritpion.Name, ParamInfos.ComponentDescritpion.NickName,
                ParamInfos.ComponentDescritpion.Description, GH_ParamAccess.item);
            _attributesOutputParamIndex = pManager.AddTextParameter(ParamInfos.ComponentAttributesOutput.Name,
                ParamInfos.ComponentAttributesOutput.NickName, ParamInfos.ComponentAttributesOutput.Description,
                GH_ParamAccess.list);

            _childrenOutputParamIndex = pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.ComponentChildren,
                GH_ParamAccess.list));
            _inputTypesOutputParamIndex = pManager.AddTextParameter(ParamInfos.ComponentInputTypes.Name,
                ParamInfos.ComponentInputTypes.NickName, ParamInfos.ComponentInputTypes.Description,
                GH_ParamAccess.list);
            _inputObjectsOutputParamIndex = pManager.AddGenericParameter(ParamInfos.ComponentInputObjects.Name,
                ParamInfos.ComponentInputObjects.NickName, ParamInfos.ComponentInputObjects.Description,
                GH_ParamAccess.list);

            // The base outputs are appended after the six outputs above, so these six keep their
            // positions.
            base.RegisterOutputParams(pManager);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            // Using DA.Iteration as the first path element keeps branches from separate solver
            // iterations apart, for example {0;3} and {1;3}.
            int solutionIndex = DA.Iteration;

            var components = objects.Cast<BaseComponent>().ToList();

            var names = components.Select(c => c.GetComponentString());
            var descriptions = components.Select(c => c.GetComponentDescription());

            var attributes = new GH_Structure<GH_String>();
            var childrenList = new GH_Structure<TeklaModelObjectGoo>();
            var inputTypes = new GH_Structure<GH_String>();
            var inputObjs = new GH_Structure<IGH_Goo>();

            for (int i = 0; i < components.Count; i++)
            {
                var c = components[i];
                var hashtable = new Hashtable();
                // Fills the hashtable with every user property of the component. Attributes.Parse
                // turns it into the attribute set that is printed at the end of the loop body,
                // after the branch code below may have added keys to it.
                c.GetAllUserProperties(ref hashtable);

                var a = Tools.Attributes.Parse(hashtable);

                // Children and component information
                var children = new List<ModelObject>();
                var enumerator = c.GetChildren();
                // Null entries from the enumerator are dropped, so the children list holds only
                // real model objects.
                while (enumerator.MoveNext())
                {
                    if (enumerator.Current != null)
                        children.Add(enumerator.Current);
                }

                // Control points are excluded from the Children output. They still take part in
                // the loop above.
                var filtered = children.Where(child => !(child is ControlPoint));

                childrenList.AppendRange(filtered.Select(child => new TeklaModelObjectGoo(child)),
                    new GH_Path(solutionIndex, i));

                // Only the first matching type is handled. A component that matches none of them
                // still gets its attributes and children, but adds nothing to the input type or
                // input object trees.
                if (c is Component)
                {
                    //get all selections for input items and display them
                    var input = (c as Component).GetComponentInput();
                    // j is both the index of the input item and the last path element of its
                    // objects. The k-th type label in branch {s;i} therefore pairs with object
                    // branch {s;i;k}. Example: the third input item of component 2 in iteration 0
                    // has its label as the third item of {0;2} and its objects in {0;2;2}.
                    int j = 0;
                    foreach (InputItem item in input)
                    {
                        var type = item.GetInputType();
                        inputTypes.Append(new GH_String(type.ToTitleCase()), new GH_Path(solutionIndex, i));
                        var data = item.GetData();

                        // A single datum is wrapped in a one-element ArrayList, so both single and
                        // multiple selections go through the same conversion.
                        var arrayList = data is ArrayList ? data as ArrayList : new ArrayList { data };

                        inputObjs.AppendRange(arrayList.ToArray().Select(d =>
                        {
                            // Model objects become TeklaModelObjectGoo and Tekla points become
                            // Rhino-based GH_Point. Anything else is passed through inside a
                            // GH_ObjectWrapper.
                            return d is ModelObject
                                ? (IGH_Goo)new TeklaModelObjectGoo(d as ModelObject)
                                : d is Tekla.Structures.Geometry3d.Point
                                    ? (IGH_Goo)new GH_Point((d as Tekla.Structures.Geometry3d.Point).GetRhinoPoint())
                                    : new GH_ObjectWrapper(d);
                        }), new GH_Path(solutionIndex, i, j));

                        j++;
                    }
                }
                else if (c is Connection)
                {
                    var connection = (c as Connection);
                    
                    //Add primary 
                    inputTypes.Append(new GH_String(ParamInfos.MainPart.Name), new GH_Path(solutionIndex, i));
                    // The primary object goes in sub-branch 0 and the secondary objects in
                    // sub-branch 1, in the same order as the two labels appended to {s;i}.
                    inputObjs.Append(new TeklaModelObjectGoo(connection.GetPrimaryObject()), new GH_Path(solutionIndex, i, 0));
                        
                    //Add secondary
                    inputTypes.Append(new GH_String(ParamInfos.SecondaryPartOrParts.Name), new GH_Path(solutionIndex, i));
                    inputObjs.AppendRange(connection.GetSecondaryObjects().ToArray().Cast<ModelObject>().Select(m=> new TeklaModelObjectGoo(m)), new GH_Path(solutionIndex, i, 1)); //These are the "Secondary Objects This connection is attached to"
                    
                    // The position type goes into the attribute output as an integer. A
                    // non-default value also adds an extra label to the input types, which has no
                    // matching object branch.
                    a["position_type"] = (int)connection.PositionType;
                    if (connection.PositionType != default(PositionTypeEnum))
                        inputTypes.Append(new GH_String("Non-default attribute: position_type " + (int)connection.PositionType),
                            new GH_Path(solutionIndex, i));


                }
                else if (c is CustomPart)
                {
                    var part = c as CustomPart;

                    inputTypes.Append(new GH_String(ParamInfos.InputPointOrLine.Name), new GH_Path(solutionIndex, i));

                    Point startPosition = null;
                    Point endPosition = null;

                    // The start and end positions come back through the ref arguments and are
                    // written as two points into the single sub-branch 0.
                    part.GetStartAndEndPositions(ref startPosition, ref endPosition);

                    inputObjs.AppendRange(new[]
                    {
                        new GH_Point(startPosition.GetRhinoPoint()),
                        new GH_Point(endPosition.GetRhinoPoint())
                    }, new GH_Path(solutionIndex, i, 0));
                }
                else if (c is Detail)
                {
                    var detail = (c as Detail);

                    //Add primary
                    inputTypes.Append(new GH_String(ParamInfos.MainPart.Name), new GH_Path(solutionIndex, i));
                    inputObjs.Append(new TeklaModelObjectGoo(detail.GetPrimaryObject()),
                        new GH_Path(solutionIndex, i, 0));

                    //Add input point
                    inputTypes.Append(new GH_String(ParamInfos.InputPoint.Name), new GH_Path(solutionIndex, i));
                    inputObjs.Append(new GH_Point(detail.GetReferencePoint().GetRhinoPoint()),
                        new GH_Path(solutionIndex, i, 1));


                    // Both enum values go into the attribute output, but only a non-default detail
                    // type produces an extra input-type label.
                    a["detail_type"] = (int)detail.DetailType;
                    a["position_type"] = (int)detail.PositionType;

                    if (detail.DetailType != default(DetailTypeEnum))
                        inputTypes.Append(new GH_String("Non-default attribute: detail_type " + (int)detail.DetailType),
                            new GH_Path(solutionIndex, i));

                }
                else if (c is Seam)
                {
                    var seam = (c as Seam);

                    //Add primary
                    inputTypes.Append(new GH_String(ParamInfos.MainPart.Name), new GH_Path(solutionIndex, i));
                    inputObjs.Append(new TeklaModelObjectGoo(seam.GetPrimaryObject()),
                        new GH_Path(solutionIndex, i, 0));

                    //Add secondary
                    inputTypes.Append(new GH_String(ParamInfos.SecondaryPartOrParts.Name), new GH_Path(solutionIndex, i));
                    inputObjs.AppendRange(seam.GetSecondaryObjects().ToArray().Cast<ModelObject>().Select(m=> new TeklaModelObjectGoo(m)), new GH_Path(solutionIndex, i, 1)); //These are the "Secondary Objects This connection is attached to"

                    //Add n input points
                    inputTypes.Append(new GH_String(ParamInfos.InputNPoints.Name), new GH_Path(solutionIndex, i));
                    // The polygon points are read as Tekla points, converted to Rhino points and
                    // placed in sub-branch 2, after the primary (0) and secondary (1) branches.
                    inputObjs.AppendRange(seam.GetInputPolygon().Points.ToArray().Select(p=>new GH_Point((p as Point).GetRhinoPoint())), new GH_Path(solutionIndex, i, 2));
                }

                // Written after the type-specific branch so that any keys added there appear in
                // the attribute text.
                attributes.Append(new GH_String(a.ToString(true)), new GH_Path(solutionIndex, i));
            }

            DA.SetDataList(ParamInfos.ComponentItem.Name, names);
            DA.SetDataList(ParamInfos.ComponentDescritpion.Name, descriptions);
            DA.SetDataTree(_attributesOutputParamIndex, attributes);
            DA.SetDataTree(_childrenOutputParamIndex, childrenList);
            DA.SetDataTree(_inputTypesOutputParamIndex, inputTypes);
            DA.SetDataTree(_inputObjectsOutputParamIndex, inputObjs);
        }
    }
}
