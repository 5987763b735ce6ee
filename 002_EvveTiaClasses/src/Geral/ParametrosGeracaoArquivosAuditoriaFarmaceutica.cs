/*
 * Plain holder of the settings used to generate pharmaceutical audit files: a date range, target
 * company, store scope, prescriber filter and file type.
 */
using System;

namespace EvveTia.Classes.Geral
{
    public class ParametrosGeracaoArquivosAuditoriaFarmaceutica
    {
        public DateTime DataInicial { get; set; }
        public DateTime DataFinal { get; set; }
        public EnumEmpresasAuditoriaFarmaceutica EmpresaAuditoriaFarmaceutica { get; set; }
        public bool GerarArquivosDeTodasLojas { get; set; }
        public bool ApenasPrescritoresComCRM { get; set; }
        public EmpresaNf Empresa { get; set; }
        public EnumTipoDeArquivosAuditoriaFinanceira TipoArquivosAuditoriaFinanceira { get; set; }
    }
}
