using System.Collections;
using System.Linq;
using System.Threading.Tasks;
using TSM = Tekla.Structures.Model;

namespace AllaTo.Tools
{
    /// <summary>The one link to the open model: its connection, commits and highlighting.</summary>
    public static class ModelInteractor
    {
        static TSM.Model _model;

        public static TSM.Model Model => _model ?? (_model = new TSM.Model());

        public static bool IsConnected()
        {
            try { return Model.GetConnectionStatus(); }
            catch { return false; }
        }

        public static bool CommitChanges() => IsConnected() && Model.CommitChanges();

        /// <summary>Selects the objects in the model's views in the background; null or nothing clears the selection.</summary>
        public static Task HighlightAsync(IEnumerable objects)
        {
            var list = new ArrayList((objects ?? new ArrayList()).Cast<object>().OfType<TSM.ModelObject>().ToList());
            return Task.Run(() => { if (IsConnected()) new TSM.UI.ModelObjectSelector().Select(list); });
        }
    }
}
