/*
 * Plugs log-file parsing into the System.Data.SQLite virtual table mechanism, so a parsed log can
 * be queried like a table. Create and Connect build a ParsingModuleVirtualTable from the module
 * arguments; its constructor opens an ILogParserInputContext through ParsingReaderFactory, and the
 * reader's fields become the declared schema. Open resets the reader when it supports IResetReader
 * and wraps it in a cursor that reads the first record at once. Eof, Next, Column and RowId then
 * walk that reader one record at a time. The table owns the single reader that all its cursors
 * share, and closes it when it is disposed on Disconnect or Destroy.
 */
using AlreLor.LogParser.InputFormats;
using System;
using System.Data.Common;
using System.Data.SQLite;
using System.Text;

namespace AlreLor.UniversalLogParser.Common
{
    /// <summary>
    /// A SQLite module that parses log files and exposes them as virtual tables.
    /// </summary>
    public class ParsingModule : SQLiteModuleCommon
    {
        /// <summary>
        /// The name passed to the base must match the USING ParsingModule(...) clause that
        /// QueryBuilder.GetCreateVirtualTableStatement writes.
        /// </summary>
        public ParsingModule() : base("ParsingModule")
        {
        }

        /// <summary>
        /// There is no transaction state to start, so the call always reports success.
        /// </summary>
        public override SQLiteErrorCode Begin(SQLiteVirtualTable table)
        {
            return SQLiteErrorCode.Ok;
        }

        public override SQLiteErrorCode Close(SQLiteVirtualTableCursor cursor)
        {
            // Each cursor callback first casts to the module's own cursor type and reports a
            // type-mismatch error instead of throwing when the cast fails.
            ParsingModuleVirtualCursor parsingModuleVirtualCursor = cursor as ParsingModuleVirtualCursor;
            if (parsingModuleVirtualCursor == null)
                return CursorTypeMismatchError(cursor, typeof(ParsingModuleVirtualCursor));
            // After this, MoveNext and Current on the cursor throw InvalidOperationException
            // through CheckClosed, because the reader reference is gone.
            parsingModuleVirtualCursor.Close();
            return SQLiteErrorCode.Ok;
        }

        protected SQLiteErrorCode CursorEndOfEnumeratorError(SQLiteVirtualTableCursor cursor)
        {
            SetCursorError(cursor, "already hit end of enumerator");
            return SQLiteErrorCode.Error;
        }

        public override SQLiteErrorCode Column(SQLiteVirtualTableCursor cursor, SQLiteContext context, int index)
        {
            ParsingModuleVirtualCursor parsingModuleVirtualCursor = cursor as ParsingModuleVirtualCursor;
            if (parsingModuleVirtualCursor == null)
                return CursorTypeMismatchError(cursor, typeof(ParsingModuleVirtualCursor));
            // Past the end the reader holds no current record, so the value is refused and an
            // error is set on the cursor.
            if (parsingModuleVirtualCursor.EndOfEnumerator)
                return CursorEndOfEnumeratorError(cursor);
            ILogParserInputContext reader = parsingModuleVirtualCursor.Current;
            // Index values line up with the declared columns because GetSqlForDeclareTable walks
            // the same reader fields by the same index.
            object obj = reader.GetValue(index);
            if (obj == null)
            {
                context.SetNull();
                return SQLiteErrorCode.Ok;
            }
            // The SQLite type comes from the declared field type, not from the runtime object; for
            // example an Integer field holding the int 42 is returned as the 64-bit integer 42.
            FieldType fieldType = (FieldType)reader.GetFieldType(index);
            switch (fieldType)
            {
                case FieldType.Integer:
                    context.SetInt64(Convert.ToInt64(obj));
                    break;
                case FieldType.Double:
                    context.SetDouble(Convert.ToDouble(obj));
                    break;
                case FieldType.DateTime:
                    // DateTime values are returned as ISO 8601 "o" text such as
                    // 2024-01-02T03:04:05.0000000; the QueryBuilder date filter writes its bound
                    // in the same form.
                    context.SetString(((DateTime)obj).ToString("o"));
                    break;
                default:
                    // Any other field type, text included, goes back as its ToString form.
                    context.SetString(obj.ToString());
                    break;
            }
            return SQLiteErrorCode.Ok;
        }

        /// <summary>
        /// Builds the CREATE TABLE text that DeclareTable needs to learn the columns. For example,
        /// fields EventID (Integer) and TimeCreated (DateTime) give CREATE TABLE, then the quoted
        /// module name, then (EventID INTEGER, TimeCreated DATETIME) with each name quoted.
        /// </summary>
        protected string GetSqlForDeclareTable(ParsingModuleVirtualTable table)
        {
            SQLiteCommandBuilder commandBuilder = new SQLiteCommandBuilder();
            try
            {
                StringBuilder sqlBuilder = new StringBuilder();
                sqlBuilder.Append("CREATE TABLE ");
                sqlBuilder.Append(commandBuilder.QuoteIdentifier(this.Name));
                sqlBuilder.Append("(");
                ILogParserInputContext reader = table.Reader;
                int columnCount = reader.GetFieldCount();
                // The flag puts ", " only between columns, so the list never starts with a
                // separator.
                bool isFirstColumn = true;
                for (int index = 0; index < columnCount; ++index)
                {
                    if (!isFirstColumn)
                        sqlBuilder.Append(", ");
                    sqlBuilder.Append(commandBuilder.QuoteIdentifier(reader.GetFieldName(index)));
                    FieldType fieldType = (FieldType)reader.GetFieldType(index);
                    switch (fieldType)
                    {
                        case FieldType.Integer:
                            sqlBuilder.Append(" INTEGER");
                            break;
                        case FieldType.Double:
                            sqlBuilder.Append(" REAL");
                            break;
                        case FieldType.DateTime:
                            sqlBuilder.Append(" DATETIME");
                            break;
                        default:
                            sqlBuilder.Append(" TEXT");
                            break;
                    }
                    isFirstColumn = false;
                }
                sqlBuilder.Append(")");
                return sqlBuilder.ToString();
            }
            finally
            {
                // Disposing in finally releases the builder even when reading field names or types
                // throws.
                commandBuilder.Dispose();
            }
        }

        /// <summary>
        /// Constructing the table opens the input. If declaring the schema fails, the table is
        /// disposed so that the reader is closed, and DeclareTable has already put its message in
        /// error.
        /// </summary>
        public override SQLiteErrorCode Create(SQLiteConnection connection, nint pClientData, string[] arguments, ref SQLiteVirtualTable table, ref string error)
        {
            ParsingModuleVirtualTable virtualTable = new ParsingModuleVirtualTable(arguments);
            if (DeclareTable(connection, GetSqlForDeclareTable(virtualTable), ref error) == SQLiteErrorCode.Ok)
            {
                table = virtualTable;
                return SQLiteErrorCode.Ok;
            }
            virtualTable.Dispose();
            return SQLiteErrorCode.Error;
        }

        /// <summary>
        /// Connect does the same work as Create: a new table with its own reader, and the same
        /// cleanup on failure.
        /// </summary>
        public override SQLiteErrorCode Connect(SQLiteConnection connection, nint pClientData, string[] arguments, ref SQLiteVirtualTable table, ref string error)
        {
            ParsingModuleVirtualTable virtualTable = new ParsingModuleVirtualTable(arguments);
            if (DeclareTable(connection, GetSqlForDeclareTable(virtualTable), ref error) == SQLiteErrorCode.Ok)
            {
                table = virtualTable;
                return SQLiteErrorCode.Ok;
            }
            virtualTable.Dispose();
            return SQLiteErrorCode.Error;
        }

        protected SQLiteErrorCode TableTypeMismatchErrorLocal(SQLiteVirtualTable table, Type expectedType)
        {
            try
            {
                // Any failure while building or setting the message is swallowed, so the method
                // still returns Error.
                string gotName = table != null ? table.GetType().FullName : "null";
                SetTableError(table, "virtual table type mismatch: expected " + expectedType.FullName + ", got " + gotName);
            }
            catch { /* ignore */ }
            return SQLiteErrorCode.Error;
        }

        public override SQLiteErrorCode Open(SQLiteVirtualTable table, ref SQLiteVirtualTableCursor cursor)
        {
            ParsingModuleVirtualTable virtualTable = table as ParsingModuleVirtualTable;
            if (virtualTable == null)
                return TableTypeMismatchErrorLocal(table, typeof(ParsingModuleVirtualTable));
            // Rewinding first lets the cursor constructor's MoveNext start at the first record.
            // Readers without IResetReader carry on from wherever the last scan stopped.
            virtualTable.Reset();
            cursor = new ParsingModuleVirtualCursor(virtualTable);
            return SQLiteErrorCode.Ok;
        }

        public override SQLiteErrorCode Disconnect(SQLiteVirtualTable table)
        {
            // Disposing the table closes its reader; Destroy does the same.
            table.Dispose();
            return SQLiteErrorCode.Ok;
        }

        public override bool Eof(SQLiteVirtualTableCursor cursor)
        {
            ParsingModuleVirtualCursor parsingModuleVirtualCursor = cursor as ParsingModuleVirtualCursor;
            if (parsingModuleVirtualCursor == null)
                return ResultCodeToEofResult(CursorTypeMismatchError(cursor, typeof(ParsingModuleVirtualCursor)));
            // The flag reflects the last MoveNext, so an empty input reports end of data straight
            // after Open, because the constructor has already tried to read.
            return parsingModuleVirtualCursor.EndOfEnumerator;
        }

        public override SQLiteErrorCode Destroy(SQLiteVirtualTable table)
        {
            table.Dispose();
            return SQLiteErrorCode.Ok;
        }

        public override SQLiteErrorCode Next(SQLiteVirtualTableCursor cursor)
        {
            ParsingModuleVirtualCursor parsingModuleVirtualCursor = cursor as ParsingModuleVirtualCursor;
            if (parsingModuleVirtualCursor == null)
                return CursorTypeMismatchError(cursor, typeof(ParsingModuleVirtualCursor));
            if (parsingModuleVirtualCursor.EndOfEnumerator)
                return CursorEndOfEnumeratorError(cursor);
            // The result of MoveNext is ignored here; SQLite learns about the end through the next
            // Eof call.
            parsingModuleVirtualCursor.MoveNext();
            return SQLiteErrorCode.Ok;
        }

        public override SQLiteErrorCode RowId(SQLiteVirtualTableCursor cursor, ref long rowId)
        {
            ParsingModuleVirtualCursor parsingModuleVirtualCursor = cursor as ParsingModuleVirtualCursor;
            if (parsingModuleVirtualCursor == null)
                return CursorTypeMismatchError(cursor, typeof(ParsingModuleVirtualCursor));
            if (parsingModuleVirtualCursor.EndOfEnumerator)
                return CursorEndOfEnumeratorError(cursor);
            // The row id is the counter that MoveNext advances once for each record actually read.
            rowId = cursor.GetRowIndex();
            return SQLiteErrorCode.Ok;
        }
    }

    public class ParsingModuleVirtualTable : SQLiteVirtualTable
    {
        /// <summary>
        /// Every cursor opened on this table uses this one reader, and Dispose clears it.
        /// </summary>
        public ILogParserInputContext Reader;

        public ParsingModuleVirtualTable(string[] arguments) : base(arguments)
        {
            // SQLite passes the module name, database name and table name first, so the user's
            // first argument is at index 3. For ParsingModule('app.log', '-i:EVT') this gives
            // arguments[3] = 'app.log' and arguments[4] = '-i:EVT', quotes included.
            if (arguments == null || arguments.Length < 4)
                throw new ArgumentNullException("ParsingModule requires arguments: ParsingModule('from','options')");

            // arguments[3] contains the 'from' path with surrounding quotes; normalize it
            string dataSource = TrimQuotes(arguments[3]);
            // When only a path is given, the options default to this input type.
            string dataSourceOptions = "-i:EVT";
            // arguments[4] may contain the input options
            if (arguments.Length > 4)
                dataSourceOptions = TrimQuotes(arguments[4]);

            // The options string selects the reader implementation. Errors from the factory or
            // from OpenInput leave the constructor as exceptions, and no table is created.
            this.Reader = ParsingReaderFactory.CreateReader(dataSourceOptions);
            this.Reader.OpenInput(dataSource);
        }

        protected override void Dispose(bool disposing)
        {
            // The null check and reset make a second Dispose skip CloseInput.
            if (Reader != null)
            {
                Reader.CloseInput(false);
                Reader = null;
            }
            base.Dispose(disposing);
        }

        public void Reset()
        {
            if (Reader is IResetReader resetReader)
            {
                resetReader.Reset();
            }
        }

        /// <summary>
        /// Removes one pair of matching outer quotes after trimming whitespace, so " 'app.log' "
        /// becomes app.log and inner characters stay as they are.
        /// </summary>
        private static string TrimQuotes(string s)
        {
            if (string.IsNullOrEmpty(s)) return s;
            s = s.Trim();
            if ((s.StartsWith("'") && s.EndsWith("'")) || (s.StartsWith("\"") && s.EndsWith("\"")))
            {
                return s.Substring(1, s.Length - 2);
            }
            // fallback: remove leading/trailing single or double quotes
            if (s.StartsWith("'")) s = s.Trim('\'');
            if (s.StartsWith("\"")) s = s.Trim('"');
            return s;
        }
    }

    public class ParsingModuleVirtualCursor : SQLiteVirtualTableCursor
    {
        /// <summary>
        /// False until a ReadRecord call reports that no record is left.
        /// </summary>
        private bool endOfEnumerator;
        private ILogParserInputContext reader;
        private bool disposed = false;

        public ParsingModuleVirtualCursor(ParsingModuleVirtualTable table) : base(table)
        {
            this.reader = table.Reader;
            // Reading at once leaves the cursor on the first record, or at the end for an empty
            // input, before SQLite asks for Eof.
            this.MoveNext();
        }

        public bool MoveNext()
        {
            CheckDisposed();
            CheckClosed();
            if (reader == null)
            {
                endOfEnumerator = true;
                return false;
            }
            // The row counter moves only when a record was actually read, so it counts real rows.
            endOfEnumerator = !reader.ReadRecord();
            if (!endOfEnumerator)
                NextRowIndex();
            return !endOfEnumerator;
        }

        /// <summary>
        /// This returns the shared reader itself, not a copy, so values read from it change after
        /// the next MoveNext.
        /// </summary>
        public ILogParserInputContext Current
        {
            get
            {
                CheckDisposed();
                CheckClosed();
                return reader;
            }
        }

        public bool EndOfEnumerator { get { return endOfEnumerator; } }
        public bool IsOpen { get { return (reader != null); } }

        public void Close()
        {
            if (reader != null)
            {
                // The reader belongs to the table, not the cursor, so closing one cursor leaves
                // the input open; the table closes it when it is disposed.
                reader = null;
            }
        }

        private void CheckClosed()
        {
            if (!IsOpen)
                throw new InvalidOperationException("virtual table cursor is closed");
        }

        private void CheckDisposed()
        {
        }

        protected override void Dispose(bool disposing)
        {
            // The flag means Close runs only once, while the base Dispose still runs on every
            // call.
            if (!disposed)
            {
                Close();
                disposed = true;
            }
            base.Dispose(disposing);
        }
    }
}
