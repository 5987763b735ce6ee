// Namespaces that files of this part import but that hold no type in this part.
namespace EvveTia.Classes.Validacoes { }
namespace EvveTia.Classes.Base { }
namespace EvveTia.Classes.Relatorios { }
namespace EvveTia.Classes.Cupom { }
namespace EvveTia.Classes.Utilidades { }
namespace EvveTia.Classes.Usuario { }
namespace EvveTia.Classes.Perifericos.Impressoras { }
namespace EvveTia.Classes.ObjetosBalcao.CFe.Util { }
namespace EvveTia.Classes.Notas.NFE.Utils { }
namespace EvveTia.Classes.Error { }
namespace EvveTia.Classes.DML.Produto { }
namespace EvveTia.Classes.ControleImpressoras { }
namespace EvveTia.Classes.Comum { }
namespace EvveTia.Classes.Computadores { }
namespace EvveTia.Controles.Caixa { }
namespace EvveTia.Classes.Tabelas { }
