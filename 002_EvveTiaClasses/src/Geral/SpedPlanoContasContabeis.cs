/*
 * Maps rows of the SpedPlanoContasContabeis table in the DETNEW database to objects and offers
 * static helpers that read, change and reset them. Whole-object insert, edit and delete go through
 * DbHelper with this class as the type argument. The full listing goes through Gerenciador. The
 * lookups, the single-column update and the two resets build T-SQL text by hand and run it through
 * DAL, with caller-supplied text passed through EscaparTexto and column names through
 * EscaparCampo. RestaurarPadrao replaces the whole table with fourteen fixed accounts, and
 * RestaurarPadraoCfopCad points a fixed list of CFOPCad rows at account codes, every one of which
 * RestaurarPadrao inserts, so running it first keeps both tables in step.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using DalviZa.Db;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// Points the mapping at the DETNEW database in the SQL Server database..table form, with the
    /// schema left to the default. Every hand-written query below repeats the same "DETNEW.."
    /// prefix as literal text, so a change of database name has to be made in this attribute and in
    /// each of those query strings.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class SpedPlanoContasContabeis
    {
        #region uAccessoDeDados

        /// <summary>
        /// Two-character code kept as text. The default rows use '01', '03' and '09', so the
        /// leading zero is part of the value, and comparing it as a number would merge '03' with
        /// '3'.
        /// </summary>
        public string CodigoNaturezaConta { get; set; }

        /// <summary>
        /// Indicator letter held as text. Every default row written by RestaurarPadrao uses 'A'.
        /// Nothing in this class checks the letter, so whatever a caller sets is handed to DbHelper
        /// unchanged by NovoRegistro or EditarRegistro.
        /// </summary>
        public string IndicadorTipoConta { get; set; }

        /// <summary>
        /// Level kept as text. In every default row it equals the number of dot-separated segments
        /// in CodigoConta: code '1' has level '1', and a code such as '3.1.1.01.0001' has five
        /// segments and level '5'. The class neither derives nor checks this, so a caller who
        /// changes CodigoConta has to keep the level consistent.
        /// </summary>
        public string NivelConta { get; set; }

        /// <summary>
        /// Flagged with CHAVE_PRIMARIA for the mapping layer. ExistCodigoPlanoConta,
        /// AlterarRegistro and the CFOPCad batch all match on this value, and CodigoPlanoConta
        /// returns its largest value within a group. Because it is text, codes compare as strings:
        /// '4.1.2.01.0001' sorts above '3.2.1.04.0026' because the character '4' follows '3', not
        /// because of any numeric reading of the segments.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public string CodigoConta { get; set; }

        /// <summary>
        /// Free-text account name, stored in upper case with accents in the defaults. Names are not
        /// unique: 'REVENDA DE MERCARDORIAS' appears under both 4.1.2.01.0001 and 4.1.2.01.0002,
        /// which differ in group, nature code and CodigoContaCorrelRFB. For that reason every
        /// lookup in this class goes by CodigoConta, never by name.
        /// </summary>
        public string NomeConta { get; set; }

        /// <summary>
        /// Dotted code stored alongside CodigoConta. In the defaults it is '0' for the catch-all
        /// account '1' and a dotted code for every other row. Several accounts share one value:
        /// '3.01.01.03.01.02' is used by 3.1.1.01.0001, 3.1.1.01.0003, 3.1.1.01.0004 and
        /// 3.2.1.02.0001. It is therefore not a key, and no method here filters by it.
        /// </summary>
        public string CodigoContaCorrelRFB { get; set; }

        /// <summary>
        /// Group label that CodigoPlanoConta filters on. The defaults use only 'GERAL' and
        /// 'RECEITASISENTASPISCOFINS', both in upper case. CodigoPlanoConta upper-cases its
        /// argument before comparing, so groups stored in lower or mixed case would not be found
        /// under a case-sensitive collation.
        /// </summary>
        public string GrupoConta { get; set; }

        /// <summary>
        /// Prepares a value to sit between single quotes in a T-SQL literal by doubling each single
        /// quote, which T-SQL reads back as one quote. For example, D'AVILA becomes D''AVILA, and
        /// the literal 'D''AVILA' yields the text D'AVILA. Null comes back as null. When
        /// AppendFormat receives that null, the placeholder renders as an empty string, so callers
        /// end up comparing against or writing '' rather than SQL NULL.
        /// </summary>
        private static string EscaparTexto(string valor)
        {
            // Only the single quote is rewritten. Every other character, including line breaks and
            // accented letters such as Ç, passes through unchanged.
            return valor == null ? null : valor.Replace("'", "''");
        }

        /// <summary>
        /// Turns a column name into a bracket-quoted T-SQL identifier so AlterarRegistro can splice
        /// it into its Set clause. A closing bracket inside the name is doubled, which is how T-SQL
        /// reads a literal ] inside brackets: NomeConta becomes [NomeConta], and A]B becomes
        /// [A]]B]. A null name returns null, and StringBuilder.Append of a null string adds
        /// nothing.
        /// </summary>
        private static string EscaparCampo(string nomeCampo)
        {
            // Opening brackets are left as they are, because in T-SQL only ] ends a bracketed
            // identifier.
            return nomeCampo == null ? null : "[" + nomeCampo.Replace("]", "]]") + "]";
        }

        /// <summary>
        /// Returns the largest CodigoConta within a group, or an empty string when the group has no
        /// rows. Because codes are text, Max follows the collation's string order rather than
        /// numeric order. With the rows RestaurarPadrao writes, "geral" is upper-cased to GERAL,
        /// and the largest of its thirteen codes is '4.1.4.01.0001'. RECEITASISENTASPISCOFINS gives
        /// '4.1.2.01.0002', and any other group gives ''. A null argument throws
        /// NullReferenceException at ToUpper before any query is sent.
        /// </summary>
        public static string CodigoPlanoConta(string grupoConta)
        {
            // The statement is assembled piece by piece. Each fixed piece ends with a space so the
            // Select, From and Where clauses do not run together.
            StringBuilder sql = new StringBuilder();
            // Max over zero matching rows yields NULL, and Isnull replaces it with ''. The query
            // therefore always produces a string, and an empty group is reported as "" without
            // depending on how ExecuteScalar surfaces a database NULL.
            sql.Append("Select Isnull(Max(CodigoConta),'') ");
            sql.Append("From DETNEW..SpedPlanoContasContabeis ");
            // The group is upper-cased by the current culture's rules, quote-escaped and placed
            // inside quotes. For example, CodigoPlanoConta("geral") produces: Where GrupoConta =
            // 'GERAL'.
            sql.AppendFormat("Where GrupoConta = '{0}'", EscaparTexto(grupoConta.ToUpper()));

            // The single value the query yields is read through DAL.ExecuteScalar on a command
            // built by DAL.ObjectCommand, then converted with Convert.ToString. Because Isnull has
            // already replaced NULL, the result is a stored code or ''.
            return Convert.ToString(EvveTia.Classes.AcessoDados.DAL.ExecuteScalar(EvveTia.Classes.AcessoDados.DAL.ObjectCommand(sql.ToString())));
        }
       
        /// <summary>
        /// Reports whether any row has the given CodigoConta by counting matches and testing for
        /// more than zero, so it returns true for one row or for several. A null code is escaped to
        /// null, which AppendFormat renders as nothing, so the query tests codigoConta = '' instead
        /// of throwing. NovoRegistro does no lookup of its own before handing the object to
        /// DbHelper, so this is the way to see whether a code is already used.
        /// </summary>
        public static bool ExistCodigoPlanoConta(string codigoConta)
        {
            // Same statement-building pattern as CodigoPlanoConta, but counting rows instead of
            // taking a maximum. The code is not upper-cased: it is compared exactly as given,
            // subject to the column's collation.
            StringBuilder sql = new StringBuilder();
            // Count(*) without GROUP BY always returns exactly one row holding a number, zero when
            // nothing matches, so the scalar is never empty.
            sql.Append("Select Count(*) ");
            sql.Append("From DETNEW..SpedPlanoContasContabeis ");
            // The column is written as codigoConta in lower case. Whether that resolves to
            // CodigoConta depends on the database collation, as it does for the other hand-written
            // Where clauses on this column.
            sql.AppendFormat("Where codigoConta = '{0}'", EscaparTexto(codigoConta));

            // Convert.ToInt32 turns the count into an int. With the default rows,
            // ExistCodigoPlanoConta("3.2.1.04.0003") counts 1 and returns true, while "9.9" counts
            // 0 and returns false.
            return Convert.ToInt32(EvveTia.Classes.AcessoDados.DAL.ExecuteScalar(EvveTia.Classes.AcessoDados.DAL.ObjectCommand(sql.ToString()))) > 0;
        }

        /// <summary>
        /// Inserts the given object as a new row by handing it to DbHelper.ExecuteNonQueryObjeto
        /// with eTipoPersistencia.INSERIR. The type argument is this class, whose DataBase and
        /// Coluna attributes carry its table and key flag. The replication kind is NUNCA, and the
        /// last two arguments are null and true, exactly as in ExcluirRegistro and EditarRegistro,
        /// so the three methods differ only in the persistence kind.
        /// </summary>
        public static void NovoRegistro(SpedPlanoContasContabeis spedPlanoContasContabeis)
        {
            // A new DbHelper is built for each call and dropped when the method returns. None of
            // the three object-based methods keeps a helper instance between calls.
            DbHelper db = new DbHelper();
            // CodigoConta is the property flagged with CHAVE_PRIMARIA, so it should be filled in
            // before the call. ExistCodigoPlanoConta can confirm the code is unused first.
            db.ExecuteNonQueryObjeto<SpedPlanoContasContabeis>(spedPlanoContasContabeis, eTipoPersistencia.INSERIR, eTipoReplicacao.NUNCA, null, true);
        }

        /// <summary>
        /// Deletes the row for the given object through the same helper call as NovoRegistro, with
        /// eTipoPersistencia.EXCLUIR. CodigoConta is the only property carrying the key flag, so it
        /// is the value that identifies which account to remove. This method writes nothing to
        /// CFOPCad, so CFOPCad rows whose CodigoPlanoConta holds the deleted code keep that code.
        /// </summary>
        public static void ExcluirRegistro(SpedPlanoContasContabeis spedPlanoContasContabeis)
        {
            DbHelper db = new DbHelper();
            // Only the persistence kind differs from NovoRegistro's call. The replication kind
            // NUNCA and the trailing null and true are passed the same way.
            db.ExecuteNonQueryObjeto<SpedPlanoContasContabeis>(spedPlanoContasContabeis, eTipoPersistencia.EXCLUIR, eTipoReplicacao.NUNCA, null, true);
        }

        /// <summary>
        /// Writes the object's current property values back through the helper with
        /// eTipoPersistencia.EDITAR. AlterarRegistro changes one named column with a hand-built
        /// UPDATE, while this method passes the whole object, so every property of the object
        /// reaches the helper, not only the one that changed.
        /// </summary>
        public static void EditarRegistro(SpedPlanoContasContabeis spedPlanoContasContabeis)
        {
            DbHelper db = new DbHelper();
            // The object holds no separate record of its previous CodigoConta, so this path cannot
            // carry an old code alongside a new one. AlterarRegistro, which takes the row's code
            // as its own argument, can change the CodigoConta column of a known row.
            db.ExecuteNonQueryObjeto<SpedPlanoContasContabeis>(spedPlanoContasContabeis, eTipoPersistencia.EDITAR, eTipoReplicacao.NUNCA, null, true);
        }

        /// <summary>
        /// Sets one column, chosen by name at run time, to a text value on the row whose
        /// codigoConta matches, by building an UPDATE directly. For example,
        /// AlterarRegistro("NomeConta", "TELEFONE FIXO", "3.2.1.04.0003") builds: Update
        /// DETNEW..SpedPlanoContasContabeis Set [NomeConta]= 'TELEFONE FIXO' Where codigoConta =
        /// '3.2.1.04.0003'. If no row matches, the statement changes nothing.
        /// </summary>
        public static void AlterarRegistro(string nomeCampo,string valorCampo,string codigoConta)
        {
            // Unlike NovoRegistro, ExcluirRegistro and EditarRegistro, this method does not use
            // DbHelper or its replication argument. It sends its own SQL text through DAL.
            StringBuilder sql = new StringBuilder();
            sql.Append("Update DETNEW..SpedPlanoContasContabeis Set ");
            // A null nomeCampo makes EscaparCampo return null, and Append then adds nothing,
            // leaving Set followed directly by '='. A column name must always be supplied.
            sql.Append(EscaparCampo(nomeCampo));
            // The value is always written as a quoted text literal, so a non-text column relies on
            // the database converting it. A null valorCampo is written as '' rather than NULL, so
            // this method cannot set a column to NULL.
            sql.AppendFormat("= '{0}' ", EscaparTexto(valorCampo));
            // The trailing space on the previous piece separates the literal from Where.
            // CodigoConta carries the CHAVE_PRIMARIA flag, so the match targets a single account.
            // A null codigoConta turns into codigoConta = ''.
            sql.AppendFormat("Where codigoConta = '{0}'", EscaparTexto(codigoConta));

            // Runs as a non-query through DAL. No affected-row count is read here, so the caller
            // cannot tell whether a row was found. Call ExistCodigoPlanoConta first when that
            // matters.
            EvveTia.Classes.AcessoDados.DAL.ExecuteNonQuery(EvveTia.Classes.AcessoDados.DAL.ObjectCommand(sql.ToString()));
        }

        /// <summary>
        /// Returns the rows of the mapped table as objects, read by Gerenciador.SelectTable with
        /// this class as the type argument. No filter or ordering is applied here. A caller that
        /// needs ordered codes has to sort them, keeping in mind that CodigoConta sorts as text.
        /// </summary>
        public static List<SpedPlanoContasContabeis> ListaContas()
        {
            return EvveTia.Classes.AcessoDados.Gerenciador.SelectTable<SpedPlanoContasContabeis>();
        }

        /// <summary>
        /// Resets the table to a fixed default chart of fourteen accounts. A single DELETE empties
        /// the table, then fourteen INSERTs add the defaults: thirteen in group GERAL and one,
        /// 4.1.2.01.0002, in RECEITASISENTASPISCOFINS. Nothing is copied aside first, so any
        /// account added with NovoRegistro or changed afterwards is lost. After this call
        /// CodigoPlanoConta("GERAL") returns '4.1.4.01.0001'. CFOPCad is not touched here;
        /// RestaurarPadraoCfopCad is the step that points CFOPCad rows back at these codes.
        /// </summary>
        public static void RestaurarPadrao()
        {
            // The DELETE and all INSERTs travel as one command text with no explicit transaction
            // in it, so whether they succeed or fail together depends on how DAL runs the command.
            // The catch-all row has code '1', level '1' and nature '09'. Every other row is level
            // '5' with a five-segment code and nature '03', except 4.1.2.01.0002 with '01'. Each
            // INSERT lists all seven columns in the order the properties are declared, so adding a
            // column to the class means extending every INSERT that must supply it.
            EvveTia.Classes.AcessoDados.DAL.ExecuteNonQuery(EvveTia.Classes.AcessoDados.DAL.ObjectCommand(@"DELETE  FROM DETNEW..SpedPlanoContasContabeis
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('09', 'A', '1', '1', 'OUTROS', '0', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '1.2.3.01.0001', 'AQUISIÇÃO DE ATIVO IMOBILIZADO', '1.02.03.05.28', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.1.1.01.0001', 'COMPRAS DE MERCADORIAS PARA P/REVENDA', '3.01.01.03.01.02', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.1.1.01.0003', 'FRETES E CARRETOS MERC P/REVENDA', '3.01.01.03.01.02', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.1.1.01.0004', 'BONIFICAÇÃO RECEBIDA', '3.01.01.03.01.02', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.2.1.02.0001', 'DEVOLUÇÃO DE COMPRAS', '3.01.01.03.01.02', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.2.1.04.0001', 'AQUISIÇÃO DE ENERGIA ELETRICA', '3.01.01.07.01.36', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.2.1.04.0003', 'TELEFONE', '3.01.01.07.01.38', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.2.1.04.0015', 'GASOLINA E LUBRIFICANTES CONS', '3.01.01.07.01.19', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.2.1.04.0021', 'SERVIÇOS DE TERCEIROS', '3.01.01.07.01.04', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '3.2.1.04.0026', 'MATERIAL DE USO E CONSUMO', '3.01.01.09.01.99', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '4.1.2.01.0001', 'REVENDA DE MERCARDORIAS', '3.01.01.03.01.05', 'GERAL');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('01', 'A', '5', '4.1.2.01.0002', 'REVENDA DE MERCARDORIAS', '3.01.01.01.01.05', 'RECEITASISENTASPISCOFINS');
                                                            insert into DETNEW..SpedPlanoContasContabeis(CodigoNaturezaConta, IndicadorTipoConta, NivelConta, CodigoConta, NomeConta, CodigoContaCorrelRFB, GrupoConta) values('03', 'A', '5', '4.1.4.01.0001', 'DEVOLUÇÃO DE VENDAS', '3.01.01.01.02.01', 'GERAL'); "));
        }

        /// <summary>
        /// Writes a fixed CodigoPlanoConta into CFOPCad for a fixed list of CFOP values, one UPDATE
        /// per CFOP. Most CFOPs get '1', the catch-all account. A few get specific codes: for
        /// example, 1102, 2102, 1403 and 2403 get '3.1.1.01.0001'; 5102 and 5405 get
        /// '4.1.2.01.0001'; 5202 gets '3.2.1.02.0001'; and 1202 and 1411 get '4.1.4.01.0001'. CFOPs
        /// not listed keep their current value. A listed CFOP with no row in CFOPCad updates zero
        /// rows without failing.
        /// </summary>
        public static void RestaurarPadraoCfopCad()
        {
            // All UPDATEs are sent as one semicolon-separated command text, each matching the CFOP
            // column against a quoted text value. The remaining mappings other than '1' are: 1253
            // to 3.2.1.04.0001; 1303 to 3.2.1.04.0003; 1353 and 2353 to 3.1.1.01.0003; 1551 and
            // 2551 to 1.2.3.01.0001; 1556 and 2556 to 3.2.1.04.0026; 1653 to 3.2.1.04.0015; 1910
            // and 2910 to 3.1.1.01.0004; and 2933 to 3.2.1.04.0021. No CFOP is given
            // 4.1.2.01.0002, the only default account the batch leaves unused.
            EvveTia.Classes.AcessoDados.DAL.ExecuteNonQuery(EvveTia.Classes.AcessoDados.DAL.ObjectCommand(@"update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1000';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1100';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1101';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.1.1.01.0001'  where CFOP = '1102';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1111';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1113';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1116';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1117';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1118';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1120';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1121';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1124';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1125';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1126';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1150';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1151';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1152';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1153';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1154';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1200';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1201';
                                                    update detnew..CFOPCad set CodigoPlanoConta='4.1.4.01.0001'  where CFOP = '1202';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1203';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1204';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1205';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1206';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1207';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1208';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1209';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1250';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1251';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1252';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.2.1.04.0001'  where CFOP = '1253';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1255';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1256';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1257';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1300';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1301';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1302';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.2.1.04.0003'  where CFOP = '1303';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1304';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1305';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1306';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1350';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1351';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1352';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.1.1.01.0003'  where CFOP = '1353';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1354';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1355';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1356';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1360';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1400';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1401';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.1.1.01.0001'  where CFOP = '1403';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1406';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1407';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1408';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1410';
                                                    update detnew..CFOPCad set CodigoPlanoConta='4.1.4.01.0001'  where CFOP = '1411';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1414';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1415';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1450';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1451';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1452';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1500';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1501';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1503';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1504';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1505';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1506';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1550';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1.2.3.01.0001'  where CFOP = '1551';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1552';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1553';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1554';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1555';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.2.1.04.0026'  where CFOP = '1556';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1557';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1600';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1601';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1602';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1603';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1604';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1605';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1650';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1651';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1652';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.2.1.04.0015'  where CFOP = '1653';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1658';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1659';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1660';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1661';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1662';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1663';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1664';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1900';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1901';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1902';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1903';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1904';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1905';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1906';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1907';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1908';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1909';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.1.1.01.0004'  where CFOP = '1910';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1911';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1912';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1913';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1914';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1915';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1916';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1917';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1918';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1919';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1920';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1921';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1922';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1923';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1924';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1925';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1926';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1931';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1932';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1933';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '1949';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2000';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2100';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2101';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.1.1.01.0001'  where CFOP = '2102';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2111';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2113';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2116';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2117';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2118';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2120';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2121';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2122';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2124';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2125';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2126';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2150';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2151';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2152';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2153';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2154';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2200';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2201';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2202';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2203';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2204';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2205';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2206';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2207';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2208';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2209';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2250';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2251';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2252';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2253';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2254';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2255';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2256';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2257';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2300';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2301';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2302';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2303';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2304';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2305';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2306';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2350';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2351';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2352';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.1.1.01.0003'  where CFOP = '2353';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2354';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2355';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2356';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2400';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2401';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.1.1.01.0001'  where CFOP = '2403';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2406';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2407';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2408';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2409';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2410';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2411';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2414';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2415';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2500';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2501';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2503';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2504';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2505';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2506';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2550';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1.2.3.01.0001'  where CFOP = '2551';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2552';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2553';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2554';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2555';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.2.1.04.0026'  where CFOP = '2556';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2557';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2600';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2603';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2650';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2651';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2652';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2653';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2658';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2659';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2660';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2661';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2662';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2663';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2664';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2900';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2901';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2902';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2903';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2904';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2905';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2906';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2907';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2908';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2909';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.1.1.01.0004'  where CFOP = '2910';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2911';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2912';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2913';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2914';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2915';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2916';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2917';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2918';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2919';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2920';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2921';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2922';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2923';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2924';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2925';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2931';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2932';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.2.1.04.0021'  where CFOP = '2933';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '2949';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3000';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3100';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3101';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3102';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3126';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3127';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3200';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3201';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3202';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3205';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3206';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3207';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3211';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3250';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3251';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3301';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3350';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3351';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3352';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3353';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3354';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3356';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3500';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3503';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3550';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3551';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3553';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3556';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3650';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3651';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3652';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3653';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3900';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3930';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '3949';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5000';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5100';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5101';
                                                    update detnew..CFOPCad set CodigoPlanoConta='4.1.2.01.0001'  where CFOP = '5102';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5103';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5104';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5105';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5106';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5109';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5110';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5111';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5112';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5113';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5114';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5115';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5116';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5117';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5118';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5119';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5120';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5122';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5123';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5124';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5125';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5150';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5151';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5152';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5153';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5155';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5156';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5200';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5201';
                                                    update detnew..CFOPCad set CodigoPlanoConta='3.2.1.02.0001'  where CFOP = '5202';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5205';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5206';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5207';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5208';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5209';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5210';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5250';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5251';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5252';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5253';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5254';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5255';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5256';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5257';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5258';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5300';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5301';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5302';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5303';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5304';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5305';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5306';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5307';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5350';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5351';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5352';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5353';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5354';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5355';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5356';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5357';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5359';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5360';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5400';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5401';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5402';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5403';
                                                    update detnew..CFOPCad set CodigoPlanoConta='4.1.2.01.0001'  where CFOP = '5405';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5408';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5409';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5410';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5411';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5412';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5413';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5414';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5415';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5450';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5451';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5500';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5501';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5502';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5503';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5504';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5505';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5550';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5551';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5552';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5553';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5554';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5555';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5556';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5557';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5600';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5601';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5602';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5603';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5605';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5606';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5650';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5651';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5652';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5653';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5654';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5655';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5656';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5657';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5658';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5659';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5660';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5661';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5662';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5663';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5664';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5665';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5666';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5667';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5900';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5901';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5902';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5903';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5904';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5905';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5906';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5907';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5908';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5909';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5910';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5911';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5912';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5913';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5914';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5915';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5916';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5917';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5918';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5919';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5920';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5921';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5922';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5923';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5924';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5925';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5926';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5927';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5928';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5929';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5931';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5932';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5933';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '5949';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6000';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6101';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6102';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6103';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6104';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6105';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6106';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6107';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6108';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6109';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6110';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6111';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6112';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6113';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6114';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6115';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6116';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6117';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6118';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6119';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6120';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6122';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6123';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6124';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6125';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6150';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6151';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6152';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6153';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6155';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6156';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6200';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6202';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6205';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6206';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6207';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6208';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6209';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6210';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6250';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6251';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6252';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6255';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6256';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6257';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6258';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6300';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6301';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6302';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6303';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6304';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6305';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6306';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6307';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6350';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6351';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6352';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6353';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6354';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6355';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6356';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6357';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6359';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6360';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6400';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6401';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6402';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6403';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6404';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6408';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6409';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6410';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6411';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6412';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6413';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6414';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6415';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6500';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6501';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6502';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6503';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6504';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6505';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6550';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6551';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6552';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6553';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6554';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6555';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6556';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6557';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6600';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6603';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6650';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6651';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6652';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6653';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6654';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6655';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6656';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6657';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6658';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6659';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6661';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6662';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6663';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6664';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6665';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6666';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6667';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6901';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6902';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6903';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6904';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6905';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6906';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6907';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6908';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6909';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6910';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6911';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6912';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6913';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6914';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6915';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6916';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6917';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6918';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6919';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6920';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6921';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6922';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6923';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6924';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6925';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6929';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6931';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6932';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6933';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '6949';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7000';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7100';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7101';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7102';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7105';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7106';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7127';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7200';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7201';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7202';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7205';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7206';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7207';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7210';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7211';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7250';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7251';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7300';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7301';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7358';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7500';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7501';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7550';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7551';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7553';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7556';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7650';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7651';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7654';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7667';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7900';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7930';
                                                    update detnew..CFOPCad set CodigoPlanoConta='1'  where CFOP = '7949';"));
        }

        #endregion
    }
}
