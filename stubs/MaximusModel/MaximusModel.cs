// Stands in for the MaximusModel library (model classes of the Max system): only the namespaces that
// 002's files import and the one attribute they use.
using System;

namespace MaximusModel { internal static class NamespaceMarker { } }
namespace MaximusModel.Complementos { internal static class NamespaceMarker { } }
namespace MaximusModel.Nfe.Produto { internal static class NamespaceMarker { } }
namespace MaximusModel.Entidades { internal static class NamespaceMarker { } }
namespace MaximusModel.Cte.Enum { internal static class NamespaceMarker { } }

namespace MaximusModel.Annotations
{
    /// <summary>Marks a method that raises PropertyChanged (an annotation for code tools only).</summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class NotifyPropertyChangedInvocatorAttribute : Attribute
    {
        public NotifyPropertyChangedInvocatorAttribute() { }
        public NotifyPropertyChangedInvocatorAttribute(string parameterName) { }
    }
}

// Maximus.Global (the Maximus system's global settings): 002 imports the namespace and uses nothing of it.
namespace Maximus.Global { internal static class NamespaceMarker { } }
