// Stand-in for the geometry library's file dialogs: no window opens; a dialog answers with the
// path that the caller (the host example or a test) says the user picked, or cancels.
namespace Rhino.UI
{
    public abstract partial class FileDialogBase
    {
        /// <summary>The path the next dialog answers with; null means the user cancels.</summary>
        public static string NextAnswer { get; set; }
        public string DefaultExt { get; set; }
        public string FileName { get; set; }
        public string Title { get; set; }
        public string Filter { get; set; }

        protected bool Answer()
        {
            if (NextAnswer == null) return false;
            FileName = NextAnswer;
            NextAnswer = null;
            return true;
        }
    }

    public partial class OpenFileDialog : FileDialogBase
    {
        public bool ShowOpenDialog() => Answer();
    }

    public partial class SaveFileDialog : FileDialogBase
    {
        public bool ShowSaveDialog() => Answer();
    }
}
