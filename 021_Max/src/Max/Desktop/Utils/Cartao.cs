// FrmDownloadXmlNFe imports this namespace without using any of its members; a namespace exists
// in an assembly only through a type.
namespace Max.Desktop.Utils.Cartao { internal static class NamespaceCartao { } }
