using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Threading;
using System.Windows.Forms;
using Tekla.Structures;
using Tekla.Structures.Dialog.UIControls.LocalizeForm;

namespace AllaTo.Catalog
{
    /// <summary>
    /// Provides a way to select a component and get the component name and number
    /// </summary>
    public partial class ComponentCatalogCustom : UserControl
    {
        private string selectedName = string.Empty;
        /// <summary>
        /// int.MinValue marks that nothing has been selected yet.
        /// </summary>
        private int selectedNumber = int.MinValue;

        /// <summary>
        /// Constructor
        /// </summary>
        public ComponentCatalogCustom()
        {
            this.InitializeComponent();
            this.selectedName = string.Empty;
            this.selectedNumber = int.MinValue;
        }

        /// <summary>
        /// Raised when the selectButton is clicked
        /// </summary>
        [Category("Buttons")]
        [Description("Raised when the Select button is clicked")]
        public event EventHandler SelectClicked;

        /// <summary>
        /// Raised when the selection has been done
        /// </summary>
        [Category("Buttons")]
        [Description("Raised when the selection has been done")]
        public event EventHandler SelectionDone;

        /// <summary>
        /// Gets or sets the selected component name
        /// </summary>
        public string SelectedName 
        { 
            get { return this.selectedName; }
            set { this.selectedName = value; }
        }

        /// <summary>
        /// Gets or sets the selected component number
        /// </summary>
        public int SelectedNumber 
        { 
            get { return this.selectedNumber; }
            set { this.selectedNumber = value; }
        }

        /// <summary>
        /// Localizes the control after the base class has loaded.
        /// </summary>
        /// <param name="eventArgs">Arguments for the event.</param>
        protected override void OnLoad(EventArgs eventArgs)
        {
            base.OnLoad(eventArgs);
            if (!this.DesignMode)
            {
                // Localize this control
                Localization.Localize(this);
            }
        }

        /// <summary>
        /// Open the Component Catalog and let the user make a selection.
        /// </summary>
        /// <param name="sender">Object that raised the event</param>
        /// <param name="args">Arguments of the event</param>
        void ShowPicker(object sender, EventArgs args)
        {
            // Runs on a worker thread because reading the pipe blocks until the catalog closes it.
            // IsBackground lets the application exit while the catalog is still open.
            var t = new Thread(() =>
            {
                // Try to resolve the full path of the Component Catalog Application
                var catalogAppPath = string.Empty;
                TeklaStructuresSettings.GetAdvancedOption("XSBIN", ref catalogAppPath);

                var catalogApp = new Process { StartInfo = { FileName = Path.Combine(catalogAppPath, "CatalogApplication.exe") } };
                using (catalogApp)
                {
                    // Create a new anonymous pipe to communicate with the Catalog Application
                    using (var pipe = new AnonymousPipeServerStream(PipeDirection.In, HandleInheritability.Inheritable))
                    {
                        // Start the process with right arguments; 
                        // --standalone for disabling PID and Model connection checks
                        // --picker for Component Catalog dialog mode,
                        // PipeIPC writes the selection to an anonymous pipe
                        catalogApp.StartInfo.Arguments = "--standalone --picker=PipeIPC," + pipe.GetClientHandleAsString();

                        // Must be false, so that the new process inherits the client handle named
                        // in the arguments.
                        catalogApp.StartInfo.UseShellExecute = false;
                        try
                        {
                            catalogApp.Start();
                        }
                        catch (Win32Exception)
                        {
                            // Execution goes on after this message. With no process holding the
                            // client end, the read below ends at once and is treated as a cancel.
                            MessageBox.Show("The Component Catalog cannot be shown in this version of Tekla Structures.");
                        }

                        // Close our end of the pipe
                        pipe.DisposeLocalCopyOfClientHandle();
                        try
                        {
                            var componentName = "";
                            var componentNumber = int.MinValue;

                            // Read in the messages coming through the pipe
                            using (var selectionReader = new StreamReader(pipe))
                            {
                                string selectedComponent;
                                // ReadLine returns null only after every writer has closed the
                                // pipe, so this loop waits until the catalog exits or closes its
                                // end. A line that parses as an int is the number and anything
                                // else is the name. Later lines overwrite earlier ones, so a name
                                // made only of digits would be taken as the number.
                                while ((selectedComponent = selectionReader.ReadLine()) != null)
                                {
                                    int number;
                                    if (int.TryParse(selectedComponent, out number))
                                    {
                                        componentNumber = number;
                                    }
                                    else
                                    {
                                        componentName = selectedComponent;
                                    }
                                }
                            }

                            // These fields are written on the worker thread before SelectionDone
                            // is raised, so handlers of that event see the new values.
                            this.selectedName = componentName;
                            // int.MinValue is never stored here. When no number line arrived,
                            // -100000 is stored instead, even if only a name came back.
                            this.selectedNumber = componentNumber != int.MinValue ? componentNumber : -100000;

                            // Neither a number nor a name arrived, for example because the dialog
                            // was closed or the process did not start. SelectionDone is then not
                            // raised.
                            var canceled = componentNumber == int.MinValue && string.IsNullOrEmpty(componentName);

                            // Invoke blocks this thread until the handlers finish on the UI
                            // thread, and it needs the control's handle to exist.
                            if (SelectionDone != null && !canceled)
                            {
                                // Raise SelectionDone on the UI thread, since we are in a background thread.
                                try
                                {
                                    this.Invoke(new MethodInvoker(() => SelectionDone.Invoke(sender, args)));
                                }
                                catch (InvalidOperationException)
                                {
                                    // The control or its handle is gone, so there is no UI thread to notify.
                                }
                            }
                        }
                        catch (IOException)
                        {
                            // Eat all IO exceptions, which propably comes from the pipe is broken.
                        }
                    }
                }
            }
            ) { IsBackground = true };
            
            t.Start();
        }

        /// <summary>
        /// Raise the SelectClicked event if there are subscribers to the event and show the 
        /// Component Catalog picker
        /// </summary>
        /// <param name="sender">The object that raised the event</param>
        /// <param name="eventArgs">Arguments for the event</param>
        private void OnSelectClicked(object sender, EventArgs eventArgs)
        {
            // Subscribers run synchronously, before the catalog is launched.
            if (this.SelectClicked != null)
            {
                this.SelectClicked(sender, eventArgs);
            }
            // Returns at once, and the result arrives later through SelectionDone.
            this.ShowPicker(sender, eventArgs);
        }
    }
}
