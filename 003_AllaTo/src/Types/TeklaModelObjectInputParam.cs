/*
 * A persistent Grasshopper input that holds Tekla model objects picked in Tekla and saves them in
 * the definition as GUID strings, grouped under up to four ModelObject types. Write emits indexed
 * "<TypeName>_guid" entries and the model name, but only when no wire feeds the parameter. Read
 * resolves those GUIDs in the open model and rebuilds the persistent data, skipping resolution
 * when the saved model name differs. The per-type GUID lists are shared by both, so GUIDs read for
 * another model are kept and written back when there are no input objects. The shorter generic
 * forms repeat their last type.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using AllaTo.Tools;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using AllaTo;
using Tekla.Structures.Model;
using Tekla.Structures.Model.UI;
using Tekla.Structures;

namespace AllaTo.Types
{
	public class TeklaModelObjectInputParam<T1, T2, T3, T4> : GH_PersistentParam<TeklaModelObjectGoo> where T1 : ModelObject, new()
		where T2 : ModelObject, new()
		where T3 : ModelObject, new()
		where T4 : ModelObject, new()
	{

		/// <summary>
		/// Model name the saved GUIDs belong to; taken from the file in Read and from the open
		/// model in SetObjects whenever there are input objects.
		/// </summary>
		private string _savedModelID;
		/// <summary>
		/// One GUID list per type argument; each is filled by GetObjects on Read and by SetObjects
		/// on Write, and is left holding the raw strings after a wrong-model Read.
		/// </summary>
		private readonly List<string> _savedGuidsT1 = new List<string>();
		private readonly List<string> _savedGuidsT2 = new List<string>();
		private readonly List<string> _savedGuidsT3 = new List<string>();
		private readonly List<string> _savedGuidsT4 = new List<string>();

		public TeklaModelObjectInputParam(GH_InstanceDescription tag) : base(tag)
		{
		}

		public TeklaModelObjectInputParam(GH_InstanceDescription tag, GH_ParamAccess access) : this(tag) => Access = access;

		public override bool Read(GH_IO.Serialization.GH_IReader reader)
		{
			bool result = base.Read(reader);
			// True only when a ModelID entry exists and differs from the open model's name; a file
			// without the entry is resolved against the current model.
			bool wrongModel = reader.TryGetString("ModelID", ref _savedModelID) && _savedModelID != ModelInteractor.Model.GetInfo().ModelName;
			// Any persistent data already present is discarded; the contents are rebuilt solely
			// from the GUID entries below.
			PersistentData.Clear();
			List<ModelObject> objects = new List<ModelObject>();
			objects.AddRange(GetObjects<T1>(reader, _savedGuidsT1, wrongModel));
			// Only adjacent type arguments are compared: <Beam> expands to <Beam,Beam,Beam,Beam>,
			// so only the T1 entries are read and no object is added twice.
			if (typeof(T2) != typeof(T1))
			{
				objects.AddRange(GetObjects<T2>(reader, _savedGuidsT2, wrongModel));
			}
			if (typeof(T3) != typeof(T2))
			{
				objects.AddRange(GetObjects<T3>(reader, _savedGuidsT3, wrongModel));
			}
			if (typeof(T4) != typeof(T3))
			{
				objects.AddRange(GetObjects<T4>(reader, _savedGuidsT4, wrongModel));
			}
			SetPersistentData(objects.Select(b => new TeklaModelObjectGoo(b)));
			return result;
		}

		private List<T> GetObjects<T>(GH_IO.Serialization.GH_IReader reader, List<string> guids, bool wrongModel) where T : ModelObject, new()
		{
			List<T> result = new List<T>();
			guids.Clear();
			string temp = null;
			int i = 0;
			// Reads "Beam_guid" at index 0, 1, 2, ... and stops at the first missing index; i++
			// advances after each attempt.
			while (reader.TryGetString($"{typeof(T).Name}_guid", i++, ref temp))
			{
				guids.Add(temp);
			}
			// For a wrong model no objects are built and the strings stay in guids for Write;
			// otherwise the list is emptied after resolution.
			if (!wrongModel)
			{
				foreach (string g in guids)
				{
					// A GUID's hex digits alone number 32, so shorter or null strings are skipped
					// before any model lookup.
					if (g == null || g.Length < 32) continue;
					Identifier id = ModelInteractor.Model.GetIdentifierByGUID(g);
					// GUIDs with no match in the open model are dropped without notice.
					if (!id.IsValid()) continue;
					// Only the identifier is set on the new instance; this method does not call
					// Select, so other properties keep their defaults here.
					T obj = new T();
					obj.Identifier = id;
					result.Add(obj);
				}
				guids.Clear();
			}
			return result;
		}

		public override bool Write(GH_IO.Serialization.GH_IWriter writer)
		{
			bool result = base.Write(writer);
			// A wired parameter writes only base data and no GUIDs, so on the next Read its
			// persistent data is rebuilt empty.
			if (SourceCount > 0)
			{
				return result;
			}

			// Every volatile item is cast to TeklaModelObjectGoo; an item of another goo type
			// throws here.
			IEnumerable<ModelObject> inputObjects = VolatileData.AllData(true).Select(d => ((TeklaModelObjectGoo)d).Value);
			SetObjects<T1>(writer, inputObjects, _savedGuidsT1);
			if (typeof(T2) != typeof(T1))
			{
				SetObjects<T2>(writer, inputObjects, _savedGuidsT2);
			}
			if (typeof(T3) != typeof(T2))
			{
				SetObjects<T3>(writer, inputObjects, _savedGuidsT3);
			}
			if (typeof(T4) != typeof(T3))
			{
				SetObjects<T4>(writer, inputObjects, _savedGuidsT4);
			}
			// The model name is written only when any list holds GUIDs, and only if a
			// name was recorded.
			if (_savedGuidsT1.Any() || _savedGuidsT2.Any() || _savedGuidsT3.Any() || _savedGuidsT4.Any())
			{
				if (!string.IsNullOrEmpty(_savedModelID))
				{
					writer.SetString("ModelID", _savedModelID);
				}
			}
			return result;
		}

		/// <summary>
		/// With input objects, rebuilds guids from those that are T (subclasses of T match too) and
		/// records the open model's name; with none, writes the list as it already stands.
		/// </summary>
		public void SetObjects<T>(GH_IO.Serialization.GH_IWriter writer, IEnumerable<ModelObject> inputObjects, List<string> guids) where T : ModelObject, new()
		{
			if (inputObjects.Any())
			{
				guids.Clear();
				_savedModelID = ModelInteractor.Model.GetInfo().ModelName;
				foreach (ModelObject o in inputObjects)
				{
					Identifier id = o.Identifier;
					// The lookup runs for each object, including those not of type T.
					string g = ModelInteractor.Model.GetGUIDByIdentifier(id);
					if (o is T)
					{
						guids.Add(g);
					}
				}
			}
			int i;
			// Indices start at 0 with no gaps, matching the loop in GetObjects that stops at the
			// first missing index.
			for (i = 0; i < guids.Count; i++)
			{
				writer.SetString($"{typeof(T).Name}_guid", i, guids[i]);
			}
		}

		protected override GH_GetterResult Prompt_Singular(ref TeklaModelObjectGoo value)
		{
			// Uses the one-part pick mode and keeps only the first object returned; a null or
			// empty result cancels the prompt.
			IEnumerable<ModelObject> b = PickerHelper.GetModelObjectsFromTekla(this, Picker.PickObjectEnum.PICK_ONE_PART);
			if (b == null || !b.Any())
			{
				return GH_GetterResult.cancel;
			}
			value = new TeklaModelObjectGoo(b.FirstOrDefault());
			return GH_GetterResult.success;
		}

		protected override GH_GetterResult Prompt_Plural(ref List<TeklaModelObjectGoo> values)
		{
			// Each picked object becomes its own wrapper; cancelling or picking nothing returns
			// cancel and leaves values untouched.
			IEnumerable<ModelObject> objects = PickerHelper.GetModelObjectsFromTekla(this, Picker.PickObjectsEnum.PICK_N_PARTS);
			if (objects == null || !objects.Any())
			{
				return GH_GetterResult.cancel;
			}
			values = objects.Select(o => new TeklaModelObjectGoo(o)).ToList();
			return GH_GetterResult.success;
		}

		/// <summary>
		/// Declared in the four-type class, so every closed generic form returns this same GUID.
		/// </summary>
		public override Guid ComponentGuid => new Guid("d6ccabc3-d5d5-45ed-bd4d-f37da1d0388f");
		protected override Bitmap Icon => Properties.Resources.ModelObject;
	}

	/// <summary>
	/// Passes T3 again as the fourth type; the adjacent-type checks in Read and Write then skip it.
	/// </summary>
	public class TeklaModelObjectInputParam<T1, T2, T3> : TeklaModelObjectInputParam<T1, T2, T3, T3> where T1 : ModelObject, new()
		where T2 : ModelObject, new()
		where T3 : ModelObject, new()
	{
		public TeklaModelObjectInputParam(GH_InstanceDescription tag) : base(tag)
		{
		}

		public TeklaModelObjectInputParam(GH_InstanceDescription tag, GH_ParamAccess access) : base(tag, access)
		{
		}
	}

	public class TeklaModelObjectInputParam<T1, T2> : TeklaModelObjectInputParam<T1, T2, T2> where T1 : ModelObject, new()
		where T2 : ModelObject, new()
	{
		public TeklaModelObjectInputParam(GH_InstanceDescription tag) : base(tag)
		{
		}

		public TeklaModelObjectInputParam(GH_InstanceDescription tag, GH_ParamAccess access) : base(tag, access)
		{
		}
	}

	public class TeklaModelObjectInputParam<T1> : TeklaModelObjectInputParam<T1, T1> where T1 : ModelObject, new()
	{
		public TeklaModelObjectInputParam(GH_InstanceDescription tag) : base(tag)
		{
		}

		public TeklaModelObjectInputParam(GH_InstanceDescription tag, GH_ParamAccess access) : base(tag, access)
		{
		}
	}
}
