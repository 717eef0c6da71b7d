namespace AllaTo.Components
{
    /// <summary>
    /// The profile-creating component that the menu's "lock object creators" names; its body is not
    /// in this source, so it stays abstract (not placeable).
    /// </summary>
    public abstract class CreateProfileComponent : TeklaComponentBase
    {
        protected CreateProfileComponent() : base(Tools.ParamInfos.CreateProfileComponent) { }
    }
}
