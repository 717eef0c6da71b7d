/*
 * Builds the input for creating a Tekla component, connection, custom part, detail or seam from a
 * catalog name and Grasshopper data. GetSolverInput reads the name, attribute files, attribute
 * strings, main parts, secondary parts, points and custom inputs. It converts them to Tekla
 * objects and picks a solver input class by the catalog item's type. Secondary parts and points
 * arrive either as flat lists or as trees and are reshaped into lists of groups. Attribute parsing
 * errors and unsupported item types stop the solution with an error message and a null result.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Point = Rhino.Geometry.Point;

namespace AllaTo.Components
{
    public class CreateComponentComponentExpanded : CreateModelObjectComponent
    {
        public CreateComponentComponentExpanded() : base(ParamInfos.CreateComponentComponentExpanded)
        {
            this.DeleteOnInputModifications = true;
            this.DeleteOnInputModificationsVisible = true;
        }

        /// <summary>
        /// GetSolverInput reads each parameter by its name, so these names must stay distinct; the
        /// base class registers its shared inputs after these.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.ComponentItem.Name, ParamInfos.ComponentItem.NickName, ParamInfos.ComponentItem.Description);
            pManager.AddTextParameter(ParamInfos.AttributeFile.Name, ParamInfos.AttributeFile.NickName, ParamInfos.AttributeFile.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager.AddTextParameter(ParamInfos.ComponentAttributes.Name, ParamInfos.ComponentAttributes.NickName, ParamInfos.ComponentAttributes.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            // Flatten merges every branch of an incoming tree into one list, so main parts are
            // read as a single list whatever the input structure.
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.MainPart, GH_ParamAccess.list, typeof(Part)));
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager[pManager.ParamCount - 1].DataMapping = GH_DataMapping.Flatten;

            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.SecondaryPart, GH_ParamAccess.list, typeof(Part)));
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager[pManager.ParamCount - 1].DataMapping = GH_DataMapping.Flatten;

            // Tree access keeps the branches, because each branch can become one group of
            // secondary parts.
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.SecondaryParts, GH_ParamAccess.tree, typeof(Part)));
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddPointParameter(ParamInfos.InputPoint.Name, ParamInfos.InputPoint.NickName, ParamInfos.InputPoint.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager[pManager.ParamCount - 1].DataMapping = GH_DataMapping.Flatten;

            pManager.AddPointParameter(ParamInfos.InputNPoints.Name, ParamInfos.InputNPoints.NickName, ParamInfos.InputNPoints.Description, GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddParameter(new ComponentInputParam(ParamInfos.CustomComponentInput, GH_ParamAccess.list));
            pManager[pManager.ParamCount - 1].Optional = true;

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            this.RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaComponent);
            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            SolverInputs ret = new SolverInputs(false, false);
            string name = null;
            // Without a component name no catalog item can be resolved, so the method returns
            // null.
            if (!DA.GetData(ParamInfos.ComponentItem.Name, ref name))
            {
                ret.EmptyInputs = true;
                return null;
            }

            List<string> attributeFiles = new List<string>();
            DA.GetDataList(ParamInfos.AttributeFile.Name, attributeFiles);

            List<Attributes> attributes = new List<Attributes>();
            var attrStrings = new List<string>();
            // Each string is parsed with throwException set, so the first malformed entry aborts
            // the whole solution rather than being skipped: an error is shown, BadInputs is set
            // and null is returned.
            if (DA.GetDataList<string>(ParamInfos.ComponentAttributes.Name, attrStrings))
            {
                try
                {
                    attrStrings.ForEach(a => attributes.Add(Tools.Attributes.Parse(a, throwException: true)));
                }
                catch (Exception ex)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Attributes parsing error: " + ex.Message);
                    ret.BadInputs = true;
                    return null;
                }
            }

            var mainParts = new List<GH_Goo<ModelObject>>();
            DA.GetDataList(ParamInfos.MainPart.Name, mainParts);

            var secondaryPart = new List<GH_Goo<ModelObject>>();
            DA.GetDataList(ParamInfos.SecondaryPart.Name, secondaryPart);

            GH_Structure<GH_Goo<ModelObject>> secondaryParts;
            DA.GetDataTree(ParamInfos.SecondaryParts.Name, out secondaryParts);

            List<GH_Point> inputPoints = new List<GH_Point>();
            DA.GetDataList(ParamInfos.InputPoint.Name, inputPoints);

            GH_Structure<GH_Point> inputNPoints;
            DA.GetDataTree(ParamInfos.InputNPoints.Name, out inputNPoints);

            var componentInputs = new List<GH_Goo<ComponentInput>>();
            DA.GetDataList(ParamInfos.CustomComponentInput.Name, componentInputs);

            // The catalog item found for the name supplies Type, which decides the solver input
            // class in the switch below.
            var item = AllaTo.Catalog.ComponentHelper.GetComponentItem(name);
            var teklaMainParts = mainParts.Select(b => b.Value).ToList();
            List<List<ModelObject>> teklaSecondaryParts;
            // A non-empty flat list wins: parts A and B give the groups [[A],[B]]. Otherwise, a
            // tree with one branch [A,B,C] and more than one main part is split into
            // [[A],[B],[C]], one part per group. With a single main part, or with several branches
            // such as {0}:[A,B] and {1}:[C], each branch stays one group, giving [[A,B,C]] or
            // [[A,B],[C]].
            if (secondaryPart.Any())
                teklaSecondaryParts = secondaryPart.Select(o => new List<ModelObject>()
                {
                    o.Value
                }).ToList();
            else if (secondaryParts.Branches.Count == 1 && teklaMainParts.Count > 1)//to avoid nested lists...
                teklaSecondaryParts = secondaryParts.Branches[0].Select(o => new List<ModelObject>()
                {
                    o.Value
                }).ToList();
            else teklaSecondaryParts = secondaryParts.Branches.Select(b => b.Select(o => o.Value).ToList()).ToList();

            List<List<Tekla.Structures.Geometry3d.Point>> teklaPoints;
            // Points follow the same priority and grouping as the secondary parts, with each Rhino
            // point converted by GeometryHelper.GetTeklaPoint; points p and q from the flat list
            // give [[p],[q]].
            if (inputPoints.Any())
                teklaPoints = inputPoints.Select(p => new List<Tekla.Structures.Geometry3d.Point>()
                {
                    GeometryHelper.GetTeklaPoint(p.Value)
                }).ToList();
            else if (inputNPoints.Branches.Count == 1 && teklaMainParts.Count > 1)
                teklaPoints = inputNPoints.Branches[0].Select(p => new List<Tekla.Structures.Geometry3d.Point>()
                {
                    GeometryHelper.GetTeklaPoint(p.Value)
                }).ToList();
            else
                teklaPoints = inputNPoints.Branches.Select(b => b.Select(p => GeometryHelper.GetTeklaPoint(p.Value))
                    .ToList()).ToList();

            var teklaComponentInputs = componentInputs.Select(b => (b as GH_Goo<ComponentInput>).Value).ToList();

            IBaseComponentSolverInput solverInput = null;
            // Each supported type gets its own solver input class; any other type reports an error
            // and returns null before the shared properties are set.
            switch (item.Type)
            {
                case ComponentItem.ComponentTypeEnum.COMPONENT:
                    solverInput = new ComponentSolverInput()
                    {
                    };
                    break;
                case ComponentItem.ComponentTypeEnum.CONNECTION:
                    solverInput = new ConnectionSolverInput()
                    {
                    };
                    break;
                case ComponentItem.ComponentTypeEnum.CUSTOM_PART:
                    solverInput = new CustomPartSolverInput()
                    {
                    };
                    break;
                case ComponentItem.ComponentTypeEnum.DETAIL:
                    solverInput = new DetailSolverInput()
                    {
                    };
                    break;
                case ComponentItem.ComponentTypeEnum.SEAM:
                    solverInput = new SeamSolverInput()
                    {
                    };
                    break;
                default:
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"ComponentItem type not supported: {item.Type}");
                    return null;
            }

            // All properties are set through the shared interface, so every solver input class
            // receives the same converted data.
            solverInput.Item = item;
            solverInput.AttributeFiles = attributeFiles;
            solverInput.Attributes = attributes;
            solverInput.MainObjects = teklaMainParts;
            solverInput.SecondaryObjectGroups = teklaSecondaryParts;
            solverInput.PointGroups = teklaPoints;
            solverInput.ComponentInputs = teklaComponentInputs;

            // Each call adds exactly one solver input to ret.
            ret.Add(solverInput);
            return ret;
        }

        /// <summary>
        /// Hidden keeps the component off the toolbar while existing definitions can still use it.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.hidden;
        protected override Bitmap Icon => Properties.Resources.IconOld;
    }
}
