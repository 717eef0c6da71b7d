/*
 * Holds the per-instance inputs for Tekla components and prepares each component before it is
 * modified. Count defaults to the number of main objects, and subclasses override it.
 * PreModifyObject copies the catalog item's name and number onto the component, loads an attribute
 * file for index i, and then writes the per-index attribute values on top before handing over to
 * the base class. Assigning Attributes also recomputes Phases through ExtractPhases, so Phases is
 * refreshed only when a new list is assigned.
 */
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    abstract class BaseComponentSolverInput<T> : SolverInput<T>, IBaseComponentSolverInput where T : BaseComponent, new()
    {
        /// <summary>
        /// Catalog item whose Name and Number are copied onto every component this input prepares.
        /// </summary>
        public ComponentItem Item { get; set; }

        /// <summary>
        /// Attribute file names, one chosen per instance with ElementAtOrLast(i).
        /// </summary>
        public IList<string> AttributeFiles { get; set; }

        private IList<Attributes> _attributes;
        /// <summary>
        /// The setter keeps Phases derived from the assigned list.
        /// </summary>
        public IList<Attributes> Attributes
        {
            get { return this._attributes; }
            set
            {
                this._attributes = value;
                this.Phases = this.ExtractPhases(value);
            }
        }

        public IList<Position> Positions { get; set; }

        public IList<List<Point>> PointGroups { get; set; }

        public IList<ModelObject> MainObjects { get; set; }

        public IList<List<ModelObject>> SecondaryObjectGroups { get; set; }

        public IList<ComponentInput> ComponentInputs { get; set; }

        public override int Count
        {
            // A null MainObjects list gives zero instances.
            get { return MainObjects == null ? 0 : MainObjects.Count; }
        }

        public override ModelObject NewModelObject()
        {
            return new T();
        }

        protected override void PreModifyObject(int i, T component)
        {
            component.Name = this.Item.Name;
            component.Number = this.Item.Number;

            // The "standard" file is used when there is no list, when the list is empty, or when
            // loading the chosen file returns false; short-circuiting means the chosen file is
            // only loaded when the list has entries.
            if (this.AttributeFiles == null || !this.AttributeFiles.Any() || 
                !component.LoadAttributesFromFile(this.AttributeFiles.ElementAtOrLast(i)))
            {
                component.LoadAttributesFromFile("standard");
            }

            // Runs after the file load, so the dictionary values override any value the file set
            // for the same key.
            this.ApplyAttributes(i, component);

            base.PreModifyObject(i, component);
        }

        protected override bool PostModifyObject(int i, T component)
        {
            return base.PostModifyObject(i, component);
        }

        private void ApplyAttributes(int i, T component)
        {
            if (this.Attributes == null || !this.Attributes.Any()) return;

            Attributes attributes = this.Attributes.ElementAtOrLast(i);

            this.ApplyAttributes(component, attributes);
        }

        /// <summary>
        /// Dispatches on the exact runtime type, so only string, int and double values are written;
        /// a long or float value such as 5L is skipped silently. Values must be non-null, since
        /// GetType is called on each one.
        /// </summary>
        protected void ApplyAttributes(T component, Attributes attributes)
        {
            if (attributes == null) return;

            foreach (var attribute in attributes)
            {
                string key = attribute.Key;
                var type = attribute.Value.GetType();

                if (type == typeof(string))
                {
                    component.SetAttribute(key, (string)attribute.Value);
                }
                else if (type == typeof(int))
                {
                    component.SetAttribute(key, (int)attribute.Value);
                }
                else if (type == typeof(double))
                {
                    component.SetAttribute(key, (double)attribute.Value);
                }
            }
        }
    }
}
