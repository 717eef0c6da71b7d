namespace AllaTo.Tools
{
    /// <summary>The GUID map file: the GUIDs of a solver's objects, slot by slot.</summary>
    public class SerializedObjectContainer
    {
        public SerializedObjectContainerObject[] Objects { get; set; } = new SerializedObjectContainerObject[0];
    }

    public class SerializedObjectContainerObject
    {
        public string Guid { get; set; }
    }
}
