// Callers of 002 import these namespaces of the library without using any of their members; a
// namespace exists in an assembly only through a type, so each holds one empty internal class.
namespace DalviZa.Extensoes { internal static class NamespaceExtensoes { } }
namespace DalviZa.Geral { internal static class NamespaceGeral { } }
namespace DalviZa.Logs { internal static class NamespaceLogs { } }
namespace DalviZa.Mensagens { internal static class NamespaceMensagens { } }
namespace DalviZa.WinControls { internal static class NamespaceWinControls { } }
