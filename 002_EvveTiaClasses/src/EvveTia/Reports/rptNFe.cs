/*
 * Fills a printed layout for a Brazilian NF-e (electronic invoice) from data the caller places in
 * four public binding sources and two optional transport properties. rptNFe_BeforePrint reads the
 * header, issuer, recipient and item list from those sources. It writes formatted texts into named
 * cells, appends matching lot lines to item descriptions and rebinds the items. It also draws a
 * Code 128 barcode of the access key and loads a logo from the working directory. The header it
 * reads is kept in nF so the watermark can be cleared for any status other than "C", both at the
 * end of filling and in the AfterPrint handler. PageHeader_AfterPrint shrinks the page footer once
 * the printing system holds at least one page.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Notas.NFE;
using DevExpress.Utils;
using DevExpress.XtraPrinting.Drawing;
using DevExpress.XtraReports.UI;

namespace EvveTia.Reports
{
  public partial class rptNFe : XtraReport
  {
    /// <summary>
    /// Set from SourceCabNFe in rptNFe_BeforePrint and read by rptNFe_AfterPrint; while it is null
    /// the watermark is left as it is.
    /// </summary>
    private NFSaidaCab nF;
    private DetailBand Detail;
    private TopMarginBand TopMargin;
    private BottomMarginBand BottomMargin;
    private FormattingRule formattingRule1;
    private ReportHeaderBand ReportHeader;
    private PageHeaderBand PageHeader;
    private XRTable xrTable2;
    private XRTableRow xrTableRow8;
    private XRTableCell xrTableCell12;
    private XRTableRow xrTableRow7;
    private XRTableCell xrTableCell11;
    private XRTableRow xrTableRow4;
    private XRTableCell cellChaveNFe;
    private XRTableRow xrTableRow5;
    private XRTableCell xrTableCell7;
    private XRTableRow xrTableRow6;
    private XRTableCell xrTableCell10;
    private XRTable xrTable1;
    private XRTable xrTable3;
    private XRTableRow xrTableRow15;
    private XRTableCell xrTableCell33;
    private XRTableCell xrTableCell35;
    private XRTableRow xrTableRow14;
    private XRTableCell xrTableCell30;
    private XRTableCell cellAutorizacao;
    private XRTableRow xrTableRow13;
    private XRTableCell xrTableCell27;
    private XRTableCell xrTableCell28;
    private XRTableCell xrTableCell29;
    private XRTableRow xrTableRow12;
    private XRTableCell xrTableCell24;
    private XRTableCell xrTableCell25;
    private XRTableCell cellCnpjRemet;
    private XRPageInfo xrPageInfo2;
    private XRTableRow xrTableRow1;
    private XRLabel xrLabel1;
    private XRTableCell xrTableCell3;
    private XRLabel lblNumNFe2;
    private XRLabel xrLabel6;
    private XRLabel xrLabel7;
    private XRLabel xrLabel3;
    private XRLabel xrLabel2;
    private GroupHeaderBand GroupDadosGerais;
    private XRTable xrTable4;
    private XRTableRow xrTableRow16;
    private XRTableCell xrTableCell36;
    private XRTableRow xrTableRow2;
    private XRTableCell xrTableCell2;
    private XRTableCell xrTableCell4;
    private XRTableRow xrTableRow3;
    private XRTableCell xrTableCell5;
    private XRTableCell cellCnpjCpfDest;
    private XRTableRow xrTableRow9;
    private XRTableCell xrTableCell9;
    private XRTableCell xrTableCell13;
    private XRTableCell xrTableCell14;
    private XRTableRow xrTableRow10;
    private XRTableCell cellEnderDest;
    private XRTableCell xrTableCell16;
    private XRTableCell cellCepDest;
    private XRTableRow xrTableRow11;
    private XRTableCell xrTableCell18;
    private XRTableCell xrTableCell19;
    private XRTableCell xrTableCell31;
    private XRTableCell xrTableCell20;
    private XRTableRow xrTableRow17;
    private XRTableCell xrTableCell21;
    private XRTableCell xrTableCell22;
    private XRTableCell xrTableCell34;
    private XRTableCell xrTableCell23;
    private XRTable xrTable5;
    private XRTableRow xrTableRow19;
    private XRTableCell cellRec;
    private XRTableRow xrTableRow24;
    private XRTableCell xrTableCell52;
    private XRTableCell xrTableCell53;
    private XRTable xrTable6;
    private XRTableRow xrTableRow20;
    private XRTableCell xrTableCell42;
    private XRLabel xrLabel10;
    private XRLabel lblNumNFe1;
    private XRLabel xrLabel8;
    private XRTableRow xrTableRow18;
    private XRTableCell xrTableCell37;
    private XRTableCell xrTableCell39;
    private XRLine xrLine1;
    private XRTableCell xrTableCell41;
    private XRTableCell xrTableCell43;
    private XRTableCell xrTableCell44;
    private XRTableCell xrTableCell45;
    private XRTableCell xrTableCell46;
    private XRTableCell xrTableCell47;
    private XRTable xrTable7;
    private XRTableRow xrTableRow21;
    private XRTableCell xrTableCell40;
    private XRTableRow xrTableRow23;
    private XRTableCell txtFaturaDuplicata;
    private XRTable xrTable8;
    private XRTableRow xrTableRow22;
    private XRTableCell xrTableCell48;
    private XRTableRow xrTableRow27;
    private XRTableCell xrTableCell57;
    private XRTableCell xrTableCell58;
    private XRTableCell xrTableCell59;
    private XRTableCell xrTableCell60;
    private XRTableRow xrTableRow28;
    private XRTableCell xrTableCell61;
    private XRTableCell xrTableCell62;
    private XRTableCell xrTableCell63;
    private XRTableCell xrTableCell64;
    private XRTableRow xrTableRow29;
    private XRTableCell xrTableCell65;
    private XRTableCell xrTableCell66;
    private XRTableCell xrTableCell67;
    private XRTableCell xrTableCell68;
    private XRTableCell xrTableCell69;
    private XRTableRow xrTableRow30;
    private XRTableCell xrTableCell70;
    private XRTableCell xrTableCell71;
    private XRTableCell xrTableCell72;
    private XRTableCell xrTableCell73;
    private XRTableCell xrTableCell74;
    private XRTableCell xrTableCell49;
    private XRTableCell xrTableCell50;
    private XRTableCell xrTableCell51;
    private XRTableCell xrTableCell54;
    private XRTable xrTable9;
    private XRTableRow xrTableRow25;
    private XRTableCell xrTableCell55;
    private XRTableRow xrTableRow26;
    private XRTableCell xrTableCell56;
    private XRTableCell xrTableCell102;
    private XRTableCell xrTableCell100;
    private XRTableCell xrTableCell75;
    private XRTableCell xrTableCell98;
    private XRTableCell xrTableCell76;
    private XRTableRow xrTableRow31;
    private XRTableCell cellRazaoSocialTransp;
    private XRTableCell cellFretePorConta;
    private XRTableCell xrTableCell101;
    private XRTableCell cellPlacaVeiculoTransp;
    private XRTableCell cellUfVeiculoTransp;
    private XRTableCell cellCnpjTransp;
    private XRTableRow xrTableRow32;
    private XRTableCell xrTableCell80;
    private XRTableCell xrTableCell81;
    private XRTableCell xrTableCell82;
    private XRTableCell xrTableCell83;
    private XRTableRow xrTableRow33;
    private XRTableCell cellEnderecoTransp;
    private XRTableCell cellMunicipioTransp;
    private XRTableCell cellUfTransp;
    private XRTableCell cellInscrEstTransp;
    private XRTableRow xrTableRow34;
    private XRTableCell xrTableCell88;
    private XRTableCell xrTableCell89;
    private XRTableCell xrTableCell90;
    private XRTableCell xrTableCell104;
    private XRTableCell xrTableCell91;
    private XRTableCell xrTableCell92;
    private XRTableRow xrTableRow35;
    private XRTableCell cellQuantVolTransp;
    private XRTableCell cellEspecieTransp;
    private XRTableCell cellMarcaTransp;
    private XRTableCell cellNumVolTransp;
    private XRTableCell cellPesoBrutoTransp;
    private XRTableCell cellPesoLiquidoTransp;
    private GroupHeaderBand GroupProduto;
    private XRTable xrTable10;
    private XRTableRow xrTableRow36;
    private XRTableCell xrTableCell106;
    private XRTableRow xrTableRow37;
    private XRTableCell xrTableCell107;
    private XRTableCell xrTableCell108;
    private XRTableCell xrTableCell109;
    private XRTableCell xrTableCell110;
    private XRTableCell xrTableCell111;
    private XRTableCell xrTableCell118;
    private XRTableCell xrTableCell120;
    private XRTableCell xrTableCell122;
    private XRTableCell xrTableCell124;
    private XRTableCell xrTableCell126;
    private XRTableRow xrTableRow38;
    private XRTableCell xrTableCell112;
    private XRTableCell xrTableCell113;
    private XRTableCell xrTableCell114;
    private XRTableCell xrTableCell115;
    private XRTableCell xrTableCell116;
    private XRTableCell xrTableCell119;
    private XRTableCell xrTableCell121;
    private XRTableCell xrTableCell123;
    private XRTableCell xrTableCell125;
    private XRTableCell xrTableCell127;
    private XRTableCell xrTableCell128;
    private XRTableCell xrTableCell130;
    private XRTableCell xrTableCell133;
    private XRTableCell xrTableCell136;
    private XRTableCell xrTableCell129;
    private XRTableCell xrTableCell131;
    private XRTableCell xrTableCell134;
    private XRTableCell xrTableCell137;
    private XRTable xrTable11;
    private XRTableRow xrTableRow41;
    private XRTableCell xrTableCell150;
    private XRTableCell xrTableCell151;
    private XRTableCell xrTableCell152;
    private XRTableCell xrTableCell153;
    private XRTableCell xrTableCell154;
    private XRTableCell xrTableCell155;
    private XRTableCell xrTableCell156;
    private XRTableCell xrTableCell157;
    private XRTableCell xrTableCell158;
    private XRTableCell xrTableCell159;
    private XRTableCell xrTableCell160;
    private XRTableCell xrTableCell161;
    private XRTableCell xrTableCell162;
    private XRTableCell xrTableCell163;
    private PageFooterBand pageFooter;
    private XRTable tableDadosAdic;
    private XRTableRow xrTableRow39;
    private XRTableCell xrTableCell117;
    private XRTableRow xrTableRow40;
    private XRTableCell xrTableCell132;
    private XRTableCell xrTableCell135;
    private XRTableRow xrTableRow42;
    private XRTableCell xrTableCell164;
    private XRTableCell cellObsFisco;
    private XRTable tableSoftwhare;
    private XRTableRow xrTableRow43;
    private XRTableCell cellDataHoraImpressao;
    private XRTableCell cellSoftHouse;
    /// <summary>
    /// Must hold a List&lt;NFSaidaItens&gt; before filling; it is rebound to a copy whose
    /// descriptions carry the lot lines.
    /// </summary>
    public BindingSource SourceItensNFe;
    /// <summary>
    /// Read as EmpresaNf; any other content casts to null and filling then fails on first use.
    /// </summary>
    public BindingSource SourceEmitente;
    /// <summary>
    /// Read as Pessoa for the recipient's document number, postal code and address.
    /// </summary>
    public BindingSource SourceDestinatario;
    /// <summary>
    /// Read as NFSaidaCab; supplies the key, number, protocol, status and fiscal notes.
    /// </summary>
    public BindingSource SourceCabNFe;
    private XRPictureBox picCodBarra;
    private XRTable xrTable12;
    private XRTableRow xrTableRow44;
    private XRTableCell xrTableCell6;
    private XRPictureBox picLogoEmit;
    private XRTable xrTable13;
    private XRTableRow xrTableRow45;
    private XRTableCell cellRemetDado1;
    private XRTableRow xrTableRow48;
    private XRTableCell cellRemetDado2;
    private XRTableRow xrTableRow47;
    private XRTableCell cellRemetDado3;
    private XRTableRow xrTableRow46;
    private XRTableCell cellRemetDado4;
    private XRTableCell xrTableCell8;
    private XRTableCell xrTableCell15;
    private XRTableCell xrTableCell17;
    public BindingSource SourceLote;
    private PBM.FPop.ServicoSolicitacaoWSService servicoSolicitacaoWSService1;
    private System.ComponentModel.IContainer components = null;

    public rptNFe()
    {
      InitializeComponent();
      // Hooked here so the watermark check runs again after printing, on top of the direct call at
      // the end of rptNFe_BeforePrint.
      base.AfterPrint += rptNFe_AfterPrint;
    }

    /// <summary>
    /// Optional; when null the freight cell shows "0-EMITENTE" and the volume cells keep their
    /// layout text.
    /// </summary>
    public NFeTransporte TransporteVolumes { get; set; }

    /// <summary>
    /// Optional; when null the carrier cells keep their layout text.
    /// </summary>
    public Pessoa Transportadora { get; set; }

    private void PageHeader_AfterPrint(object sender, EventArgs e)
    {
      try
      {
        var bounds = new PointFloat {X = 0, Y = 3};
        // With no page yet the layout stays as designed; after that the additional-data table is
        // hidden, the software line moves to the top of the footer and the footer shrinks to 15
        // units. Any exception here is swallowed, so a failure only leaves the footer unchanged.
        if (base.PrintingSystem.PageCount > 0)
        {
          tableDadosAdic.Visible = false;
          tableSoftwhare.LocationFloat = bounds;
          pageFooter.HeightF = 15;
        }
      }
      catch
      {
      }
    }

    private void rptNFe_AfterPrint(object sender, EventArgs e)
    {
      // The watermark text survives only when the header status is "C" or no header has been read
      // yet.
      if (nF != null && nF.Status != "C")
        Watermark.Text = string.Empty;
    }

    private void rptNFe_BeforePrint(object sender, System.Drawing.Printing.PrintEventArgs e)
    {
      // Any exception stops filling and is passed on to the caller, so no partly filled
      // document prints.
      try
      {
        // A null item source makes the List constructor below throw, which propagates through the
        // rethrow.
        var itens = SourceItensNFe.DataSource as List<NFSaidaItens>;
        SourceItensNFe.DataSource = null;
        // The copy holds the same item objects, so the lot text appended to descriptions also
        // shows up in the caller's items.
        var limpaitens = new List<NFSaidaItens>(itens);

        var empresa = SourceEmitente.DataSource as EmpresaNf;
        var pessoa = SourceDestinatario.DataSource as Pessoa;
        // Issuer, recipient and header are used without null checks; a source holding the wrong
        // type fails with a null reference.
        var nfe = SourceCabNFe.DataSource as NFSaidaCab;
        nF = nfe;

        cellRec.Text = $"RECEBEMOS DE {empresa.RazaoSocial.ToUpper()}" +
                       " OS PRODUTOS/SERVIÇOS CONSTANTES DA NFe INDICADA AO LADO";

        // Protocol number, two spaces, then the authorization timestamp as dd/MM/yyyy HH:mm:ss.
        cellAutorizacao.Text = $"{nfe.NumProtAut}  {nfe.DataHoraRecAut.ToDateTime():dd/MM/yyyy HH:mm:ss}";
        cellRemetDado1.Text = $"{empresa.Endereco} Nº {empresa.NumCasa}";
        cellRemetDado2.Text = empresa.Bairro;
        cellRemetDado3.Text = $"{empresa.NomeCidade}-{empresa.UF}";
        cellRemetDado4.Text = $"CEP: {empresa.CEP}" + $"  FONE: {empresa.Telefone}";

        // Accumulates lot lines; it is reset only after being appended, so text of 30 characters
        // or fewer is carried forward into the next matching lot, even one on a later item.
        var sLote = "";
        foreach (var linhaItem in limpaitens)
        {
          // Items without a lot list are left untouched.
          if (linhaItem.ProdLotes == null) continue;
          foreach (var lote in linhaItem.ProdLotes)
          {
            // Lots whose product code differs from the item's are skipped. Each match adds a new
            // line with lot number, manufacture date, expiry date and quantity.
            if (lote.CodProduto == linhaItem.CodProduto)
              sLote +=
                $"{Environment.NewLine}LT:{lote.NumLote} F:{lote.DataFabr.ToShortDateString()} V:{lote.DataValidade.ToShortDateString()} QTDE.:{lote.QuantLote}";

            // With ten-character short dates a single lot line is already past 30 characters, so
            // normally each matching lot is appended to the description as soon as it is built.
            if (lote.CodProduto != linhaItem.CodProduto || sLote.Length <= 30) continue;
            linhaItem.DescricaoProduto += sLote;
            sLote = string.Empty;
          }
        }

        // The source was emptied before the descriptions were edited; binding the copy now makes
        // the detail band use the edited descriptions.
        SourceItensNFe.DataSource = limpaitens;


        // Splits the access key into groups of four with a space after each full group; a
        // 44-character key gives 11 groups, 55 characters with a trailing space.
        var count = 0;
        var chaveNfe = string.Empty;
        for (var i = 0; i <= nfe.ChaveNFE.Length - 1; i++)
        {
          count++;
          chaveNfe += nfe.ChaveNFE.Substring(i, 1);
          if (count != 4) continue;
          count = 0;
          chaveNfe += " ";
        }

        cellChaveNFe.Text = chaveNfe;

        // A 14-character value is formatted as a CNPJ, any other length as a CPF. Going through
        // UInt64 restores leading zeros: "00012345678" becomes 12345678 and prints as
        // 000.123.456-78. A value with non-digit characters makes Convert.ToUInt64 throw.
        cellCnpjCpfDest.Text = pessoa.Cpf.Length == 14
          ? Convert.ToUInt64(pessoa.Cpf).ToString(@"00\.000\.000\/0000\-00")
          : Convert.ToUInt64(pessoa.Cpf).ToString(@"000\.000\.000\-00");
        // The issuer's CNPJ always gets the 14-digit mask.
        cellCnpjRemet.Text = Convert.ToUInt64(empresa.Cnpj).ToString(@"00\.000\.000\/0000\-00");
        // Both number labels get the same text; 1234 prints as "Nº 000.001.234".
        lblNumNFe1.Text = "Nº "
                          + Convert.ToUInt64(nfe.NumNF).ToString("000'.'000'.'000");
        lblNumNFe2.Text = "Nº "
                          + Convert.ToUInt64(nfe.NumNF).ToString("000'.'000'.'000");

        // The postal code is cleaned, turned into a number and masked, so 12345678 prints as
        // 12345-678.
        cellCepDest.Text = pessoa.CEP.RemoverAcentos().ToInt64().ToString(@"00000-000");
        cellEnderDest.Text = pessoa.Endereco + " Nº " + pessoa.NumCasa;

        // Renderiza o codigo de barra
        var bc = new BarcodeLib.Barcode();
        // Fixed image size in pixels for the barcode picture box.
        const int width = 310;
        const int height = 54;
        bc.Alignment = BarcodeLib.AlignmentPositions.LEFT;
        // Code 128 subset C encodes pairs of digits, so the trimmed key is expected to be numeric
        // with an even length.
        var type = BarcodeLib.TYPE.CODE128C;
        // The image is drawn black on white and left-aligned inside the 310 by 54 area.
        var img = bc.Encode(type, nfe.ChaveNFE.Trim(), Color.Black, Color.White, width, height);
        picCodBarra.Image = img;

        // Freight modes "0", "1" and "2" map to fixed labels; any other mode leaves the cell's
        // layout text, while a missing transport object defaults to the issuer.
        if (TransporteVolumes != null)
          switch (TransporteVolumes.ModFrete)
          {
            case "0":
              cellFretePorConta.Text = "0-EMITENTE";
              break;
            case "1":
              cellFretePorConta.Text = "1-DEST/REMET";
              break;
            case "2":
              cellFretePorConta.Text = "2-TERCEIROS";
              break;
          }
        else
          cellFretePorConta.Text = "0-EMITENTE";

        // Uses the local clock at the moment of filling, to the minute.
        cellDataHoraImpressao.Text = "DATA E HORA DA IMPRESSÃO:" + DateTime.Now.ToString("dd/MM/yyyy HH:mm");
        // Only for nature-of-operation code 9 is the cell replaced with the trimmed, upper-cased
        // additional information; otherwise it keeps its existing text.
        if (nfe.CodNatOper == 9)
          cellObsFisco.Text = nfe.InfAdicionais.Trim().ToUpper().RemoverAcentos();

        // The message is appended on a new line only when it is non-empty; a null message adds
        // nothing, since concatenating null yields an empty string.
        cellObsFisco.Text += (nfe.xMsn?.Length > 0 ? Environment.NewLine : "") + nfe.xMsn;

        // Name, address and city are upper-cased without null checks, so each must be set when a
        // carrier is given.
        if (Transportadora != null)
        {
          cellRazaoSocialTransp.Text = Transportadora.Nome.ToUpper();
          cellCnpjTransp.Text = Transportadora.Cpf;
          cellEnderecoTransp.Text = Transportadora.Endereco.ToUpper();
          cellMunicipioTransp.Text = Transportadora.NomeCidade.ToUpper();
          cellUfTransp.Text = Transportadora.UF;
          cellInscrEstTransp.Text = Transportadora.IE;
        }

        // Only positive amounts and non-blank texts overwrite cells, so zero or blank values leave
        // the layout text visible. Especie, Marca, PlacaVeiculo and UFVeiculo are trimmed without
        // null checks.
        if (TransporteVolumes != null)
        {
          if (TransporteVolumes.QuantVolumes > 0)
            cellQuantVolTransp.Text = TransporteVolumes.QuantVolumes.ToString();
          if (TransporteVolumes.Especie.Trim().Length > 0)
            cellEspecieTransp.Text = TransporteVolumes.Especie.Trim().ToUpper();
          if (TransporteVolumes.Marca.Trim().Length > 0)
            cellMarcaTransp.Text = TransporteVolumes.Marca.Trim().ToUpper();
          if (TransporteVolumes.NumeroVolumes > 0)
            cellNumVolTransp.Text = TransporteVolumes.NumeroVolumes.ToString();
          if (TransporteVolumes.PesoBruto > 0)
            cellPesoBrutoTransp.Text = TransporteVolumes.PesoBruto.ToString();
          if (TransporteVolumes.PesoLiquido > 0)
            cellPesoLiquidoTransp.Text = TransporteVolumes.PesoLiquido.ToString();
          if (TransporteVolumes.PlacaVeiculo.Trim().Length > 0)
            cellPlacaVeiculoTransp.Text = TransporteVolumes.PlacaVeiculo.Trim();
          if (TransporteVolumes.UFVeiculo.Trim().Length > 0)
            cellUfVeiculoTransp.Text = TransporteVolumes.UFVeiculo.Trim();
        }


        // The logo is looked up in the process's current directory, not the executable's folder,
        // so it depends on where the program was started.
        var caminho = Directory.GetCurrentDirectory() + @"\logoEmpresa.jpg";
        // Without the file the picture box keeps whatever image it already had. Image.FromFile
        // keeps the file open while the image is in use.
        if (File.Exists(caminho))
          picLogoEmit.Image = Image.FromFile(caminho);
      }
      catch
      {
        throw;
      }

      // Applies the watermark rule right after filling, using the header just stored in nF; the
      // handler ignores its arguments.
      rptNFe_AfterPrint(e, e);
    }

    protected override void Dispose(bool disposing)
    {
      // Components created by the designer are released only on an explicit dispose, not during
      // finalization.
      if (disposing && components != null)
      {
        components.Dispose();
      }

      base.Dispose(disposing);
    }
  }
}
