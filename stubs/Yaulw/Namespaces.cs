// Stand-in for Yaulw: the namespaces 022 CALVEZAMobile imports but takes nothing from. A namespace exists
// for a referencing assembly only through a type in it.
namespace Yaulw.Environment { internal static class NamespaceOnly { } }
namespace Yaulw.ProcessService { internal static class NamespaceOnly { } }
