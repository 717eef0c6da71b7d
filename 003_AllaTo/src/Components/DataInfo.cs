namespace AllaTo.Components
{
    using Grasshopper.Kernel.Data;

    /// <summary>
    /// Data information of the component, namely the grafted branch and item path.
    /// </summary>
    public class DataInfo
    {
        /// <summary>
        /// The path of the set on the tree
        /// </summary>
        public GH_Path Path;

        /// <summary>
        /// The index in the tree branch.
        /// </summary>
        public int Index;

        /// <summary>
        /// Initializes a new instance of the <see cref="DataInfo" /> class.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="index">The index.</param>
        public DataInfo(GH_Path path, int index)
        {
            // The path is the branch in the tree; the index is the item's place within that
            // branch.
            this.Path = path;
            this.Index = index;
        }
    }
}
