/*
 * Provides an abstract Grasshopper component base that turns inputs supplied by subclasses into
 * Tekla model objects through Solver instances, kept per model object type and per data iteration.
 * SolveInstance asks GetSolverInput for inputs and handles empty or bad inputs. It then passes
 * each input to a private overload, which creates solvers on demand, runs them either
 * synchronously or as a background first pass, and writes their visible objects to the output
 * tree, optionally laid out by a stored output structure. A ComponentSolverService registered with
 * SolverServiceTracker records which solvers are running. A RelationshipTracker finds parent
 * components, so solving waits while a parent is solving, and child components, so their solving
 * can be cancelled or their objects cleared. When a background first pass completes, callbacks on
 * the UI thread expire downstream objects and request a new document solution, in which the
 * solvers run their second pass.
 */
#region Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Grasshopper;
using Grasshopper.GUI;
using Grasshopper.GUI.Base;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Model;
using GH_IO.Serialization;

#endregion

namespace AllaTo.Components
{
    /// <summary>
    /// Represents a <see cref="TeklaComponentBase"/> subclass
    /// that is meant to create Tekla objects.
    /// </summary>
    public abstract class CreateModelObjectComponent : TeklaComponentBase
    {
        #region Fields

        /// <summary>
        /// Nickname captured at construction; it is restored whenever the spinner suffix added
        /// during background modeling is removed.
        /// </summary>
        private string _componentNickName;

        /// <summary>
        /// Solvers keyed by the model object type an input reports; the list index equals
        /// DA.Iteration, and lists are grown on demand and never shrunk here.
        /// </summary>
        private Dictionary<Type, List<Solver>> Solvers;
        /// <summary>
        /// Inputs from the latest solve; set to null after empty input when objects are kept, then
        /// replaced by an empty SolverInputs before use.
        /// </summary>
        private SolverInputs _currentSolverInputs;
        /// <summary>
        /// Highest iteration used per type in the current solution; reset to -1 before solving so
        /// AfterSolveInstance can finish and clear solvers beyond it.
        /// </summary>
        private Dictionary<Type, int> LastIterationNumber;
        /// <summary>
        /// Registered with SolverServiceTracker in the constructor and removed in
        /// RemovedFromDocument, so other components can query this component's solvers.
        /// </summary>
        private ComponentSolverService SolverService;
        internal RelationshipTracker Relationships;
        /// <summary>
        /// True only while BakeToTekla runs; it disables background solving and lets downstream
        /// expiry go through normally.
        /// </summary>
        private bool _isBaking;

        /// <summary>
        /// Assigned only by RegisterModelObjectInputParam; while null, SolveInstance skips reading
        /// and selecting input model objects.
        /// </summary>
        private TeklaModelObjectParam _modelObjectInputParam;
        /// <summary>
        /// Assigned by either output registration helper; HasModelObjectOutput tests it, and its
        /// Name is used to find the output index.
        /// </summary>
        private TeklaModelObjectParam _modelObjectOutputParam;

        /// <summary>
        /// Path and index for each output object, built by SetOutputStructure and used as the
        /// default layout by GetOutputStructure.
        /// </summary>
        internal IList<DataInfo> _outputStructure;
        /// <summary>
        /// Per-type subsets of _outputStructure built by AddOutputStructureFilter; created lazily
        /// on the first filter.
        /// </summary>
        internal Dictionary<Type, IList<DataInfo>> _outputStructures;

        private bool _async;
        private bool _asyncEnabled;
        private bool _deleteIfInputIsEmpty;
        private bool _deleteIfInputIsEmptyVisible;
        private bool _deleteOnInputModifications;
        private bool _deleteOnInputModificationsVisible;

        /// <summary>
        /// The value 99 acts as the default and shows no component message.
        /// </summary>
        private int _maxControlPointCount;
        private bool _maxControlPointCountVisible;

        #endregion

        #region Virtual Methods

        /// <summary>
        /// Method to implement; looks for an create-and-pass
        /// relevant input that appropriate subclasses will use
        /// to generate Tekla objects.
        /// </summary>
        /// <param name="DA"></param>
        /// <returns></returns>
        protected abstract SolverInputs GetSolverInput(IGH_DataAccess DA);

        #endregion

        #region Implementation Props

        /// <summary>
        /// Gets a flag that confirms whether the component
        /// currently has any <see cref="Solver"/> being used.
        /// </summary>
        public bool IsSolving { get { return SolverService.IsSolving; } }
        /// <summary>
        /// Gets a flag that confirms whether the component
        /// currently has any <see cref="Solver"/> being used,
        /// and that <b>at least one</b> of them is in the 
        /// first modeling pass.
        /// </summary>
        public bool IsSolvingAsync { get { return SolverService.IsSolvingAsync; } }
        /// <summary>
        /// Gets or sets a flag determining whether the component
        /// is running a smart document bake.
        /// </summary>
        public bool IsBaking
        {
            get { return _isBaking; }
            private set { _isBaking = value; }
        }

        private bool HasModelObjectOutput { get { return _modelObjectOutputParam != null; } }

        #endregion

        #region User Props

        /// <summary>
        /// Gets or sets a flag determining stating whether the
        /// background modeling pass is on.
        /// </summary>
        public bool Async
        {
            get { return _async; }
            protected set { _async = value; }
        }
        /// <summary>
        /// Gets or sets a flag determining stating whether the 
        /// <see cref="Async"/> mode is selectable by the user.
        /// </summary>
        public bool AsyncEnabled
        {
            get { return _asyncEnabled; }
            protected set { _asyncEnabled = value; }
        }
        /// <summary>
        /// Gets or sets a flag determining whether to delete
        /// associated Tekla objects when the component's inputs
        /// are cleared/empty.
        /// </summary>
        public bool DeleteIfInputIsEmpty
        {
            get { return _deleteIfInputIsEmpty; }
            protected set { _deleteIfInputIsEmpty = value; }
        }
        /// <summary>
        /// Gets or sets a flag determining whether to show the
        /// <see cref="DeleteIfInputIsEmpty"/> flag in the menu.
        /// </summary>
        public bool DeleteIfInputIsEmptyVisible
        {
            get { return _deleteIfInputIsEmptyVisible; }
            protected set { _deleteIfInputIsEmptyVisible = value; }
        }
        /// <summary>
        /// Gets or sets a flag determining whether to delete
        /// Tekla objects when any component parameters are modified.
        /// </summary>
        public bool DeleteOnInputModifications
        {
            get { return _deleteOnInputModifications; }
            protected set { _deleteOnInputModifications = value; }
        }
        /// <summary>
        /// Gets or sets a flag determining whether to show the
        /// <see cref="DeleteOnInputModifications"/> flag in the menu.
        /// </summary>
        public bool DeleteOnInputModificationsVisible
        {
            get { return _deleteOnInputModificationsVisible; }
            protected set { _deleteOnInputModificationsVisible = value; }
        }
        /// <summary>
        /// Gets or sets the number of points allowed in a 
        /// mesh-to-Tekla representation.
        /// </summary>
        public int MaxControlPointCount
        {
            get { return _maxControlPointCount; }
            protected set
            {
                // For example, 12 sets the message to the MaxControlPoints name followed by ":
                // 12", while 99 clears the message.
                Message = value != 99 ? $"{ParamInfos.MaxControlPoints.Name}: {value}" : null;
                _maxControlPointCount = value;
            }
        }
        /// <summary>
        /// Gets or sets a flag determining whether to show the
        /// <see cref="MaxControlPointCount"/> scroller in
        /// components that deal with meshes.
        /// </summary>
        public bool MaxControlPointCountVisible
        {
            get { return _maxControlPointCountVisible; }
            protected set { _maxControlPointCountVisible = value; }
        }

        #endregion

        #region Public Props

        /// <summary>
        /// Gets or sets a flag that externalizes modeling triggers.
        /// </summary>
        public bool ExternalTrigger { get; set; }
        /// <summary>
        /// Gets or sets a <see cref="string"/> representation of a GUID, 
        /// which is the ID of the TeklaSmart component (or part) that will 
        /// be in charge of triggering new solutions in this component.
        /// </summary>
        public string ExternalTriggerInstanceGuid { get; set; }
        /// <summary>
        /// Gets or sets a flag determining whether the solvers of this
        /// component skip GUID mapping for the objects they create.
        /// </summary>
        public bool NoGuidMapping { get; set; }
        /// <summary>
        /// Gets or sets a flag determining whether to call the IModel's
        /// <c>CommitChanges</c> method after all objects have been generated.
        /// </summary>
        public bool NoCommits { get; set; }
        /// <summary>
        /// Gets or sets a string representation of a GUID that will
        /// determine if this component is being triggered externally, 
        /// i.e. from a TSSmartPart.
        /// </summary>
        public string TSPluginGuid
        {
            get { return ExternalTriggerInstanceGuid; }
            set
            {
                ExternalTriggerInstanceGuid = value;
                // A non-blank GUID switches on external triggering, skipping commits and skipping
                // GUID mapping together; null or whitespace switches all three off.
                ExternalTrigger = NoCommits = NoGuidMapping = !string.IsNullOrWhiteSpace(value);
            }
        }

        #endregion

        #region Implementation methods

        /// <summary>
        /// Defaults: background modeling on and selectable, delete-if-empty off but shown,
        /// delete-on-modification off and hidden, control points 99 with the scroller hidden, no
        /// external trigger.
        /// </summary>
        protected CreateModelObjectComponent(GH_InstanceDescription info)
          : base(info)
        {
            _componentNickName = NickName;
            Solvers = new Dictionary<Type, List<Solver>>();
            LastIterationNumber = new Dictionary<Type, int>();
            Relationships = new RelationshipTracker(this);
            SolverService = new ComponentSolverService(this);
            SolverServiceTracker.AddSolverService(SolverService);

            _async = true; _asyncEnabled = true;
            _deleteIfInputIsEmpty = false; _deleteIfInputIsEmptyVisible = true;
            _deleteOnInputModifications = false; _deleteOnInputModificationsVisible = false;
            // Goes through the setter so that the value 99 also clears Message.
            MaxControlPointCount = 99; MaxControlPointCountVisible = false;

            ExternalTrigger = false; ExternalTriggerInstanceGuid = null; NoGuidMapping = false; NoCommits = false;
        }
        public override void RemovedFromDocument(GH_Document document)
        {
            // Unregisters the service so that tracker-wide queries stop seeing solvers of a
            // removed component.
            SolverServiceTracker.RemoveSolverService(SolverService);
            base.RemovedFromDocument(document);
        }
        public override void CreateAttributes()
        {
            m_attributes = new CreateModelObjectComponentAttributes(this);
        }
        protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
        {
            base.AppendAdditionalComponentMenuItems(menu);

            Menu_AppendItem(menu, ParamInfos.RegenerateObjects.Name, RegenerateObjectsMenuItem_Clicked)
              .ToolTipText = ParamInfos.RegenerateObjects.Description;
            Menu_AppendItem(menu, ParamInfos.BakeToTekla.Name, BakeMenuItem_Clicked)
              .ToolTipText = ParamInfos.BakeToTekla.Description;
            Menu_AppendItem(menu, ParamInfos.DeleteTeklaObjects.Name, DeleteMenuItem_Clicked)
              .ToolTipText = ParamInfos.DeleteTeklaObjects.Description;
            Menu_AppendSeparator(menu);
            // The Run In Background item is enabled only when AsyncEnabled is set, and its check
            // mark shows the current _async value.
            Menu_AppendItem(menu, ParamInfos.RunInBackground.Name, AsyncMenuItem_Clicked, _asyncEnabled, _async)
              .ToolTipText = ParamInfos.RunInBackground.Description;
            if (_deleteIfInputIsEmptyVisible)
                Menu_AppendItem(menu, ParamInfos.DeleteIfInputIsEmpty.Name, DeleteIfInputIsEmptyMenuItem_Clicked, true, _deleteIfInputIsEmpty)
                  .ToolTipText = ParamInfos.DeleteIfInputIsEmpty.Description;
            if (_deleteOnInputModificationsVisible)
                Menu_AppendItem(menu, ParamInfos.DeleteOnInputModifications.Name, DeleteOnInputModificationsMenuItem_Clicked, true, _deleteOnInputModifications)
                  .ToolTipText = ParamInfos.DeleteOnInputModifications.Description;

            if (_maxControlPointCountVisible)
            {
                Menu_AppendSeparator(menu);
                // Integer scroller limited to the range 3 to 999, starting at the current count.
                var scroller = new GH_DigitScroller()
                {
                    Bounds = new Rectangle(0, 0, 300, 35),
                    Prefix = ParamInfos.MaxControlPoints.Name,
                    DigitAlign = GH_DigitAlign.Center,
                    Digits = 3, DecimalPlaces = 0,
                    MinimumValue = 3, MaximumValue = 999,
                    Value = MaxControlPointCount
                };
                scroller.ValueChanged += DigitScroller_ValueChanged;
                // Undo is recorded once when the scroller loses focus rather than on every value
                // change.
                scroller.LostFocus += DigitScroller_LostFocus;
                Menu_AppendCustomItem(menu, scroller);
                // The custom item was appended last, so its tooltip is set through the last menu
                // index.
                menu.Items[menu.Items.Count - 1].ToolTipText = ParamInfos.MaxControlPoints.Description;
            }
        }
        private void RegenerateObjectsMenuItem_Clicked(object sender, EventArgs e)
        {
            RegenerateObjects();
        }
        /// <summary>
        /// Regenerates all Tekla objects associated with this component.
        /// </summary>
        public void RegenerateObjects()
        {
            // Clears every solver's object cache, then expires and recomputes this component.
            ClearObjectCache();
            ExpireSolution(true);
        }
        private void BakeMenuItem_Clicked(object sender, EventArgs e)
        {
            BakeToTekla();
        }
        /// <summary>
        /// Regenerates objects and ensures that they have a consistent GUID.
        /// This is internally used by the application to prevent duplication of GUIDs 
        /// (and therefore entities) when the document is Smart Baked.
        /// </summary>
        public void BakeToTekla()
        {
            // While the flag is set, any solve that runs is synchronous and expires downstream
            // objects normally; the flag is cleared after every solver has baked.
            _isBaking = true;
            DoBeforeBaking();
            foreach (Solver solver in Solvers.SelectMany(s => s.Value))
                solver.Bake();
            _isBaking = false;
        }
        /// <summary>
        /// Hook that subclasses can override to prepare before the solvers bake.
        /// </summary>
        protected virtual void DoBeforeBaking() { }
        private void DeleteMenuItem_Clicked(object sender, EventArgs e)
        {
            // The menu deletion runs synchronously and, because IsMenuOperation is passed as
            // clearOutput, also clears the component's output data.
            bool async = false, IsMenuOperation = true;
            DeleteObjects(async, IsMenuOperation);
        }
        private void AsyncMenuItem_Clicked(object sender, EventArgs e)
        {
            RecordUndoEvent(ParamInfos.RunInBackground.Name + " Changed");
            // Toggling records undo first and then re-solves so that the new mode takes effect
            // immediately.
            _async = !_async;
            ExpireSolution(true);
        }
        private void DeleteIfInputIsEmptyMenuItem_Clicked(object sender, EventArgs e)
        {
            RecordUndoEvent(ParamInfos.DeleteIfInputIsEmpty.Name + " Changed");
            _deleteIfInputIsEmpty = !_deleteIfInputIsEmpty;
            ExpireSolution(true);
        }
        private void DeleteOnInputModificationsMenuItem_Clicked(object sender, EventArgs e)
        {
            RecordUndoEvent(ParamInfos.DeleteOnInputModifications.Name + " Changed");
            _deleteOnInputModifications = !_deleteOnInputModifications;
            ExpireSolution(true);
        }
        private void DigitScroller_ValueChanged(object sender, GH_DigitScrollerEventArgs e)
        {
            // DecimalPlaces is 0, so the cast keeps the whole value shown.
            var val = (int)e.Value;
            MaxControlPointCount = val;
            ExpireSolution(true);
        }
        private void DigitScroller_LostFocus(object sender, EventArgs e)
        {
            RecordUndoEvent(ParamInfos.MaxControlPoints.Name + " Changed");
        }
        #region Serialization
        /// <summary>
        /// Setting keys use the parameter display names, except the control-point count, which uses
        /// a fixed key.
        /// </summary>
        public override bool Write(GH_IWriter writer)
        {
            writer.SetBoolean(ParamInfos.RunInBackground.Name, _async);
            writer.SetBoolean(ParamInfos.DeleteIfInputIsEmpty.Name, _deleteIfInputIsEmpty);
            writer.SetBoolean(ParamInfos.DeleteOnInputModifications.Name, _deleteOnInputModifications);
            writer.SetInt32("MaxControlPointCount", MaxControlPointCount);
            return base.Write(writer);
        }
        /// <summary>
        /// Missing keys leave the current values untouched; the count goes through its setter only
        /// when present, so Message is refreshed.
        /// </summary>
        public override bool Read(GH_IReader reader)
        {
            reader.TryGetBoolean(ParamInfos.RunInBackground.Name, ref _async);
            reader.TryGetBoolean(ParamInfos.DeleteIfInputIsEmpty.Name, ref _deleteIfInputIsEmpty);
            reader.TryGetBoolean(ParamInfos.DeleteOnInputModifications.Name, ref _deleteOnInputModifications);
            int val = 99;
            if (reader.TryGetInt32("MaxControlPointCount", ref val))
                MaxControlPointCount = val;
            return base.Read(reader);
        }
        #endregion

        /// <summary>
        /// Registers nothing; subclasses add their own parameters, optionally through the helpers
        /// below.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
        }
        /// <summary>
        /// Tree access with an empty type array; the parameter is kept so SolveInstance can read
        /// model objects by name.
        /// </summary>
        protected virtual void RegisterModelObjectInputParam(GH_Component.GH_InputParamManager pManager, GH_InstanceDescription modelObjectDescription)
        {
            _modelObjectInputParam = new TeklaModelObjectParam(modelObjectDescription, GH_ParamAccess.tree, new Type[0]);
            pManager.AddParameter(_modelObjectInputParam);
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
        }
        protected virtual void RegisterModelObjectOutputParam(GH_Component.GH_OutputParamManager pManager, GH_InstanceDescription modelObjectDescription)
        {
            _modelObjectOutputParam = new TeklaModelObjectParam(modelObjectDescription, GH_ParamAccess.tree, new Type[0]);
            pManager.AddParameter(_modelObjectOutputParam);
        }
        /// <summary>
        /// Keeps a TeklaModelObjectParam for HasModelObjectOutput and its name, but registers a
        /// generic parameter with the same name, which IndexOfOutputParam then finds.
        /// </summary>
        protected virtual void RegisterGenericModelObjectOutputParam(GH_Component.GH_OutputParamManager pManager, GH_InstanceDescription modelObjectDescription)
        {
            _modelObjectOutputParam = new TeklaModelObjectParam(modelObjectDescription, GH_ParamAccess.tree, new Type[0]);
            pManager.AddGenericParameter(modelObjectDescription.Name, modelObjectDescription.NickName, modelObjectDescription.Description, GH_ParamAccess.tree);
        }
        /// <summary>
        /// Downstream expiry is passed to the base only when not running in the background, when
        /// baking, without model object output, or when externally triggered; otherwise the
        /// first-pass callback expires downstream later.
        /// </summary>
        protected override void ExpireDownStreamObjects()
        {
            if (!_async || _isBaking || !HasModelObjectOutput || ExternalTrigger)
            {
                base.ExpireDownStreamObjects();
                return;
            }
        }

        /// <summary>
        /// Masks the native Grasshopper's solving method
        /// and imposes custom algorithms.
        /// </summary>
        /// <param name="DA"></param>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // Does nothing while there is no Tekla connection.
            if (!IsConnectedToTekla()) return;

            // Captured before SolvingStarted: parents are checked only when none of this
            // component's solvers was active, and a solving parent ends this call early, with the
            // finally block still running.
            bool allSolversInactive = !IsSolving;
            SolverService.SolvingStarted();
            try
            {
                if (allSolversInactive)
                {
                    Relationships.UpdateParents();
                    if (Relationships.ParentModelObjectComponents.Any(p => p.IsSolving))
                        return; // Cancel this, a parent is currently solving.
                }

                // Empty main inputs either delete earlier objects or only discard the inputs,
                // depending on DeleteIfInputIsEmpty.
                _currentSolverInputs = GetSolverInput(DA);
                if (_currentSolverInputs != null && _currentSolverInputs.EmptyInputs)
                {
                    if (DeleteIfInputIsEmpty)
                    {
                        AddRuntimeMessage(
                          GH_RuntimeMessageLevel.Remark,
                          "Main input(s) are empty. Any previously generated objects were deleted from the Tekla model.\n" +
                            "    > To preserve generated objects and their GUIDs when the input is empty, right-click this component and set 'Remove if input is empty' to 'false'.");
                        DeleteObjects(true, false); // Clear cache; set <c>clearOutput</c> to false or SolveInstance will break.
                    }
                    else
                    {
                        AddRuntimeMessage(
                          GH_RuntimeMessageLevel.Remark,
                          "Main input(s) are empty or not connected to anything.\n" +
                          "    > To remove any objects previously generated by this component from the Tekla model when the input is empty, right-click this component and set 'Remove if input is empty' to 'true'. Note that this means objects will get new GUIDs whenever they are regenerated.");
                        // Nulling the inputs makes the next line substitute an empty SolverInputs,
                        // which then takes the early exit.
                        _currentSolverInputs = null; // Reset inputs.
                    }
                }
                _currentSolverInputs = _currentSolverInputs ?? new SolverInputs(false, false); // Start fresh.
                // Null entries are removed before the emptiness check, so an input made only of
                // nulls also exits early.
                _currentSolverInputs.RemoveNulls();
                #region Exit early if there are no solver inputs at all or there are bad inputs
                // On the early exit, objects are removed only when DeleteOnInputModifications is
                // set; the icon and nickname are restored, and every solver is reset to its first
                // pass and marked finished so no spinner state remains.
                if (!_currentSolverInputs.Any() || _currentSolverInputs.BadInputs)
                {
                    if (DeleteOnInputModifications)
                        DeleteObjects(true, false);
                    SetIconOverride(Icon);
                    NickName = _componentNickName;
                    DestroyIconCache();
                    foreach (Solver solver in Solvers.SelectMany(s => s.Value))
                    {
                        solver.PassNumber = Solver.PassNumberEnum.First;
                        SolverService.IterationSolverFinished(solver);
                    }
                    return;
                }
                #endregion
                #region Create Tekla objects
                if (_modelObjectInputParam != null)
                {
                    GH_Structure<GH_Goo<ModelObject>> tsdInputTree;
                    // A failed read of the model object tree ends the solve without setting
                    // output.
                    if (!DA.GetDataTree(_modelObjectInputParam.Name, out tsdInputTree)) return;

                    // Every input model object is selected in Tekla, and the same flattened list
                    // is given to every solver input.
                    var objects = tsdInputTree.Select(g => g.Value).ToList();
                    // Select all model objects.
                    foreach (ModelObject mo in objects)
                        mo.Select();

                    // Hand off model objects to all solver inputs.
                    foreach (ISolverInput solverInput in _currentSolverInputs)
                        solverInput.ModelObjects = objects;
                }

                // Resetting to -1 means any type left unsolved in this call has all its solvers
                // finished and cleared in AfterSolveInstance.
                foreach (var tuple in Solvers)
                    LastIterationNumber[tuple.Key] = -1;
                var goo = new GH_Structure<TeklaModelObjectGoo>();

                // isFirst stays true until an input actually runs, so child handling attaches to
                // the first effective input.
                var isFirst = true;
                foreach (var solverInput in _currentSolverInputs)
                    if (SolveInstance(DA, solverInput, isFirst, ref goo))
                        isFirst = false;

                // The merged tree from all inputs is written once, at the index of the parameter
                // named like the model object output.
                if (HasModelObjectOutput)
                {
                    var outIndex = Params.IndexOfOutputParam(_modelObjectOutputParam.Name);
                    DA.SetDataTree(outIndex, goo);
                }
                #endregion
            }
            finally
            {
                SolverService.SolvingFinished();
            }
        }
        /// <summary>
        /// Solves one input with the solver for its type and the current iteration; returns false
        /// when the input is null or the solver is in its first pass with nothing shown and nothing
        /// to create.
        /// </summary>
        private bool SolveInstance(IGH_DataAccess DA, ISolverInput solverInput, bool isFirstSolverInput, ref GH_Structure<TeklaModelObjectGoo> output)
        {
            if (solverInput == null) return false;
            Type type = solverInput.GetModelObjectType();

            int i = DA.Iteration;
            // Example: iteration 0 gives the type, an underscore and the instance GUID, plus an
            // underscore and ExternalTriggerInstanceGuid when that is set; iteration 3 ends with
            // "_3".
            string debugId = type + "_" + this.InstanceGuid + (i <= 0 ? !string.IsNullOrWhiteSpace(ExternalTriggerInstanceGuid) ? "_" + ExternalTriggerInstanceGuid : "" : "_" + i);
            LastIterationNumber[type] = i;

            if (!Solvers.ContainsKey(type))
                Solvers.Add(type, new List<Solver>());
            // For example, DA.Iteration 2 with no solvers yet creates three solvers, each
            // registered with the service.
            while (Solvers[type].Count <= i)
            {
                Solver solver = new Solver(this);
                SolverService.AddSolver(solver);
                Solvers[type].Add(solver);
            }

            var modeler = Solvers[type][i];
            if (modeler.PassNumber == 0 && modeler.VisibleObjects.Count == 0 && solverInput.Count == 0)
                return false;

            // The flags are copied on each call so that changes made between solutions reach the
            // solver.
            modeler.NoGuidMapping = NoGuidMapping;
            modeler.NoCommits = NoCommits;

            SolverService.IterationSolverStarted(modeler);
            try
            {
                Action updateChildren = null;
                // Runs only for the first effective input at iteration 0: children still solving
                // are cancelled, which blocks until their background modeling stops, and a
                // delegate is built for the solver to call.
                if (isFirstSolverInput && i == 0) 
                {
                    #region Delete downstream objects on input modifications
                    Relationships.UpdateChildren();
                    foreach (var child in Relationships.ChildModelObjectComponents)
                        if (child.IsSolving)
                            child.CancelSolving();
                    updateChildren = () =>
                    {
                        // ToArray copies the children first; each child that deletes on input
                        // modifications gets this component as its solver lock and deletes its
                        // objects synchronously, keeping its output data.
                        foreach (var child in Relationships.ChildModelObjectComponents.ToArray())
                            if (child.DeleteOnInputModifications)
                            {
                                child.SetSolverLocks(this);
                                child.DeleteObjects(false, false);
                            }
                    };
                    #endregion
                }
                // Baking and external triggering always force synchronous solving, whatever the
                // Async setting.
                bool runAsync = Async && !_isBaking && !ExternalTrigger;
                if (!runAsync)
                {
                    modeler.Solve(solverInput, updateChildren, debugId);
                }
                else if (modeler.PassNumber == 0)
                {
                    #region Modeling will run async
                    // Background work starts only for a solver in its first pass; a solver already
                    // in its second pass skips both branches and goes straight to output and
                    // finishing.
                    SolverService.AsyncIterationSolvingStarted(modeler);
                    Action onFirstPassCompleted = null;
                    Action onSecondPassCompleted = null;
                    // Without model object output the pass callbacks stay null, so completion does
                    // not schedule a second pass from here.
                    if (HasModelObjectOutput)
                    {
                        // Under a shared lock, the first pass marks itself awaiting a second pass.
                        // If no other solver is running, the other solvers of this type move to
                        // the second pass, and the UI thread expires downstream objects and this
                        // component before requesting a new solution. The early return leaves this
                        // solver unfinished until its second pass completes.
                        onFirstPassCompleted = () =>
                        {
                            lock (Locks.SolverFinishedLock)
                            {
                                SolverService.AsyncIterationSolvingFinished(modeler);
                                modeler.AwaitsSecondPass = true;
                                if (!SolverService.OtherSolversRunning(modeler))
                                {
                                    // Pass to second pass.
                                    foreach (var iterationModeler in Solvers[type])
                                        if (iterationModeler != modeler)
                                            iterationModeler.PassNumber = Solver.PassNumberEnum.Second;
                                    Instances.DocumentEditor.Invoke((Action)(() =>
                                    {
                                        base.ExpireDownStreamObjects();
                                        ExpireSolution(false);
                                        TriggerNewSolution(debugId);
                                    }));
                                    return;
                                }
                                SolverService.IterationSolverFinished(modeler);
                            }
                        };
                        // Marks the iteration finished once the second pass completes.
                        onSecondPassCompleted = () => SolverService.IterationSolverFinished(modeler);
                    }
                    // On failure, the UI thread replaces the runtime messages with a warning
                    // naming the exception type and message, resets the solver to its first pass,
                    // marks it finished and requests a new solution.
                    Action<Exception> onFirstPassFailed = (e) => Instances.DocumentEditor.Invoke((Action)(() =>
                    {
                        ClearRuntimeMessages();
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, e.GetType() + ": " + e.Message);
                        modeler.PassNumber = Solver.PassNumberEnum.First;
                        SolverService.IterationSolverFinished(modeler);
                        TriggerNewSolution(debugId);
                    }));

                    modeler.SolveAsync(
                        solverInput,
                        updateChildren,
                        onFirstPassCompleted,
                        onSecondPassCompleted,
                        onFirstPassFailed,
                        debugId);
                    #endregion
                }

                if (HasModelObjectOutput)
                {
                    var objects = modeler.VisibleObjects.Select(o => new TeklaModelObjectGoo(o)).ToList();
                    // Each object is inserted at the path and index of the layout entry that
                    // ElementAtOrLast returns for its position; without a layout, objects are
                    // appended.
                    var outputStructure = GetOutputStructure(type);
                    if (outputStructure != null)
                    {
                        output = output ?? new GH_Structure<TeklaModelObjectGoo>();
                        for (int i1 = 0; i1 < objects.Count; i1++)
                        {
                            var obj = objects[i1];
                            var dataInfo = outputStructure.ElementAtOrLast(i1);
                            output.Insert(obj, dataInfo.Path, dataInfo.Index);
                        }
                    }
                    else
                    {
                        output.AppendRange(objects);
                    }
                }
                // While a background first pass is running, the spinner icon, the nickname suffix
                // and a message are shown, and the solver is left unfinished for the callbacks to
                // finish.
                if (runAsync && modeler.PassNumber == 0 && HasModelObjectOutput)
                {
                    SetIconOverride(Properties.Resources.Spinner);
                    NickName = _componentNickName + " ⭮";
                    DestroyIconCache(); // Making sure that the display updates.
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Blank, "Creating objects in Tekla Structures...");
                    return true;
                }

                #region Modeling is finished
                // Synchronous or second-pass completion restores the normal icon and nickname,
                // resets the solver to its first pass and marks it finished.
                SetIconOverride(Icon);
                NickName = _componentNickName;
                DestroyIconCache();
                modeler.PassNumber = Solver.PassNumberEnum.First;
                SolverService.IterationSolverFinished(modeler);
                #endregion
            }
            catch
            {
                // Resets the solver and marks it finished before rethrowing, so the service does
                // not keep counting it as running.
                modeler.PassNumber = Solver.PassNumberEnum.First;
                SolverService.IterationSolverFinished(modeler);
                throw;
            }

            return true;
        }

        /// <summary>
        /// Example: branch {0} with 3 items and branch {1} with 2 items give ({0},0), ({0},1),
        /// ({0},2), ({1},0), ({1},1); with manyToOne the result is ({0},0), ({1},0).
        /// </summary>
        internal void SetOutputStructure(IGH_Structure structure, bool manyToOne = false)
        {
            if (manyToOne)
                _outputStructure = structure.Paths.Select(p => new DataInfo(p, 0)).ToList();
            else
                _outputStructure = structure.Paths.SelectMany(p => Enumerable.Repeat(p, structure.get_Branch(p).Count).Select((r, i) => new DataInfo(r, i))).ToList();
        }
        internal void SetOutputStructure(IList structure, bool manyToOne = false)
        {
        }

        /// <summary>
        /// Keeps only the layout entries at the given positions; for example, indexes 0 and 2 of
        /// the list above give ({0},0) and ({0},2). Nothing is stored before a layout exists.
        /// </summary>
        internal void AddOutputStructureFilter(Type outputObjectType, IEnumerable<int> indexes)
        {
            if (_outputStructure != null)
            {
                _outputStructures = _outputStructures ?? new Dictionary<Type, IList<DataInfo>>();
                _outputStructures[outputObjectType] = _outputStructure.Where((p, i) => indexes.Contains(i)).ToList();
            }
        }
        /// <summary>
        /// Returns the type-specific layout when one exists, otherwise the shared layout, which may
        /// be null.
        /// </summary>
        internal IList<DataInfo> GetOutputStructure(Type type = null)
        {
            if (_outputStructures != null && type != null && _outputStructures.ContainsKey(type))
                return _outputStructures[type];
            else
                return _outputStructure;
        }

        protected override void BeforeSolveInstance()
        {
            base.BeforeSolveInstance();
        }

        /// <summary>
        /// Finishes solvers past the last iteration used: with last iteration 1 and four solvers,
        /// solvers 2 and 3 are reset, marked finished and, if they show objects, cleared with the
        /// same arguments DeleteObjects uses for asynchronous deletion.
        /// </summary>
        protected override void AfterSolveInstance()
        {
            foreach (var tuple in Solvers)
                foreach (var modeler in tuple.Value.Skip(LastIterationNumber[tuple.Key] + 1))
                {
                    modeler.PassNumber = Solver.PassNumberEnum.First;
                    SolverService.IterationSolverFinished(modeler);
                    if (modeler.VisibleObjects.Count > 0)
                        modeler.ClearObjectCache(true, true);
                }
            base.AfterSolveInstance();
        }

        /// <summary>
        /// Starts a new document solution once no other asynchronous solvers
        /// are running, moving every solver that awaits it to the second modeling pass.
        /// </summary>
        public void TriggerNewSolution(string debugId = null)
        {
            // Only when no background solvers are running apart from this component's children,
            // every solver awaiting a second pass in every registered service moves to its second
            // pass, and a new document solution is started without expiring all objects.
            if (!SolverServiceTracker.AsyncSolversAreRunningExceptChildren(this))
            {
                foreach (Solver solver in SolverServiceTracker.ComponentSolverServices.SelectMany(c => c.AllSolvers).Where(s => s.AwaitsSecondPass))
                {
                    solver.AwaitsSecondPass = false;
                    solver.PassNumber = Solver.PassNumberEnum.Second;
                }
                OnPingDocument().NewSolution(false);
            }
        }
        /// <summary>
        /// Cancels all active modeling passes associated with this component
        /// and waits until no asynchronous modeling is running.
        /// </summary>
        public void CancelSolving()
        {
            // Both values are fixed to false, so each solver is cancelled synchronously while
            // output data is kept, and the loop below always runs.
            bool async = false;
            bool clearOutput = false;

            foreach (Solver solver in Solvers.SelectMany(s => s.Value))
            {
                solver.PassNumber = Solver.PassNumberEnum.First;
                SolverService.AsyncIterationSolvingFinished(solver);
                solver.Cancel(async, clearOutput);
            }
            // Polls every 10 ms, blocking the calling thread until the service reports no
            // background solving.
            if (!async)
                while (SolverService.IsSolvingAsync)
                    Thread.Sleep(10);
        }
        /// <summary>
        /// Sets a lock to be used for all child solvers of this component.
        /// </summary>
        /// <param name="lockObject"></param>
        public void SetSolverLocks(object lockObject)
        {
            // A parent calls this on its children before deleting their objects, passing itself as
            // the lock object.
            foreach (Solver solver in Solvers.SelectMany(s => s.Value))
                solver.SetLockObject(lockObject);
        }
        /// <summary>
        /// Instructs all solvers in this component to clear their object cache.
        /// </summary>
        public void ClearObjectCache()
        {
            // Unlike DeleteObjects, this passes false as the second argument to each solver.
            foreach (List<Solver> solver in Solvers.Values)
                foreach (Solver modeler in solver)
                    modeler.ClearObjectCache(true, false);
        }
        /// <summary>
        /// Gets all objects that were generated by this component.
        /// </summary>
        /// <returns></returns>
        public ArrayList GetObjects()
        {
            // Collects the visible objects of every solver, across all types and iterations.
            ArrayList ret = new ArrayList();
            foreach (List<Solver> solver in Solvers.Values)
                foreach (Solver modeler in solver)
                    ret.AddRange(modeler.VisibleObjects);
            return ret;
        }
        /// <summary>
        /// Deletes all Tekla entities previously created by this component,
        /// optionally clearing its output data.
        /// </summary>
        public void DeleteObjects(bool async = true, bool clearOutput = false)
        {
            // Highlighting is cleared first; every solver then clears its objects with the given
            // async flag, and output data is cleared only on request.
            UnHighlightObjects();
            foreach (List<Solver> solver in Solvers.Values)
                foreach (Solver modeler in solver)
                    modeler.ClearObjectCache(async, true);
            if (clearOutput)
                ClearData();
        }

        /// <summary>
        /// Highlights objects that were generated by this component.
        /// </summary>
        public void HighlightObjects()
        {
            ModelInteractor.HighlightAsync(GetObjects());
        }

        /// <summary>
        /// Un-highlights objects that were generated by this component.
        /// </summary>
        public void UnHighlightObjects()
        {
            // Passes null instead of an object list to the highlighter.
            ModelInteractor.HighlightAsync(null);
        }

        #endregion
    }
}
