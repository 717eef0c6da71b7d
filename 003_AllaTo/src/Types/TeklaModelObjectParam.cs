/*
 * Grasshopper parameter holding references to Tekla model objects, optionally limited to a set of
 * allowed types. Objects come from picking in Tekla or from saved files, are checked against the
 * allowed types when data is collected, are selected in Tekla the first time they appear, and are
 * drawn in Rhino viewports. The file stores references as type/GUID strings together with the
 * model name. Read turns them back into identifiers only when the same model is open. Messages
 * from Read and picking are queued and shown at the next data collection.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using Rhino.Geometry;
using Rhino.Display;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Tekla.Structures.Model;
using Tekla.Structures.Model.UI;
using Point = Tekla.Structures.Geometry3d.Point;
using ControlPoint = Tekla.Structures.Model.ControlPoint;

namespace AllaTo.Types
{
	public class TeklaModelObjectParam : TeklaParamBase<ModelObject>, IGH_PreviewObject
	{
		/// <summary>
		/// Null means any ModelObject is accepted. Otherwise an object must be assignable to at
		/// least one entry, and only the first entry gives TypeName.
		/// </summary>
		private IEnumerable<Type> _types;
		public PreviewStyleEnum PreviewStyle { get; set; }
		#region Persistency
		/// <summary>
		/// Infos written by the last Write, or kept from Read when the model differed. They are
		/// reused whenever a current reference has an invalid identifier.
		/// </summary>
		private List<MOInfo> _savedObjects = new List<MOInfo>();
		/// <summary>
		/// Model name that goes with _savedObjects. Read compares it with the open model.
		/// </summary>
		private string _savedModelID;
		/// <summary>
		/// Only when true does the context menu offer the update item.
		/// </summary>
		protected bool _isFloatingParam;
		#endregion
		#region DynamicParam
		/// <summary>
		/// Objects already handled by OnVolatileDataCollected, so each one is selected in Tekla
		/// only on its first appearance until RefreshModelObjects clears the set.
		/// </summary>
		private readonly HashSet<ModelObject> _knownObjects = new HashSet<ModelObject>();
		#endregion
		#region RuntimeMessaging
		/// <summary>
		/// Filled by Read and the prompt methods, then flushed and cleared by
		/// OnVolatileDataCollected.
		/// </summary>
		private List<RuntimeMessage> _promptMessages = new List<RuntimeMessage>();
		#endregion
		public TeklaModelObjectParam(GH_InstanceDescription tag, params Type[] types) : base(tag)
		{
			// An empty type list is stored as null, meaning no type restriction.
			if (types.Any())
			{
				_types = types;
			}
			else
			{
				_types = null;
			}
			PreviewStyle = PreviewStyleEnum.Lines;
		}
		public TeklaModelObjectParam(GH_InstanceDescription tag, GH_ParamAccess access, params Type[] types) : this(tag, types)
		{
			Access = access;
		}

		public override void CreateAttributes()
		{
			m_attributes = new TeklaModelObjectParamAttributes(this);
		}
		public override void AppendAdditionalMenuItems(System.Windows.Forms.ToolStripDropDown menu)
		{
			base.AppendAdditionalMenuItems(menu);
			if (_isFloatingParam)
			{
				Menu_AppendSeparator(menu);
				var item = Menu_AppendItem(menu, ParamInfos.UpdateParameter.Name, UpdateParameterMenuItem_Clicked);
				item.ToolTipText = ParamInfos.UpdateParameter.Description;
			}
		}
		private void UpdateParameterMenuItem_Clicked(object sender, EventArgs e)
		{
			RefreshModelObjects();
		}

		protected override GH_Goo<ModelObject> InstantiateT()
		{
			return new TeklaModelObjectGoo();
		}
		public override string TypeName
		{
			get
			{
				if (_types != null)
					return _types.First().ToShortString();
				else
					return (typeof(ModelObject)).ToShortString();
			}
		}

		protected override void OnVolatileDataCollected()
		{
			//first output all runtime messages that were generated while updating the volatile data
			if (_promptMessages.Any())
			{
				foreach (var message in _promptMessages)
				{
					AddRuntimeMessage(message.Level, message.Message);
				}
				_promptMessages.Clear();
			}

			//graphical interaction with referenced objects
			foreach (var branch in m_data.Branches)
			{
				for (int j = 0; j < branch.Count; j++)
				{
					GH_Goo<ModelObject> goo = branch[j];
					if (goo != null)
					{
						ModelObject mo = goo.Value;
						var oType = mo.GetType();
						// Allowed objects go on to the selection step. A disallowed one gets an
						// error and is replaced by null in place, so the branch keeps its length.
						if (_types == null || _types.Any(t => t.IsAssignableFrom(oType)))
						{
							// HashSet.Add is false for an object already known, so the selection
							// below runs once per object.
							if (_knownObjects.Add(mo))
							{
								//when a new model object is referenced, make it selected
								if (mo.Identifier.IsValid())
								{
									mo.Select();
								}
							}
						}
						else
						{
							AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"Object of type {goo.TypeName} could not be converted to {TypeName}");
							branch[j] = null;
						}
					}
				}
			}
		}

		public void RefreshModelObjects()
		{
			// Emptying the set makes every object count as new in the next solution, so all of
			// them are selected again.
			_knownObjects.Clear();
			ExpireSolution(true);
		}
		public virtual IEnumerable<ModelObject> GetReferencedModelObjects()
		{
			// AllData(true) skips null items, so items nulled in OnVolatileDataCollected are not
			// returned.
			return VolatileData.AllData(true).Select(d => ((GH_Goo<ModelObject>)d).Value);
		}

		public override bool Read(GH_IO.Serialization.GH_IReader reader)
		{
			bool b = base.Read(reader);
			// Without a Tekla connection, the persistent data from base.Read is kept and the
			// stored infos are not read.
			if (!ModelInteractor.IsConnected()) return b;
			try
			{
				// wrongModel is true only when a ModelID was stored and differs from the open
				// model's name. A file without ModelID counts as the same model.
				bool wrongModel = reader.TryGetString("ModelID", ref _savedModelID) && _savedModelID != ModelInteractor.Model.GetInfo().ModelName;

				// Persistent data is rebuilt from the stored GUIDs instead of what base.Read
				// restored.
				PersistentData.Clear();
				var mo = GetSavedObjects(reader, _savedObjects, wrongModel);
				SetPersistentData(mo.Select(b1 => new TeklaModelObjectGoo(b1)));
			}
			catch (Exception ex)
			{
				_promptMessages.Add(new RuntimeMessage(GH_RuntimeMessageLevel.Error, "Error reading saved object references. " + ex.Message));
			}
			return b;
		}
		/// <summary>
		/// Reads "ModelObjectInfos" at index 0, 1, 2, … until the first index is missing. For the
		/// wrong model no objects are returned and the infos stay in moInfos, so the next Write
		/// saves them unchanged.
		/// </summary>
		private List<ModelObject> GetSavedObjects(GH_IO.Serialization.GH_IReader reader, List<MOInfo> moInfos, bool wrongModel)
		{
			var mo = new List<ModelObject>();
			moInfos.Clear();
			string str = null;
			int ind = 0;
			while (reader.TryGetString("ModelObjectInfos", ind++, ref str))
			{
				moInfos.Add(new MOInfo(str));
			}
			if (!wrongModel)
			{
				foreach (var info in moInfos)
				{
					// Entries whose GUID is shorter than 32 characters are skipped.
					if (info != null && info.Guid != null && info.Guid.Length >= 32)
					{
						var identifier = ModelInteractor.Model.GetIdentifierByGUID(info.Guid);
						// GUIDs that no longer exist in the model are dropped without a message.
						if (identifier.IsValid())
						{
							// A new instance of the stored type is given the found identifier, so
							// it refers to the existing model object.
							var modelObject = (ModelObject)Activator.CreateInstance(info.Type);
							modelObject.Identifier = identifier;
							modelObject.Select();
							mo.Add(modelObject);
						}
					}
				}
				// Cleared after resolving, so Write rebuilds the infos from the live references.
				moInfos.Clear();
			}
			return mo;
		}

		public override bool Write(GH_IO.Serialization.GH_IWriter writer)
		{
			bool b = base.Write(writer);
			// A parameter fed by wires stores only the base data, not object references.
			if (this.SourceCount > 0)
			{
				return b;
			}
			try
			{
				var refMOs = GetReferencedModelObjects();
				// With no references, _savedObjects keeps its previous value, for example infos
				// kept from a wrong-model Read, and those are written again.
				if (refMOs.Any())
				{
					var newInfos = new List<MOInfo>();
					foreach (var mo in refMOs)
					{
						var oType = mo.GetType();
						if (_types == null || _types.Any(t => t.IsAssignableFrom(oType)))
						{
							if (!mo.Identifier.IsValid())
							{
								//references are not updated yet, but this might happen with distant references
								//they will be updated when the model is fetched the next time, if the referenced objects are still in the model
								AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Object identifier not valid. Object might have been deleted from the Tekla model.");
								// One invalid identifier discards the whole new list. For example,
								// with three references and the second invalid, the first one's
								// info is also dropped and the earlier infos are kept.
								newInfos = _savedObjects;
								break;
							}
							newInfos.Add(new MOInfo(mo));
						}
					}
					// The kept earlier infos keep their model ID.
					if (newInfos != _savedObjects)
						_savedModelID = ModelInteractor.Model.GetInfo().ModelName;
					_savedObjects = newInfos;
				}
			}
			catch (AggregateException ex)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Can't get GUIDs from referenced object. New references might not be saved to file. Please restart Rhino and reference in new objects again. " + ex.Message);
			}
			catch (Exception ex)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Error saving new object references. Please restart Rhino and reference in new objects again. " + ex.Message);
			}
			// Writes the model ID, which goes with the infos written below.
			if (_savedObjects.Any() &&
				!string.IsNullOrEmpty(_savedModelID))
			{
				writer.SetString("ModelID", _savedModelID);
			}
			// Writes the same indexed keys that GetSavedObjects reads back.
			for (int i = 0; i < _savedObjects.Count; i++)
			{
				writer.SetString("ModelObjectInfos", i, _savedObjects[i].GetMOInfoString());
			}
			return b;
		}
		protected override GH_GetterResult Prompt_Singular(ref GH_Goo<ModelObject> value)
		{
			// The pick mode is narrowed to a category only when every allowed type derives from
			// it. For example, {Beam, ContourPlate} gives PICK_ONE_PART, while a mix of part and
			// weld types allows any object.
			var move = Picker.PickObjectEnum.PICK_ONE_OBJECT;
			if (_types != null)
			{
				if (_types.All(typeof(Part).IsAssignableFrom))
				{
					move = Picker.PickObjectEnum.PICK_ONE_PART;
				}
				else if (_types.All(typeof(Reinforcement).IsAssignableFrom))
				{
					move = Picker.PickObjectEnum.PICK_ONE_REINFORCEMENT;
				}
				else if (_types.All(typeof(BoltGroup).IsAssignableFrom))
				{
					move = Picker.PickObjectEnum.PICK_ONE_BOLTGROUP;
				}
				else if (_types.All(typeof(BaseWeld).IsAssignableFrom))
				{
					move = Picker.PickObjectEnum.PICK_ONE_WELD;
				}
			}
			var modelObjects = PickerHelper.GetModelObjectsFromTekla(this, move);
			if (modelObjects == null || !modelObjects.Any()) return GH_GetterResult.cancel;

			ModelObject pickedObject = modelObjects.Single();
			if (_types != null && !_types.Any(t => t.IsAssignableFrom(pickedObject.GetType())))
			{
				_promptMessages.Add(new RuntimeMessage(GH_RuntimeMessageLevel.Error, "Object of type " + pickedObject.GetType().ToShortString() + " could not be converted to " + TypeName));
				// A wrong type still reports success with value left unchanged. The queued error
				// shows at the next data collection.
				return GH_GetterResult.success;
			}
			value = new TeklaModelObjectGoo(pickedObject);
			return GH_GetterResult.success;
		}
		protected override GH_GetterResult Prompt_Plural(ref List<GH_Goo<ModelObject>> values)
		{
			var pickMany = Picker.PickObjectsEnum.PICK_N_OBJECTS;
			if (_types != null)
			{
				if (_types.All(typeof(Part).IsAssignableFrom))
				{
					pickMany = Picker.PickObjectsEnum.PICK_N_PARTS;
				}
				else if (_types.All(typeof(Reinforcement).IsAssignableFrom))
				{
					pickMany = Picker.PickObjectsEnum.PICK_N_REINFORCEMENTS;
				}
				else if (_types.All(typeof(BoltGroup).IsAssignableFrom))
				{
					pickMany = Picker.PickObjectsEnum.PICK_N_BOLTGROUPS;
				}
				else if (_types.All(typeof(BaseWeld).IsAssignableFrom))
				{
					pickMany = Picker.PickObjectsEnum.PICK_N_WELDS;
				}
			}
			var modelObjects = PickerHelper.GetModelObjectsFromTekla(this, pickMany);
			if (modelObjects == null || !modelObjects.Any()) return GH_GetterResult.cancel;

			values = new List<GH_Goo<ModelObject>>();
			foreach (ModelObject obj in modelObjects)
			{
				// Picked objects of other types are dropped without a message. An error is queued
				// only if none remain.
				if (_types == null || _types.Any(t => t.IsAssignableFrom(obj.GetType())))
				{
					values.Add(new TeklaModelObjectGoo(obj));
				}
			}
			if (!values.Any())
			{
				_promptMessages.Add(new RuntimeMessage(GH_RuntimeMessageLevel.Error, "No objects of type " + TypeName + " picked"));
				return GH_GetterResult.success;
			}
			return GH_GetterResult.success;
		}

		public void HighlightObjects()
		{
			ModelInteractor.HighlightAsync(GetReferencedModelObjects());
		}
		public void UnHighlightObjects()
		{
			// The cast picks the ArrayList overload for the null argument.
			ModelInteractor.HighlightAsync((ArrayList)null);
		}

		#region InternalClasses
		/// <summary>
		/// Serialized form is "AssemblyQualifiedName;GUID". The string constructor splits on ';'
		/// and uses the first two parts.
		/// </summary>
		private class MOInfo
		{
			public Type Type { get; private set; }
			public string Guid { get; private set; }
			public MOInfo(ModelObject mo)
			{
				Type = mo.GetType();
				Guid = ModelInteractor.Model.GetGUIDByIdentifier(mo.Identifier);
			}
			public MOInfo(Type type, string guid)
			{
				Type = type;
				Guid = guid;
			}
			public MOInfo(string moInfo)
			{
				string[] split = moInfo.Split(';');
				Type = (Type.GetType(split[0]));
				Guid = (split[1]);
			}
			public string GetMOInfoString()
			{
				return Type.AssemblyQualifiedName + ";" + Guid;
			}
		}
		private class RuntimeMessage
		{
			public GH_RuntimeMessageLevel Level;
			public string Message;
			public RuntimeMessage(GH_RuntimeMessageLevel level, string message)
			{
				Level = level;
				Message = message;
			}
		}
		#endregion

		#region IGH_PreviewObject
		public BoundingBox ClippingBox => default(BoundingBox);
		public bool Hidden { get; set; }
		public bool IsPreviewCapable => true;
		/// <summary>
		/// Control objects are drawn from their own geometry whatever the style is, as long as it
		/// is not None. Other objects follow PreviewStyle: Shaded draws a transparent mesh with
		/// wires, Wireframe draws mesh wires only, and Lines draws outlines for beams, polybeams,
		/// contour plates, surface treatments and surface objects. Other object types are not drawn
		/// in Lines.
		/// </summary>
		public void DrawViewportWires(IGH_PreviewArgs args)
		{
			if (Locked || Hidden || PreviewStyle == PreviewStyleEnum.None) return;
			Color color = Attributes.Selected ? args.WireColour_Selected : args.WireColour;
			int thickness = args.DefaultCurveThickness;
			foreach (ModelObject mo in GetReferencedModelObjects())
			{
				if (mo is ControlPoint)
				{
					args.Display.DrawPoint(GeometryHelper.GetRhinoPoint(((ControlPoint)mo).Point), PointStyle.X, 5, Attributes.Selected ? args.WireColour_Selected : args.WireColour);
				}
				else if (mo is ControlLine)
				{
					args.Display.DrawLine(GeometryHelper.GetRhinoLine((mo as ControlLine).Line), color, thickness);
				}
				else if (mo is ControlCircle)
				{
					args.Display.DrawCircle(GeometryHelper.GetRhinoCircle(mo as ControlCircle), color, thickness);
				}
				else if (mo is ControlArc)
				{
					args.Display.DrawArc(GeometryHelper.GetRhinoArc((mo as ControlArc).Geometry), color, thickness);
				}
				else if (mo is ControlPolycurve)
				{
					args.Display.DrawCurve(GeometryHelper.GetRhinoPolyCurve((mo as ControlPolycurve).Geometry), color, thickness);
				}
				else if (mo is ControlPlane)
				{
					Grasshopper.Kernel.Types.GH_Plane.DrawPlane(args.Display, GeometryHelper.GetRhinoPlane((mo as ControlPlane).Plane));
				}
				else if (PreviewStyle == PreviewStyleEnum.Shaded)
				{
					var msh = GeometryTekla2Rhino.GetMesh(mo, true);
					if (msh != null)
					{
						// The second argument is the material transparency, so the shaded mesh is
						// partly see-through.
						args.Display.DrawMeshShaded(msh, new DisplayMaterial(color, 0.4));
						args.Display.DrawMeshWires(msh, color);
					}
				}
				else if (PreviewStyle == PreviewStyleEnum.Wireframe)
				{
					var msh = GeometryTekla2Rhino.GetMesh(mo, true);
					if (msh != null)
					{
						args.Display.DrawMeshWires(msh, color);
					}
				}
				else if (PreviewStyle == PreviewStyleEnum.Lines)
				{
					if (mo is Beam)
					{
						args.Display.DrawLine(
							GeometryHelper.GetRhinoPoint((mo as Beam).StartPoint),
							GeometryHelper.GetRhinoPoint((mo as Beam).EndPoint),
							color, 2);
					}
					else if (mo is PolyBeam)
					{
						args.Display.DrawPolyline(((mo as PolyBeam).Contour.ContourPoints).Cast<Point>().Select(p => GeometryHelper.GetRhinoPoint(p)), color, 2);
					}
					else if (mo is ContourPlate)
					{
						// Passing false draws the contour as an unfilled outline.
						args.Display.DrawPolygon(((mo as ContourPlate).Contour.ContourPoints).Cast<Point>().Select(p => GeometryHelper.GetRhinoPoint(p)), color, false);
					}
					else if (mo is SurfaceTreatment)
					{
						args.Display.DrawPolygon(((mo as SurfaceTreatment).Polygon.ContourPoints).Cast<Point>().Select(p => GeometryHelper.GetRhinoPoint(p)), color, false);
					}
					else if (mo is SurfaceObject)
					{
						var msh = GeometryHelper.GetRhinoMesh((mo as SurfaceObject).Polymesh);
						args.Display.DrawMeshWires(msh, color);
					}
				}
			}
		}
		/// <summary>
		/// Shaded meshes are drawn in DrawViewportWires, so this stays empty.
		/// </summary>
		public void DrawViewportMeshes(IGH_PreviewArgs args)
		{
		}
		#endregion

		public override GH_Exposure Exposure => GH_Exposure.secondary;
		protected override System.Drawing.Bitmap Icon
		{
			get
			{
				return Properties.Resources.ParamModelObject;
			}
		}
		public enum PreviewStyleEnum
		{
			None,
			Lines,
			Wireframe,
			Shaded
		}
	}
}
