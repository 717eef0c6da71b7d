// Stand-in for the host SDK: components that take init code typed when they are placed.
namespace Grasshopper.Kernel
{
    public partial interface IGH_InitCodeAware
    {
        void SetInitCode(string code);
    }

    public abstract partial class GH_Component
    {
        /// <summary>Gives the input the init code as a panel's text would.</summary>
        public void AssignInitCodeToInputParameter(int index, string code) =>
            Params.Input[index].GetType().GetMethod("SetPersistentData", new[] { typeof(object[]) })?.Invoke(Params.Input[index], new object[] { new object[] { code } });
    }
}
