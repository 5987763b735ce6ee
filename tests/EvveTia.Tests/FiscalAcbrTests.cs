using System;
using System.Data.SqlClient;
using EvveTia.Classes.PortalNFE;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>File exchange with the NF-e monitor (ENTNFE.TXT / SAINFE.TXT in the configured folder).</summary>
    [Collection("Fiscal")]
    public class FiscalAcbrTests
    {
        public FiscalAcbrTests() => FiscalAmbiente.Iniciar();

        [Fact]
        public void AcbrMonitor_ReadsItsExchangeFolderFromTheSettingsOnSqlServerFirst()
        {
            // The folder (ConfigGeral W_DIRETORIOACBR) is read when the class is first used, before any file is written.
            var ex = Assert.Throws<TypeInitializationException>(() => AcbrMonitorNFE.TestaServico());
            Assert.IsType<SqlException>(ex.InnerException);
        }
    }
}
