using Grasshopper;
using Grasshopper.GUI;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Special;
using Grasshopper.Kernel.Types;
using AllaTo.Components;
using AllaTo.Properties;
using AllaTo.Tools;
using AllaTo.Types;
using Rhino;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace AllaTo
{
    public class GrasshopperUIModifier : GH_AssemblyPriority
    {
        public static readonly string TeklaMenuText = "Tekla(QQ群:1000001汉化)v1.11";
        public static ToolStripItem TeklaMenu { get; private set; }

        public override GH_LoadingInstruction PriorityLoad()
        {
            try
            {
                Instances.ComponentServer.AddCategoryIcon(VersionSpecificConstants.TabHeading, (new Icon(Resources.TeklaStructuresIcon, new Size(16, 16)).ToBitmap()));
                Instances.ComponentServer.AddCategoryShortName(VersionSpecificConstants.TabHeading, "Tekla");
                Instances.ComponentServer.AddCategorySymbolName(VersionSpecificConstants.TabHeading, 'T');
                System.Threading.Tasks.Task.Run(() =>
                {
                    AddTeklaMenu();
                });
            }
            catch (Exception)
            {
            }
            return GH_LoadingInstruction.Proceed;
        }

        private void AddTeklaMenu()
        {
            var editor = Instances.DocumentEditor;
            while (editor == null || !editor.IsHandleCreated)
            {
                System.Threading.Thread.Sleep(100);
                editor = Instances.DocumentEditor;
            }
            ToolStripItem tsmi = GetTeklaMenu();
            editor.Invoke(new Action(() =>
            {
                foreach (var item in editor.MainMenuStrip.Items.Cast<object>().Where(o => o is ToolStripItem && (o as ToolStripItem).Text == TeklaMenuText).ToList())
                {
                    editor.MainMenuStrip.Items.Remove(item as ToolStripItem);
                }
                editor.MainMenuStrip.Items.Add(tsmi);
            }));
        }

        internal static ToolStripItem GetTeklaMenu()
        {
            TeklaMenu = new ToolStripMenuItem(TeklaMenuText, null, GetTeklaMenuItems());
            return TeklaMenu;
        }

        internal static void SetTeklaMenuText(string text)
        {
            System.Threading.Tasks.Task.Run(() =>
            {
                if (Instances.DocumentEditor.InvokeRequired)
                {
                    Instances.DocumentEditor.Invoke(new Action(() =>
                    {
                        TeklaMenu.Text = text;
                    }));
                }
                else
                {
                    TeklaMenu.Text = text;
                }
            });
        }

        internal static void RestoreTeklaMenuText()
        {
            SetTeklaMenuText(TeklaMenuText);
        }

        internal static ToolStripItem[] GetTeklaMenuItems()
        {
            List<ToolStripItem> list = new List<ToolStripItem>();
            ToolStripItem tsmi = new ToolStripMenuItem(ParamInfos.EnableAllTeklaComponents.Name, null, EnableMenuItem_Clicked)
            {
                ToolTipText = ParamInfos.EnableAllTeklaComponents.Description
            };
            list.Add(tsmi);
            tsmi = new ToolStripMenuItem(ParamInfos.DisableAllTeklaComponents.Name, null, DisableMenuItem_Clicked)
            {
                ToolTipText = ParamInfos.DisableAllTeklaComponents.Description
            };
            list.Add(tsmi);
            tsmi = new ToolStripMenuItem(ParamInfos.DisableAllTeklaObjectCreatingComponents.Name, null, DisableObjectCreatorsMenuItem_Clicked)
            {
                ToolTipText = ParamInfos.DisableAllTeklaObjectCreatingComponents.Description
            };
            list.Add(tsmi);
            list.Add(new ToolStripSeparator());
            tsmi = new ToolStripMenuItem(ParamInfos.RecomputeTeklaComponents.Name, null, RecomputeMenuItem_Clicked)
            {
                ToolTipText = ParamInfos.RecomputeTeklaComponents.Description
            };
            list.Add(tsmi);
            list.Add(new ToolStripSeparator());
            tsmi = new ToolStripMenuItem(ParamInfos.SelectAllTeklaObjects.Name, null, SelectObjectsMenuItem_Clicked)
            {
                ToolTipText = ParamInfos.SelectAllTeklaObjects.Description
            };
            list.Add(tsmi);
            tsmi = new ToolStripMenuItem(ParamInfos.DeleteAllTeklaObjects.Name, null, DeleteObjectsMenuItem_Clicked)
            {
                ToolTipText = ParamInfos.DeleteAllTeklaObjects.Description
            };
            list.Add(tsmi);
            tsmi = new ToolStripMenuItem(ParamInfos.BakeAllToTekla.Name, null, BakeMenuItem_Clicked)
            {
                ToolTipText = ParamInfos.BakeAllToTekla.Description
            };
            list.Add(tsmi);
            list.Add(new ToolStripSeparator());
            tsmi = new ToolStripMenuItem(ParamInfos.DeleteUnusedShapes.Name, null, DeleteUnusedShapesMenuItem_Clicked)
            {
                ToolTipText = ParamInfos.DeleteUnusedShapes.Description
            };
            list.Add(tsmi);
            list.Add(new ToolStripSeparator());
            tsmi = new ToolStripMenuItem(ParamInfos.DefaultAttributeValues.Name, null, DefaultAttributeValues_Clicked)
            {
                ToolTipText = ParamInfos.DefaultAttributeValues.Description
            };
            list.Add(tsmi);
            list.Add(new ToolStripSeparator());
            tsmi = new ToolStripMenuItem(ParamInfos.ViewHelp.Name, null, ViewHelpItem_Clicked)
            {
                ToolTipText = ParamInfos.ViewHelp.Description
            };
            list.Add(tsmi);
            tsmi = new ToolStripMenuItem("Tekla 版本" + RallaDexInfo.TSVersion, (new Icon(Resources.TeklaStructuresIcon, new Size(24, 24)).ToBitmap())) { ToolTipText = "连接到 Tekla Structures " + RallaDexInfo.TSVersion + ". 要连接另一个Tekla版本，您需要安装相应的链接版本。", Enabled = false };
            list.Add(tsmi);
            return list.ToArray();
        }

        private static void ViewHelpItem_Clicked(object sender, EventArgs e)
        {
            System.Diagnostics.Process.Start(RallaDexInfo.HelpUrl);
        }

        private static void DisableOnOpeningMenuItem_Clicked(object sender, EventArgs e)
        {
            foreach (var component in GetAllTeklaComponents().Where(c => !(c is TeklaLinkControlComponent)))
            {
                component.Locked = true;
            }
            Instances.InvalidateCanvas();
        }

        private static void EnableMenuItem_Clicked(object sender, EventArgs e)
        {
            foreach (var component in GetAllTeklaComponents())
            {
                component.Locked = false;
            }
            GetDocument().NewSolution(false);
        }

        private static void DisableMenuItem_Clicked(object sender, EventArgs e)
        {
            foreach (var component in GetAllTeklaComponents().Where(c => !(c is TeklaLinkControlComponent)))
            {
                component.Locked = true;
            }
            Instances.InvalidateCanvas();
        }

        private static void DisableObjectCreatorsMenuItem_Clicked(object sender, EventArgs e)
        {
            foreach (var component in GetAllComponentsOfType(typeof(CreateModelObjectComponent), typeof(CreateProfileComponent), typeof(CreateShapeComponent)))
            {
                component.Locked = true;
            }
            Instances.InvalidateCanvas();
        }

        private static void RecomputeMenuItem_Clicked(object sender, EventArgs e)
        {
            foreach (var component in GetAllComponents().Where(c => !c.Locked))
            {
                if (component is CreateModelObjectComponent)
                {
                    if (!(component as CreateModelObjectComponent).DeleteOnInputModifications)
                    {
                        (component as CreateModelObjectComponent).ClearObjectCache();
                    }
                    component.ExpireSolution(false);
                }
                else if (component is DeconstructModelObjectBaseComponent)
                {
                    (component as DeconstructModelObjectBaseComponent).RefreshModelObjectInput();
                    component.ExpireSolution(false);
                }
                else if (component is TeklaModelObjectParam)
                {
                    (component as TeklaModelObjectParam).RefreshModelObjects();
                    component.ExpireSolution(false);
                }
            }
            GetDocument().NewSolution(false);
        }

        private static void SelectObjectsMenuItem_Clicked(object sender, EventArgs e)
        {
            var ids = new ArrayList();
            foreach (var component in GetAllComponentsOfType<CreateModelObjectComponent>())
            {
                ids.AddRange(component.GetObjects());
            }

            ModelInteractor.HighlightAsync(ids);
        }

        private static void BakeMenuItem_Clicked(object sender, EventArgs e)
        {
            foreach (var component in GetAllComponentsOfType<CreateModelObjectComponent>())
            {
                component.BakeToTekla();
            }
        }

        private static void DeleteObjectsMenuItem_Clicked(object sender, EventArgs e)
        {
            foreach (var component in GetAllComponentsOfType<CreateModelObjectComponent>())
            {
                component.DeleteObjects(true, false);
            }
        }

        private static void DeleteUnusedShapesMenuItem_Clicked(object sender, EventArgs e)
        {
            System.Threading.Tasks.Task.Run(() =>
            {
                lock (Locks.ShapeCatalogLock)
                {
                    GH_DocumentEditor editor = Instances.DocumentEditor;
                    editor.Invoke(new Action(() => { editor.SetStatusBarEvent(new GH_RuntimeMessage("Finding unused shapes...")); }));
                    Dictionary<string, Tekla.Structures.Catalogs.ShapeItem> shapesToDelete = new Dictionary<string, Tekla.Structures.Catalogs.ShapeItem>();
                    var shapes = new Tekla.Structures.Catalogs.CatalogHandler().GetShapeItems();
                    while (shapes.MoveNext())
                    {
                        if (shapes.Current.Name.StartsWith("_"))
                        {
                            shapesToDelete.Add(shapes.Current.Name, shapes.Current);
                        }
                    }
                    var shapesInModel = new Tekla.Structures.Model.Model().GetModelObjectSelector().GetAllObjectsWithType(Tekla.Structures.Model.ModelObject.ModelObjectEnum.BREP);
                    foreach (Tekla.Structures.Model.Part part in shapesInModel)
                    {
                        shapesToDelete.Remove(part.Profile.ProfileString);
                    }


                    // status bar
                    int i = 1;
                    int tot = shapesToDelete.Values.Count;
                    foreach (var shape in shapesToDelete.Values)
                    {
                        editor.Invoke(new Action(() => { editor.SetStatusBarEvent(new GH_RuntimeMessage("Deleting shape " + i + " of " + tot)); }));
                        shape.Delete();
                        i++;
                    }
                    editor.Invoke(new Action(() => { editor.SetStatusBarEvent(new GH_RuntimeMessage("Deleted " + tot + " unused shapes from the Shape Catalog")); }));
                }
            });
        }

        private static void DefaultAttributeValues_Clicked(object sender, EventArgs e)
        {
            try
            {
                if (!System.IO.File.Exists(DefaultAttributes.DefaultAttributesFilePath))
                {
                    if (!DefaultAttributes.WriteAttributes(null))
                    {
                        System.Windows.Forms.MessageBox.Show("The default attributes file \"" + DefaultAttributes.DefaultAttributesFilePath + "\" can't be created.");
                        return;
                    }
                }
                System.Diagnostics.Process.Start(DefaultAttributes.DefaultAttributesFilePath);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Exception when opening the default attributes file \"" + DefaultAttributes.DefaultAttributesFilePath + "\".\n\n" + ex.Message);
            }
        }

        #region Utility methods
        private static GH_Document GetDocument()
        {
            return Instances.ActiveCanvas.Document;
        }

        private static IEnumerable<IGH_ActiveObject> GetAllComponents()
        {
            var doc = GetDocument();
            return doc.ActiveObjects();
        }

        private static IEnumerable<IGH_ActiveObject> GetAllTeklaComponents()
        {
            return GetDocument().ActiveObjects().Where(c => c is TeklaComponentBase || c.GetType().IsAssignableFromGeneric(typeof(TeklaParamBase<>)));
        }

        private static IEnumerable<T> GetAllComponentsOfType<T>()
        {

            return GetDocument().Objects.Where(o => o is T).Cast<T>();
        }

        private static IEnumerable<IGH_ActiveObject> GetAllComponentsOfType(params Type[] types)
        {
            return GetDocument().ActiveObjects().Where(o => types.Any(t => t.IsAssignableFrom(o.GetType())));
        }
        #endregion
    }
    public class AutoScripter : GH_AssemblyPriority
    {
        public override GH_LoadingInstruction PriorityLoad()
        {
            
            return GH_LoadingInstruction.Proceed;
        }
        void Events_ModelObjectChanged(List<Tekla.Structures.Model.ChangeData> Changes)
        {
            foreach(var c in Changes)
            {
                if(c.Type == Tekla.Structures.Model.ChangeData.ChangeTypeEnum.OBJECT_INSERT && c.Object is Tekla.Structures.Model.Beam)
                {
                    var modelObject = c.Object as Tekla.Structures.Model.Beam;
                    modelObject.Select();
                    var comp = new CreateSteelBeam2PtComponent();
                    comp.CreateAttributes();
                    var sParam = comp.Params.Input[comp.Params.IndexOfInputParam(ParamInfos.StartPoint.Name)];
                    var eParam = comp.Params.Input[comp.Params.IndexOfInputParam(ParamInfos.EndPoint.Name)];
                    var newPt = new Param_Point();
                    newPt.CreateAttributes();
                    newPt.SetPersistentData(Tools.GeometryHelper.GetRhinoPoint(modelObject.StartPoint));
                    newPt.Attributes.Pivot = new System.Drawing.PointF(comp.Attributes.DocObject.Attributes.Bounds.Left - newPt.Attributes.Bounds.Width - 30, sParam.Attributes.Bounds.Y);
                    Instances.ActiveCanvas.Document.AddObject(comp,false);
                    Instances.ActiveCanvas.Document.AddObject(newPt,false);
                    comp.Params.Input[comp.Params.IndexOfInputParam(ParamInfos.StartPoint.Name)].AddSource(newPt);
                    
                }
                Instances.InvalidateCanvas();
            }
        }
    }
    public class Tracking : GH_AssemblyPriority
    {

        public override GH_LoadingInstruction PriorityLoad()
        {
            RhinoApp.Closing += RhinoApp_Closing;
            
            return GH_LoadingInstruction.Proceed;
        }

        private void RhinoApp_Closing(object sender, EventArgs e)
        {
        }
    }

    public class TeklaConfigurationChecker : GH_AssemblyPriority
    {

        public override GH_LoadingInstruction PriorityLoad()
        {
            

            return GH_LoadingInstruction.Proceed;
        }
        private void RhinoApp_Closing(object sender, EventArgs e)
        {
            
        }
    }
    public class RallaDexInfo : GH_AssemblyInfo
    {
        public static string LinkVersion { get; private set; }
        public static string TSVersion { get; private set; }
        public static string HelpUrl { get; private set; }

        static RallaDexInfo()
        {
            var linkAssembly = typeof(RallaDexInfo).Assembly;
            var linkVersion = linkAssembly.GetName().Version;
            var tsVersion = linkAssembly.GetReferencedAssemblies().First(a => a.Name == "Tekla.Structures.Model").Version;

            LinkVersion = linkVersion.Minor + "." + linkVersion.Build;
            TSVersion = tsVersion.Major > 21 ? tsVersion.Major + (tsVersion.Minor == 0 ? "" : "i") : tsVersion.Major + "." + tsVersion.Minor;
            HelpUrl = "https://www.help.example/?thread-39.htm";

            AssemblyId = new Guid("1986a658-f3fb-48c1-a4e4-a6c5a61e0361");
        }

        public static Guid AssemblyId { get; private set; }
        public override Guid Id => AssemblyId;

        public override string Name => "RallaDex " + TSVersion + "." + LinkVersion;

        public override string Version => TSVersion + "." + LinkVersion;

        public override Bitmap Icon => (new Icon(Resources.TeklaStructuresIcon, new Size(24, 24))).ToBitmap();

        public override string Description => "Components to link to Tekla Structures";

        public override string AuthorName => "Brimeto Solutions Corporation";

        public override string AuthorContact => "Engineering Segment/Alex Sample @ Brimeto Structures Division";
    }

}
