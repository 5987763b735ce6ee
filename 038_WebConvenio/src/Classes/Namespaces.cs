// Namespaces named only in using lines of this part's pages; nothing is declared in them. An empty
// namespace is not carried in an assembly's metadata, so they are declared here, where the usings are.
namespace WebConvenio.DAL { }
namespace EvveTia.Classes.Comercial { }
namespace EvveTia.Classes.Convenio.DAL { }
namespace EvveTia.Classes.Convenio.DTO { }
