using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Text;

namespace DalviZa.Db
{
    /// <summary>
    /// Builds the SQL of an entity from its [DataBase] and [Coluna] attributes. Values always go
    /// in as parameters named after the column.
    /// </summary>
    public static class DataBaseExtensoes
    {
        /// <summary>Database prefix from [DataBase(NOME)], "SoldarenNEW.." when none is given.</summary>
        public static string GetDatabaseName<T>()
        {
            return GetDatabaseName(typeof(T));
        }

        public static string GetDatabaseName(Type tipo)
        {
            var db = tipo.GetCustomAttributes(typeof(DataBaseAttribute), true).OfType<DataBaseAttribute>().FirstOrDefault();
            return db?.NOME ?? "SoldarenNEW..";
        }

        /// <summary>Full table name: the prefix plus [DataBase(TABELA)] or the class name.</summary>
        public static string GetTableName(Type tipo)
        {
            var db = tipo.GetCustomAttributes(typeof(DataBaseAttribute), true).OfType<DataBaseAttribute>().FirstOrDefault();
            return GetDatabaseName(tipo) + (string.IsNullOrEmpty(db?.TABELA) ? tipo.Name : db.TABELA);
        }

        /// <summary>
        /// One Coluna per public property that is not NAO_MAPEADA, with NOME (the attribute's NOME
        /// or the property name) and VALOR (the current value).
        /// </summary>
        public static List<Coluna> GetFields<T>(this T obj)
        {
            var lista = new List<Coluna>();
            foreach (var pi in obj.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!pi.CanRead || pi.GetIndexParameters().Length > 0) continue;
                var attr = pi.GetCustomAttributes(typeof(Coluna), true).OfType<Coluna>().FirstOrDefault();
                if (attr != null && attr.NAO_MAPEADA) continue;
                lista.Add(new Coluna
                {
                    NOME = string.IsNullOrEmpty(attr?.NOME) ? pi.Name : attr.NOME,
                    CHAVE_PRIMARIA = attr?.CHAVE_PRIMARIA ?? false,
                    NAO_ATUALIZA_NULO = attr?.NAO_ATUALIZA_NULO ?? false,
                    CAMPO_NFE = attr?.CAMPO_NFE ?? string.Empty,
                    VALOR = pi.GetValue(obj, null)
                });
            }
            return lista;
        }

        /// <summary>Adds a parameter, DBNull for null.</summary>
        public static IDbCommand AddParametros(this IDbCommand comando, string nome, object valor)
        {
            var p = comando.CreateParameter();
            p.ParameterName = nome.StartsWith("@") ? nome : "@" + nome;
            p.Value = valor ?? DBNull.Value;
            comando.Parameters.Add(p);
            return comando;
        }

        /// <summary>
        /// The command that writes obj as persistencia says: INSERT of every mapped column, UPDATE
        /// of the non-key columns by the key, or DELETE by the key.
        /// </summary>
        public static IDbCommand GerarComando<T>(this T obj, eTipoPersistencia persistencia = eTipoPersistencia.INSERIR)
        {
            var campos = obj.GetFields();
            var tabela = GetTableName(obj.GetType());
            var comando = DbHelper.CriarComando("", 120);
            var chaves = campos.Where(c => c.CHAVE_PRIMARIA).ToList();
            var where = " WHERE " + string.Join(" AND ", chaves.Select(c => c.NOME + " = @" + c.NOME));
            switch (persistencia)
            {
                case eTipoPersistencia.INSERIR:
                    comando.CommandText = "INSERT INTO " + tabela + " (" + string.Join(", ", campos.Select(c => c.NOME)) +
                                          ") VALUES (" + string.Join(", ", campos.Select(c => "@" + c.NOME)) + ")";
                    campos.ForEach(c => comando.AddParametros(c.NOME, c.VALOR));
                    break;
                case eTipoPersistencia.ALTERAR:
                case eTipoPersistencia.PersisteInserirAtualizar:
                    var sets = campos.Where(c => !c.CHAVE_PRIMARIA && !(c.NAO_ATUALIZA_NULO && c.VALOR == null)).ToList();
                    comando.CommandText = "UPDATE " + tabela + " SET " + string.Join(", ", sets.Select(c => c.NOME + " = @" + c.NOME)) + where;
                    if (persistencia == eTipoPersistencia.PersisteInserirAtualizar)
                    {
                        comando.CommandText += "; IF @@ROWCOUNT = 0 " + obj.GerarComando(eTipoPersistencia.INSERIR).CommandText;
                        sets = campos.Where(c => !c.CHAVE_PRIMARIA).ToList();
                    }
                    sets.Concat(chaves).ToList().ForEach(c => comando.AddParametros(c.NOME, c.VALOR));
                    break;
                default:
                    comando.CommandText = "DELETE FROM " + tabela + where;
                    chaves.ForEach(c => comando.AddParametros(c.NOME, c.VALOR));
                    break;
            }
            return comando;
        }

        /// <summary>One command per item of the list.</summary>
        public static List<IDbCommand> GerarListaComandos<T>(this IEnumerable<T> lista, eTipoPersistencia persistencia = eTipoPersistencia.INSERIR)
        {
            return lista.Select(o => o.GerarComando(persistencia)).ToList();
        }

        /// <summary>Value of a key of SoldarenNEW..ConfigGeral, "" when the key is missing.</summary>
        public static string GetConfiguracaoGeral(this string chave)
        {
            var cmd = DbHelper.CriarComando("SELECT COALESCE(Valor_Cfg, '') FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg = @Chave", 120);
            cmd.AddParametros("@Chave", chave ?? "");
            return Convert.ToString(new DbHelper().ExecuteScalar(cmd));
        }

        /// <summary>Writes a key of SoldarenNEW..ConfigGeral (delete, then insert).</summary>
        public static void GravarConfigGeral(this string chave, string valor)
        {
            var db = new DbHelper();
            var delete = DbHelper.CriarComando("DELETE FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg = @Chave", 120);
            delete.AddParametros("@Chave", chave ?? "");
            var insert = DbHelper.CriarComando("INSERT INTO SoldarenNEW..ConfigGeral (Chave_Cfg, Valor_Cfg) VALUES (@Chave, @Valor)", 120);
            insert.AddParametros("@Chave", chave ?? "");
            insert.AddParametros("@Valor", valor ?? "");
            db.ExecuteNonQueryListaComandos(new List<IDbCommand> { delete, insert }, eTipoReplicacao.Nenhum, null, true);
        }

        /// <summary>Table name as callers give it; without a database prefix it is a DETNEW table.</summary>
        private static string Tabela(string tabela) => tabela.Contains(".") ? tabela : "DETNEW.." + tabela;

        /// <summary>MAX(campo) of the table, 0 when the table is empty.</summary>
        public static long GetMaxId(string tabela, string campo)
        {
            var cmd = DbHelper.CriarComando("SELECT COALESCE(MAX(" + campo + "), 0) FROM " + Tabela(tabela), 120);
            return Convert.ToInt64(new DbHelper().ExecuteScalar(cmd));
        }

        /// <summary>MAX(campo) of the table of obj's class.</summary>
        public static long GetMaxId<T>(this T obj, string campo)
        {
            return GetMaxId(GetTableName(obj.GetType()), campo);
        }

        /// <summary>How many rows of tabela have campo = valor (the rows that depend on valor).</summary>
        public static int GetCountOnForeignkey(string tabela, string campo, object valor)
        {
            var cmd = DbHelper.CriarComando("SELECT COUNT(*) FROM " + Tabela(tabela) + " WHERE " + campo + " = @Valor", 120);
            cmd.AddParametros("@Valor", valor);
            return Convert.ToInt32(new DbHelper().ExecuteScalar(cmd));
        }

        /// <summary>One "campo = @campo" condition per primary key column of obj.</summary>
        public static List<OperadorSql> GetListOperatorSql<T>(this T obj)
        {
            return obj.GetFields().Where(c => c.CHAVE_PRIMARIA)
                .Select(c => new OperadorSql { Field = c.NOME, Operador = "=", Valor = c.VALOR }).ToList();
        }

        /// <summary>Value of column i converted to the property's type; DBNull gives the type's default.</summary>
        public static object GetDataReaderColumnValues(this IDataReader dr, int i, PropertyInfo pi)
        {
            return DataBaseHelper.Converter(dr.GetValue(i), pi.PropertyType);
        }
    }

    /// <summary>A condition of a WHERE clause: Field Operador @Field.</summary>
    public class OperadorSql
    {
        public string Field { get; set; }
        public string Operador { get; set; }
        public object Valor { get; set; }
    }
}
