// Namespaces that files import while the types they need live elsewhere in the part.
namespace AllaTo.Goos { internal static class NamespaceMarker { } }
namespace AllaTo.Structs { internal static class NamespaceMarker { } }
namespace AllaTo.Data { internal static class NamespaceMarker { } }
namespace AllaTo.Forms { internal static class NamespaceMarker { } }
namespace AllaTo.Extensions { internal static class NamespaceMarker { } }
