/*
 * Describes report parameters and turns them into an editable one-row grid. GerarParametroXml
 * pulls @-prefixed names out of a SQL text into an XML list, and GerarParametroGrid deserializes
 * such XML back into Parametros objects. It then builds a DataTable column and a GridEX column for
 * each one and binds a single empty row. Columns whose parameter has SubParametros get a lookup
 * button. The click handler uses the list stored in the column's Tag to run a lookup query and
 * writes the chosen value back into the cell. ValidarParametroGrid checks that row before the
 * report runs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using Janus.Windows.GridEX;
using EvveTia.Classes.Config;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Report
{
  /// <summary>
  /// One report parameter: its name, caption, .NET type name as text, an optional lookup SQL, and
  /// nested parameters that drive that lookup.
  /// </summary>
  public  class Parametros
    {

        public string NomeParametro { get; set; }
        public string LabelParametro { get; set; }
        public string TipoDado { get; set; }
        public string StringSql { get; set; }

        /// <summary>
        /// A non-empty list is what makes GerarParametroGrid add a lookup button to the column.
        /// </summary>
        public List<Parametros> SubParametros { get; set; }
      
        /// <summary>
        /// Starts every field non-null, so Count and string comparisons in the grid builders work
        /// on a parameter that never had them set.
        /// </summary>
        public Parametros()
        {
            NomeParametro = string.Empty;
            LabelParametro = string.Empty;
            TipoDado = string.Empty;
            StringSql = string.Empty;
            SubParametros = new List<Parametros>();
        }

      /// <summary>
      /// Builds one XML entry per @ token in the SQL; it returns an empty string when the SQL
      /// contains no @.
      /// </summary>
      public static string GerarParametroXml(string strSql)
      {
          // Line breaks become spaces so that a name at the end of a line is still split off as
          // its own token.
          strSql = strSql.Replace(System.Environment.NewLine, " ");
          StringBuilder sbXml = new StringBuilder();
          // Each space-separated token containing @ is taken whole, minus every @, so punctuation
          // touching the name stays in it. "WHERE Cod = @Cod AND D >= @Ini" gives Cod and Ini. A
          // name used twice produces two entries.
          List<string> lstNomeParametros = strSql.Split(' ').ToList().Where(l=>l.Contains("@")).Select(l=>l.Replace("@","")).ToList();
      // barraAspas ends up as a single double-quote character, used to quote the XML declaration's
      // attribute values.
      string barraAspas = string.Empty;
      barraAspas += "\"";
            if (lstNomeParametros.Count> 0)
            {
                sbXml.Append("<?xml version=" + barraAspas + "1.0" + barraAspas + " encoding=" + barraAspas + "utf-8" + barraAspas + "?> "  + System.Environment.NewLine);
                sbXml.Append("<ArrayOfParametros>" + System.Environment.NewLine);

                foreach (string nomeP in lstNomeParametros)
                {
                  
                    sbXml.Append("  <Parametros>" + System.Environment.NewLine);
                    sbXml.Append("    <NomeParametro>" + nomeP + "</NomeParametro>" + System.Environment.NewLine);
                    sbXml.Append("    <LabelParametro>" + nomeP + "</LabelParametro>" + System.Environment.NewLine);
                    // Every generated parameter starts as System.String, with its name as its
                    // label.
                    sbXml.Append("    <TipoDado>System.String</TipoDado>" + System.Environment.NewLine);                    
                    sbXml.Append("  </Parametros>" + System.Environment.NewLine);
                   
                }
                sbXml.Append("</ArrayOfParametros>");
            }
    
            string retorno = sbXml.ToString();
            return retorno;
        }

      /// <summary>
      /// Returns a fixed template for one nested Parametros element with placeholder values and no
      /// XML declaration, indented to sit inside a parent entry.
      /// </summary>
      public static string GerarSubParametroXml()
      {

          StringBuilder sbXml = new StringBuilder();

          sbXml.Append("      <Parametros>" + System.Environment.NewLine);
          sbXml.Append("        <NomeParametro>Nome</NomeParametro>" + System.Environment.NewLine);
          sbXml.Append("        <LabelParametro>Label</LabelParametro>" + System.Environment.NewLine);
          sbXml.Append("        <TipoDado>System.String</TipoDado>" + System.Environment.NewLine);
          sbXml.Append("        <StringSql>ScritpSql</StringSql>" + System.Environment.NewLine);
          sbXml.Append("      </Parametros>" + System.Environment.NewLine);

          return sbXml.ToString();
      }

      /// <summary>
      /// Rebuilds the grid from the XML: it drops existing columns, adds one DataColumn and one
      /// GridEXColumn per parameter, binds a single new row and hooks the button handler.
      /// </summary>
      public static  void GerarParametroGrid(string strXml, GridEX gridParametros)
      {
          List<Parametros> lstParametros = new List<Parametros>();
          strXml = strXml.Replace(System.Environment.NewLine, " ");
          lstParametros = SerializadorXml.DeserializeStringListT<Parametros>(strXml, "");

          DataTable dtParametros = new DataTable();

          string[] lstTipoDado = { "System.Int16", "System.Int32", "System.Int64", "System.Decimal", "System.float", "System.Double" };
            // ToList copies the column collection first, so removing columns does not alter the
            // sequence being iterated.
            gridParametros.RootTable.Columns.OfType<GridEXColumn>().ToList().ForEach(l=> gridParametros.RootTable.Columns.Remove(l));
      // add colunas
      foreach (Parametros pv in lstParametros)
      {
          DataColumn dtcam = new DataColumn();
          GridEXColumn gx = new GridEXColumn();

          
          // Only parameters with nested entries get a lookup button; its click is handled by
          // gridParametros_ColumnButtonClick.
          if (pv.SubParametros.Count > 0)
          {
              gx.ButtonStyle = ButtonStyle.PushButton;
              gx.ButtonImage = EvveTia.Properties.Resources.mini_search;
              gx.ButtonToolTipText = "Consulta " + pv.LabelParametro;
          }

          // Numeric type names get a spinner editor and default to 0, so they pass
          // ValidarParametroGrid without being touched.
          if (lstTipoDado.Contains(pv.TipoDado))
          {                             
              dtcam.DefaultValue = 0;
              gx.EditType = EditType.NumericUpDown;
              gx.UpDownMaximum = 999999999;
              gx.ButtonDisplayMode = CellButtonDisplayMode.Always;
          }
          else if (pv.TipoDado == "System.DateTime")
          {      
               // Date columns get no default value, so the cell stays DBNull and
               // ValidarParametroGrid rejects it until a date is typed.
               gx.FormatMode = FormatMode.UseIFormattable;
               gx.FormatString = "{0:dd/MM/yyyy}";
               gx.InputMask = "00/00/0000";
               gx.InvalidValueAction = Janus.Windows.GridEX.InvalidValueAction.Discard;
          }
          else if (pv.TipoDado == "System.Boolean")
          {
              dtcam.DefaultValue = true;
              gx.EditType = EditType.CheckBox;
         }
          else
          {
              dtcam.DefaultValue = string.Empty;              
          }

          dtcam.ColumnName = pv.NomeParametro;
          // TipoDado must be a type name Type.GetType can resolve, such as "System.Int32".
          dtcam.DataType = Type.GetType(pv.TipoDado);
          dtcam.Caption = pv.LabelParametro;
         
          dtParametros.Columns.Add(dtcam);
                    
          gx.DataMember = pv.NomeParametro ;
          gx.Caption = pv.LabelParametro;
          // Key is the parameter name; the click handler uses it to find the cell to write back
          // into.
          gx.Key = pv.NomeParametro;
          // The nested list rides on the column's Tag and is read back in the button handler.
          gx.Tag = pv.SubParametros;
          gridParametros.RootTable.Columns.Add(gx);
      }
      // Parameters are a single record, so the table holds exactly one row, which
      // ValidarParametroGrid and DataTableDinamico read as Rows[0].
      DataRow dr = dtParametros.NewRow();
     dtParametros.Rows.Add(dr);
     
     gridParametros.DataSource = dtParametros;
     gridParametros.MoveFirst();

     // Detaching before attaching keeps one handler even when the grid is rebuilt many times,
     // since removing an absent handler has no effect.
     gridParametros.ColumnButtonClick -= new ColumnActionEventHandler(gridParametros_ColumnButtonClick);
     gridParametros.ColumnButtonClick += new ColumnActionEventHandler(gridParametros_ColumnButtonClick);
       
      }

      /// <summary>
      /// Same column building as GerarParametroGrid, but for the lookup form's grid: no buttons, no
      /// Tag and no click handler.
      /// </summary>
      public static void GerarSubParametroGrid( GridEX gridParametros,List<Parametros> lstParametros)
      {
          DataTable dtParametros = new DataTable();

          string[] lstTipoDado = { "System.Int16", "System.Int32", "System.Int64", "System.Decimal", "System.float", "System.Double" };
          gridParametros.RootTable.Columns.Clear();

          // add colunas
          foreach (Parametros pv in lstParametros)
          {
              DataColumn dtcam = new DataColumn();
              GridEXColumn gx = new GridEXColumn();

              if (lstTipoDado.Contains(pv.TipoDado))
              {
                  dtcam.DefaultValue = 0;
                  gx.EditType = EditType.NumericUpDown;
                  gx.UpDownMaximum = 999999999;
                  gx.ButtonDisplayMode = CellButtonDisplayMode.Always;
              }
              else if (pv.TipoDado == "System.DateTime")
              {
                  gx.FormatMode = FormatMode.UseIFormattable;
                  gx.FormatString = "{0:dd/MM/yyyy}";
                  gx.InputMask = "00/00/0000";
                  gx.InvalidValueAction = Janus.Windows.GridEX.InvalidValueAction.Discard;
              }
              else if (pv.TipoDado == "System.Boolean")
              {
                  dtcam.DefaultValue = true;
                  gx.EditType = EditType.CheckBox;
              }
              else
              {
                  dtcam.DefaultValue = string.Empty;
              }

              dtcam.ColumnName = pv.NomeParametro;
              dtcam.DataType = Type.GetType(pv.TipoDado);
              dtcam.Caption = pv.LabelParametro;

              dtParametros.Columns.Add(dtcam);

              gx.DataMember = pv.NomeParametro;
              gx.Caption = pv.LabelParametro;
              gx.Key = pv.NomeParametro;              
              gridParametros.RootTable.Columns.Add(gx);
          }
          DataRow dr = dtParametros.NewRow();
          dtParametros.Rows.Add(dr);

          gridParametros.DataSource = dtParametros;
          gridParametros.MoveFirst();
      }

      /// <summary>
      /// Handles a lookup button. It takes the first nested entry with a StringSql. A query without
      /// @ runs directly in a selection form. A query with @ opens a form that first asks for its
      /// own parameters.
      /// </summary>
      private static void gridParametros_ColumnButtonClick(object sender, Janus.Windows.GridEX.ColumnActionEventArgs e)
      {
          GridEX grid = (GridEX)sender;
          List<Parametros> lstSub = grid.CurrentColumn.Tag as List<Parametros>;
          string strSql = lstSub.Where(l=>l.StringSql != null).ToList().FirstOrDefault().StringSql == null  ? string.Empty : lstSub.Where(l => l.StringSql != null).ToList().FirstOrDefault().StringSql;
          strSql = strSql.Replace(System.Environment.NewLine, " ");

          if (!strSql.Contains("@"))
          {
              FrmCons frmcons = new FrmCons();
              frmcons.DataSource = DAL.GetDataTable(CommandSql.Select(strSql));
              frmcons.ShowDialog();
              StringBuilder sbString = new StringBuilder();
              if (frmcons.RowsSelecionadas != null)
              {
                  foreach (GridEXRow gridrow in frmcons.RowsSelecionadas)
                  {
                      // Each selected row contributes the value of the column named by the first
                      // nested parameter, so rows with 3 and 7 build ",3,7".
                      sbString.Append("," + Convert.ToString(gridrow.Cells[lstSub[0].NomeParametro].Value));
                  }
              }

              if (sbString.Length > 0)
              {
                  // Drops the leading comma, leaving "3,7". DataTableDinamico later expands that
                  // list into separate SQL parameters.
                  sbString.Remove(0, 1);
                  string CampoEdit = grid.CurrentColumn.Key;
                  grid.CurrentRow.BeginEdit();
                  grid.CurrentRow.Cells[CampoEdit].Value = sbString.ToString();
                  grid.CurrentRow.EndEdit();
                  grid.UpdateData();
              }
          }
          else
          {

              // The nested parameters become their own input grid on frmView, and the SQL travels
              // on that grid's Tag.
              EvveTia.Classes.Forms.Report.frmView frmcons2 = new EvveTia.Classes.Forms.Report.frmView();
              GerarSubParametroGrid(frmcons2.gridParametrosView, lstSub);
              frmcons2.gridParametrosView.UpdateData();
              frmcons2.gridParametrosView.MoveFirst();
              frmcons2.gridParametrosView.Tag = strSql;
              frmcons2.ShowDialog();
              if (frmcons2.gridResultadoConsulta.RecordCount > 0)
              {
                  string CampoEdit = grid.CurrentColumn.Key;
                  grid.CurrentRow.BeginEdit();
                  // Copies from the result's current row the column with the same key as the
                  // edited column, so the lookup query must return a column named like the
                  // parameter.
                  grid.CurrentRow.Cells[CampoEdit].Value = frmcons2.gridResultadoConsulta.CurrentRow.Cells[CampoEdit].Value;
                  grid.CurrentRow.EndEdit();
                  grid.UpdateData();
              }
          }
      }


      /// <summary>
      /// Returns true when the first row is invalid, and false when every column passes. It stops
      /// at the first DBNull, or at the first date before 1 Jan 1900, after showing a message
      /// naming that column's caption.
      /// </summary>
      public static bool ValidarParametroGrid(DataTable dtb)
      {
          DataRow row = dtb.Rows[0];
          bool ret = false;
          foreach (DataColumn cm in dtb.Columns)
          {
              if (row[cm.ColumnName] == DBNull.Value)
              {
                  System.Windows.Forms.MessageBox.Show("Valor inválido para o Campo " + cm.Caption + " !!!", "Atenção", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                  ret = true;
                  break;
              }
              else if (cm.DataType == typeof(DateTime))
              {
                  if (Convert.ToDateTime(row[cm.ColumnName]) < new DateTime(1900, 1, 1))
                  {
                      System.Windows.Forms.MessageBox.Show("Valor inválido para o Campo " + cm.Caption + " !!!", "Atenção", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                      ret = true;
                      break;
                  }
              }
          }
          return ret;
      }


  }

}
