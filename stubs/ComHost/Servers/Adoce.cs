// Stands in for ADO for Windows CE (ADOCE.Connection/Recordset 3.0 and 3.1 with their Errors,
// Fields, Field, Properties and Property objects) over SQLite (Mono.Data.Sqlite). A recordset
// reads its rows into memory; one opened on a table (or on "SELECT * FROM table ...") can add,
// change and delete rows, written back by rowid with parameters.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace ComHost.Servers
{
    /// <summary>
    /// Connection owns one SQLite connection and at most one transaction, and recordsets run all
    /// their SQL through its Command and Guard, so a database failure lands in the connection's
    /// Errors before the call fails. Recordset.Open picks a table from the source text, loads
    /// columns and rows, and keeps a filtered view with a position and a bookmark counter. Moves
    /// and filter changes go through Settle, so a pending edit is written and a deleted row leaves
    /// the view first. Field values read from an edit buffer when one exists, and Update turns that
    /// buffer into an INSERT or an UPDATE by rowid.
    /// </summary>
    static class Ado
    {
        public const int adErrNoCurrentRecord = unchecked((int)0x800A0BCD), adErrObjectClosed = unchecked((int)0x800A0E78),
            adErrIllegalOperation = unchecked((int)0x800A0C93), adErrItemNotFound = unchecked((int)0x800A0CC1),
            adErrInvalidArgument = unchecked((int)0x800A0BB9);
        public const int adEditNone = 0, adEditInProgress = 1, adEditAdd = 2, adCmdTable = 2, adCmdTableDirect = 512;

        public static Fault ItemNotFound()
        {
            return new Fault(adErrItemNotFound, "Item cannot be found in the collection corresponding to the requested name or ordinal.");
        }

        public static Fault NoCurrentRecord()
        {
            return new Fault(adErrNoCurrentRecord, "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.");
        }

        /// <summary>ADO's data type of a column's .NET type.</summary>
        public static int TypeOf(Type t)
        {
            if (t == typeof(short)) return 2;
            if (t == typeof(int) || t == typeof(long)) return 3;
            if (t == typeof(float)) return 4;
            if (t == typeof(double)) return 5;
            if (t == typeof(DateTime)) return 135;
            if (t == typeof(bool)) return 11;
            if (t == typeof(decimal)) return 131;
            if (t == typeof(byte)) return 17;
            if (t == typeof(Guid)) return 72;
            if (t == typeof(byte[])) return 204;
            return 202;
        }
    }

    [ComServer("ADOCE.Connection.3.1", Interface = "_Connection")]
    public class Connection
    {
        internal SqliteConnection Db;
        internal SqliteTransaction Transaction;
        readonly Errors errors = new Errors();
        Properties properties;

        public virtual string Version { get { return "3.1"; } }
        public int Attributes { get; set; }
        public string ConnectionString { get; set; }
        public int CursorLocation { get; set; } = 2;
        public string DefaultDatabase { get; set; } = "";
        public int IsolationLevel { get; set; } = 4096;
        public int Mode { get; set; }
        public string Provider { get; set; } = "Microsoft.SQLSERVER.OLEDB.CE.2.0";
        public int State { get { return Db == null ? 0 : 1; } set { if (value == 0) Close(); } }
        public Errors Errors { get { return errors; } }
        public Properties Properties
        {
            // Only two properties exist in this stub, read live from ConnectionString and
            // Provider, whereas ADO's connection Properties collection holds many provider-defined
            // entries.
            get { return properties = properties ?? new Properties(new Property("Data Source", () => DataSource(ConnectionString ?? ""), 1536), new Property("Provider Name", () => Provider, 512)); }
        }

        /// <summary>The file that the connection string names: "Data Source=path;..." or the path alone.</summary>
        static string DataSource(string cs)
        {
            Match m = Regex.Match(cs, @"Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase);
            return (m.Success ? m.Groups[1].Value : cs.Contains("=") ? "" : cs).Trim().Replace('\\', '/');
        }

        /// <summary>
        /// userID and password are ignored in this stub, whereas ADO passes them to the provider
        /// along with the connection string.
        /// </summary>
        public void Open([Optional] string connectionString, [Optional] string userID, [Optional] string password)
        {
            if (Db != null) throw new Fault(unchecked((int)0x800A0E79), "Operation is not allowed when the object is open.");
            if (connectionString != null) ConnectionString = connectionString;
            string file = DataSource(ConnectionString ?? "");
            if (file.Length == 0) throw new Fault(unchecked((int)0x800A0E7D), "Invalid connection string: no data source.");
            Db = Guard(() => { var c = new SqliteConnection("Data Source=" + file); c.Open(); return c; });
        }

        /// <summary>
        /// This stub rolls back a pending transaction and leaves recordsets opened on this
        /// connection holding their loaded rows. ADO's Connection.Close instead raises an error
        /// while a transaction is pending and closes the connection's open recordsets.
        /// </summary>
        public void Close()
        {
            Need();
            if (Transaction != null) Transaction.Rollback();
            Transaction = null;
            Db.Dispose();
            Db = null;
        }

        public int BeginTrans()
        {
            Need();
            if (Transaction != null) throw new Fault(unchecked((int)0x800A0CAE), "Only one transaction can be active on this session.");
            Transaction = Db.BeginTransaction();
            return 1;
        }

        public void CommitTrans() { End(true); }
        public void RollbackTrans() { End(false); }

        void End(bool commit)
        {
            Need();
            if (Transaction == null) throw new Fault(unchecked((int)0x800A0CAE), "No transaction is active.");
            if (commit) Transaction.Commit(); else Transaction.Rollback();
            Transaction = null;
        }

        void Need() { if (Db == null) throw new Fault(Ado.adErrObjectClosed, "Operation is not allowed when the object is closed."); }

        public Recordset Execute(string commandText)
        {
            object n = null;
            return Execute(commandText, ref n);
        }

        /// <summary>Rows come back as an open recordset; other statements as a closed one, with the count in recordsAffected.</summary>
        public Recordset Execute(string commandText, ref object recordsAffected)
        {
            Need();
            var rs = new Recordset();
            if (Regex.IsMatch(commandText, @"^\s*(SELECT|PRAGMA|WITH)\b", RegexOptions.IgnoreCase))
            {
                rs.Open(commandText, this);
                recordsAffected = -1;
            }
            else
            {
                int count = Guard(() => { using (var cmd = Command(commandText)) return cmd.ExecuteNonQuery(); });
                recordsAffected = count;
            }
            return rs;
        }

        internal SqliteCommand Command(string sql, params object[] values)
        {
            var cmd = new SqliteCommand(sql, Db, Transaction);
            for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("@p" + i, values[i] ?? DBNull.Value);
            return cmd;
        }

        /// <summary>Runs a step; a database failure goes into Errors and fails the call with its text.</summary>
        internal T Guard<T>(Func<T> step)
        {
            errors.Clear();
            try { return step(); }
            catch (SqliteException x)
            {
                errors.Add(new Error(x.Message, (int)x.ErrorCode));
                throw new Fault(Fault.E_FAIL, x.Message);
            }
        }
    }

    [ComServer("ADOCE.Connection.3.0", Interface = "_Connection")]
    public class Connection30 : Connection
    {
        public override string Version { get { return "3.0"; } }
    }

    [ComServer(Interface = "Errors")]
    public class Errors : IEnumerable
    {
        readonly List<Error> list = new List<Error>();
        internal void Add(Error e) { list.Add(e); }
        public void Clear() { list.Clear(); }
        public void Refresh() { }
        public int Count { get { return list.Count; } }
        public Error Item(int index)
        {
            if (index < 0 || index >= list.Count) throw Ado.ItemNotFound();
            return list[index];
        }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    [ComServer(Interface = "Error")]
    public class Error
    {
        public Error(string description, int nativeError) { Description = description; NativeError = nativeError; }
        public string Description { get; private set; }
        public int NativeError { get; private set; }
        /// <summary>
        /// Number and Source are fixed in this stub, whereas ADO's Error reports each error's own
        /// number and source; the SQLite code is kept only in NativeError.
        /// </summary>
        public int Number { get { return Fault.E_FAIL; } }
        public string Source { get { return "Microsoft SQL Server 2000 Windows CE Edition"; } }
    }

    [ComServer(Interface = "Properties")]
    public class Properties : IEnumerable
    {
        readonly Property[] list;
        public Properties(params Property[] list) { this.list = list; }
        public void Refresh() { }
        public int Count { get { return list.Length; } }
        public Property Item(object index)
        {
            Property p = index is string ? list.FirstOrDefault(x => string.Equals(x.Name, (string)index, StringComparison.OrdinalIgnoreCase))
                : Convert.ToInt32(index) >= 0 && Convert.ToInt32(index) < list.Length ? list[Convert.ToInt32(index)] : null;
            if (p == null) throw Ado.ItemNotFound();
            return p;
        }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    [ComServer(Interface = "Property")]
    public class Property
    {
        Func<object> value;
        public Property(string name, Func<object> value, int attributes) { Name = name; this.value = value; Attributes = attributes; }
        public string Name { get; private set; }
        public int Attributes { get; set; }
        public int Type { get { object v = Value; return v == null ? 0 : Ado.TypeOf(v.GetType()) == 202 ? 8 : Ado.TypeOf(v.GetType()); } }
        public object Value
        {
            get { return value(); }
            set
            {
                if ((Attributes & 1024) == 0) throw new Fault(Ado.adErrIllegalOperation, "Operation is not allowed in this context.");
                this.value = () => value;
            }
        }
    }

    [ComServer(Interface = "Fields")]
    public class Fields : IEnumerable
    {
        readonly Recordset rs;
        internal Fields(Recordset rs) { this.rs = rs; }
        public void Refresh() { }
        public int Count { get { return rs.Columns.Length; } }
        public Field Item(object index)
        {
            int i = index is string ? Array.FindIndex(rs.Columns, c => string.Equals(c.Name, (string)index, StringComparison.OrdinalIgnoreCase)) : Convert.ToInt32(index);
            if (i < 0 || i >= rs.Columns.Length) throw Ado.ItemNotFound();
            return new Field(rs, i);
        }
        public IEnumerator GetEnumerator() { return Enumerable.Range(0, Count).Select(i => new Field(rs, i)).GetEnumerator(); }
    }

    internal class Column
    {
        public string Name;
        public Type Type;
        public int Size;
    }

    [ComServer(Interface = "Field")]
    public class Field
    {
        readonly Recordset rs;
        readonly int index;
        internal Field(Recordset rs, int index) { this.rs = rs; this.index = index; }
        Column Column { get { return rs.Columns[index]; } }
        public string Name { get { return Column.Name; } }
        public int Type { get { return Ado.TypeOf(Column.Type); } }
        public int DefinedSize { get { return Column.Size; } }
        public int ActualSize
        {
            get
            {
                object v = Value;
                return v is string ? ((string)v).Length : v is byte[] ? ((byte[])v).Length : v == null || v is DBNull ? 0 : Column.Size;
            }
        }
        public int Attributes { get { return (rs.Table != null ? 4 : 0) | 0x20 | 0x40; } }
        public short Precision { get { return (short)(Type == 3 ? 10 : Type == 2 ? 5 : Type == 5 ? 15 : Type == 4 ? 7 : Type == 131 ? 19 : 255); } }
        public short NumericScale { get { return (short)(Type == 131 ? 4 : 255); } }
        public object UnderlyingValue { get { return rs.Current.Values[index]; } }
        public object Value
        {
            get { return rs.Buffer()[index]; }
            set { rs.Edit()[index] = value; }
        }
    }

    internal class Row
    {
        public long RowId;
        public object[] Values;
        public bool Deleted;
        public int Mark;
    }

    [ComServer("ADOCE.Recordset.3.1", Interface = "_Recordset")]
    public class Recordset
    {
        internal Column[] Columns = new Column[0];
        internal string Table;
        List<Row> rows = new List<Row>(), view = new List<Row>();
        int pos, mark, editMode;
        object[] buffer;
        Connection connection;
        object filter = 0;
        Properties properties;

        /// <summary>
        /// CursorType is stored but never limits movement in this stub. ADO treats the default 0 as
        /// forward-only and raises an error on MovePrevious, yet here any cursor type scrolls both
        /// ways.
        /// </summary>
        public int CursorType { get; set; } = 0;
        public int LockType { get; set; } = 1;
        public int CacheSize { get; set; } = 1;
        public int PageSize { get; set; } = 10;
        public string Index { get; set; } = "";
        public string Source { get; set; } = "";
        public int State { get { return Columns.Length > 0 || connection != null ? 1 : 0; } }
        public int EditMode { get { return editMode; } }
        public bool BOF { get { Check(); return view.Count == 0 || pos < 0; } }
        public bool EOF { get { Check(); return view.Count == 0 || pos >= view.Count; } }
        public int RecordCount { get { Check(); return view.Count(r => !r.Deleted); } }
        public Fields Fields { get { return new Fields(this); } }
        public Properties Properties
        {
            get { return properties = properties ?? new Properties(new Property("Bookmarkable", () => true, 512), new Property("Updatability", () => Table != null ? 7 : 0, 512)); }
        }

        public object ActiveConnection
        {
            get { return connection; }
            set { connection = value as Connection ?? OpenConnection(value as string); }
        }

        static Connection OpenConnection(string cs)
        {
            if (cs == null) return null;
            var c = new Connection();
            c.Open(cs);
            return c;
        }

        void Check() { if (connection == null || connection.Db == null && Columns.Length == 0) throw new Fault(Ado.adErrObjectClosed, "Operation is not allowed when the object is closed."); }

        internal Row Current
        {
            get
            {
                Check();
                if (pos < 0 || pos >= view.Count || view[pos].Deleted) throw Ado.NoCurrentRecord();
                return view[pos];
            }
        }

        public void Open([Optional] object source, [Optional] object activeConnection, int cursorType = -1, int lockType = -1, int options = -1)
        {
            if (State == 1 && Columns.Length > 0) throw new Fault(unchecked((int)0x800A0E79), "Operation is not allowed when the object is open.");
            if (source is string) Source = (string)source;
            if (activeConnection != null && activeConnection != Type.Missing) ActiveConnection = activeConnection;
            if (connection == null) throw new Fault(unchecked((int)0x800A0E7D), "The connection cannot be used to perform this operation.");
            if (cursorType != -1) CursorType = cursorType;
            if (lockType != -1) LockType = lockType;
            string sql = Source;
            Match one = Regex.Match(Source, @"^\s*SELECT\s+\*\s+FROM\s+\[?(\w+)\]?(\s+(WHERE|ORDER)\b.*)?$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (options == Ado.adCmdTable || options == Ado.adCmdTableDirect || Regex.IsMatch(Source, @"^\s*\[?\w+\]?\s*$"))
            {
                Table = Source.Trim().Trim('[', ']');
                sql = "SELECT rowid, * FROM [" + Table + "]";
            }
            else if (one.Success)
            {
                Table = one.Groups[1].Value;
                sql = "SELECT rowid, " + Regex.Replace(Source, @"^\s*SELECT\s+", "", RegexOptions.IgnoreCase);
            }
            else Table = null;
            Load(sql);
        }

        void Load(string sql)
        {
            connection.Guard(() =>
            {
                using (var cmd = connection.Command(sql))
                using (var reader = cmd.ExecuteReader())
                {
                    int skip = Table != null ? 1 : 0;
                    var schema = reader.GetSchemaTable();
                    Columns = Enumerable.Range(skip, reader.FieldCount - skip).Select(i => new Column
                    {
                        Name = reader.GetName(i),
                        Type = reader.GetFieldType(i),
                        Size = schema != null && schema.Rows.Count > i ? Convert.ToInt32(schema.Rows[i]["ColumnSize"]) : 0
                    }).ToArray();
                    rows = new List<Row>();
                    while (reader.Read())
                    {
                        var values = new object[Columns.Length];
                        for (int i = 0; i < values.Length; i++) values[i] = Value(reader.GetValue(i + skip));
                        rows.Add(new Row { RowId = skip == 1 ? Convert.ToInt64(reader.GetValue(0)) : 0, Values = values, Mark = ++mark });
                    }
                }
                return 0;
            });
            foreach (Column c in Columns.Where(c => c.Type == typeof(long))) c.Type = typeof(int);
            ApplyFilter();
        }

        static object Value(object v)
        {
            if (v is long && (long)v >= int.MinValue && (long)v <= int.MaxValue) return (int)(long)v;
            return v;
        }

        void ApplyFilter()
        {
            var test = filter is string && ((string)filter).Trim().Length > 0 ? Criteria.Parse((string)filter, Ado.adErrInvalidArgument) : null;
            view = rows.Where(r => !r.Deleted && (test == null || test(n => Get(r.Values, n)))).ToList();
            pos = 0;
        }

        object Get(object[] values, string name)
        {
            int i = Array.FindIndex(Columns, c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
            if (i < 0) throw Ado.ItemNotFound();
            return values[i];
        }

        public object Filter
        {
            get { return filter; }
            set { Check(); Settle(); filter = value is string ? value : 0; ApplyFilter(); }
        }

        /// <summary>
        /// This stub drops a pending edit without error. ADO raises an error when Close is called
        /// while an edit is in progress in immediate update mode.
        /// </summary>
        public void Close()
        {
            Check();
            Columns = new Column[0];
            rows.Clear();
            view.Clear();
            buffer = null;
            editMode = Ado.adEditNone;
        }

        public void Requery([Optional] object options)
        {
            Check();
            Columns = new Column[0];
            Open(Source, connection, CursorType, LockType, Table != null && !Source.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) ? Ado.adCmdTable : -1);
        }

        /// <summary>
        /// lockType is ignored, so the clone shares the original's LockType, whereas ADO makes the
        /// clone read-only when adLockReadOnly is passed.
        /// </summary>
        public Recordset Clone([Optional] object lockType)
        {
            Check();
            var rs = (Recordset)MemberwiseClone();
            rs.view = new List<Row>(view);
            rs.pos = 0;
            rs.buffer = null;
            rs.editMode = Ado.adEditNone;
            return rs;
        }

        /// <summary>Leaves the current row: a pending edit is saved; a deleted row drops out of the view.</summary>
        bool Settle()
        {
            if (editMode != Ado.adEditNone) Update();
            if (pos >= 0 && pos < view.Count && view[pos].Deleted) { view.RemoveAt(pos); return true; }
            return false;
        }

        public void RollbackTrans() { Check(); connection.RollbackTrans(); }

        public void MoveFirst() { Check(); Settle(); pos = 0; }
        public void MoveLast() { Check(); Settle(); pos = view.Count - 1; if (pos < 0) pos = 0; }

        public void MoveNext()
        {
            if (EOF) throw Ado.NoCurrentRecord();
            if (!Settle()) pos++;
        }

        public void MovePrevious()
        {
            if (BOF) throw Ado.NoCurrentRecord();
            Settle();
            pos--;
        }

        public void Move(int numRecords, [Optional] object start)
        {
            Check();
            bool gone = Settle();
            int from = start == null || start == Type.Missing ? pos - (gone && numRecords > 0 ? 1 : 0) : view.FindIndex(r => r.Mark == Convert.ToInt32(start));
            if (numRecords != 0 && view.Count > 0 && (from + numRecords < 0 || from + numRecords >= view.Count) && (from < 0 || from >= view.Count))
                throw Ado.NoCurrentRecord();
            pos = Math.Max(-1, Math.Min(view.Count, from + numRecords));
        }

        public int AbsolutePosition
        {
            get { Check(); return view.Count == 0 ? -1 : pos < 0 ? -2 : pos >= view.Count ? -3 : pos + 1; }
            set { Check(); if (value < 1 || value > view.Count) throw new Fault(Ado.adErrInvalidArgument, "Arguments are of the wrong type, are out of acceptable range, or are in conflict with one another."); Settle(); pos = value - 1; }
        }

        public int AbsolutePage
        {
            get { int p = AbsolutePosition; return p < 0 ? p : (p - 1) / PageSize + 1; }
            set { AbsolutePosition = (value - 1) * PageSize + 1; }
        }

        public int PageCount { get { Check(); return (RecordCount + PageSize - 1) / PageSize; } }

        public object Bookmark
        {
            get { return Current.Mark; }
            set
            {
                Check();
                int i = view.FindIndex(r => r.Mark == Convert.ToInt32(value));
                if (i < 0) throw new Fault(Ado.adErrInvalidArgument, "Bookmark is invalid.");
                Settle();
                pos = i;
            }
        }

        public bool Supports(int cursorOptions)
        {
            int supported = 256 | 512 | 8192 | 16384 | 524288 | (Table != null ? 16778240 | 16779264 | 16809984 | 4194304 | 8388608 : 0);
            return (cursorOptions & ~supported) == 0;
        }

        public void Find(string criteria, int skipRecords = 0, int searchDirection = 1, object start = null)
        {
            Check();
            var test = Criteria.Parse(criteria, Ado.adErrInvalidArgument);
            Settle();
            int i = (start == null || start == Type.Missing ? pos : view.FindIndex(r => r.Mark == Convert.ToInt32(start))) + skipRecords * searchDirection;
            for (; i >= 0 && i < view.Count; i += searchDirection)
                if (!view[i].Deleted && test(n => Get(view[i].Values, n))) break;
            pos = Math.Max(-1, Math.Min(view.Count, i));
        }

        /// <summary>The rows take the order of the SQLite index that Index names; the current row becomes the one whose
        /// key matches keyValues as seekOption asks (1 first equal, 2 last equal, 4 first at or after, 8 first after,
        /// 16 first equal or else last before, 32 last before), or EOF when none does.</summary>
        public void Seek(object keyValues, int seekOption = 1)
        {
            Check();
            Settle();
            var key = connection.Guard(() =>
            {
                var names = new List<string>();
                using (var cmd = connection.Command("SELECT name FROM pragma_index_info(@p0) ORDER BY seqno", Index))
                using (var reader = cmd.ExecuteReader()) while (reader.Read()) names.Add(reader.GetString(0));
                return names;
            });
            if (Table == null || key.Count == 0) throw Ado.ItemNotFound();
            object[] values = keyValues is Array ? ((Array)keyValues).Cast<object>().ToArray() : new[] { keyValues };
            Func<Row, object[]> keyOf = r => key.Select(n => Get(r.Values, n)).ToArray();
            Comparison<object[]> compare = (a, b) => a.Zip(b, Criteria.Compare).FirstOrDefault(c => c != 0);
            view = view.OrderBy(keyOf, Comparer<object[]>.Create(compare)).ToList();
            int[] order = view.Select(r => compare(keyOf(r), values)).ToArray();
            int i;
            switch (seekOption)
            {
                case 1: i = Array.FindIndex(order, c => c == 0); break;
                case 2: i = Array.FindLastIndex(order, c => c == 0); break;
                case 4: i = Array.FindIndex(order, c => c >= 0); break;
                case 8: i = Array.FindIndex(order, c => c > 0); break;
                case 16: i = Array.FindIndex(order, c => c == 0); if (i < 0) i = Array.FindLastIndex(order, c => c < 0); break;
                case 32: i = Array.FindLastIndex(order, c => c < 0); break;
                default: throw new Fault(Ado.adErrInvalidArgument, "Arguments are of the wrong type, are out of acceptable range, or are in conflict with one another.");
            }
            pos = i < 0 ? view.Count : i;
        }

        /// <summary>Rows from the current one on, as [field, row], the current row left after the last one read.</summary>
        public object GetRows(int rows = -1, object start = null, object fields = null)
        {
            Check();
            Settle();
            if (start != null && start != Type.Missing) Bookmark = start;
            int[] cols = fields == null || fields == Type.Missing ? Enumerable.Range(0, Columns.Length).ToArray()
                : (fields is Array ? ((Array)fields).Cast<object>() : new[] { fields })
                    .Select(f => f is string ? Array.FindIndex(Columns, c => string.Equals(c.Name, (string)f, StringComparison.OrdinalIgnoreCase)) : Convert.ToInt32(f)).ToArray();
            if (cols.Any(c => c < 0 || c >= Columns.Length)) throw Ado.ItemNotFound();
            var taken = view.Skip(Math.Max(pos, 0)).Where(r => !r.Deleted).Take(rows < 0 ? int.MaxValue : rows).ToList();
            var result = new object[cols.Length, taken.Count];
            for (int r = 0; r < taken.Count; r++)
                for (int c = 0; c < cols.Length; c++) result[c, r] = taken[r].Values[cols[c]];
            pos = taken.Count == 0 ? pos : view.IndexOf(taken[taken.Count - 1]) + 1;
            return result;
        }

        void Writable()
        {
            if (Table == null || LockType == 1) throw new Fault(Ado.adErrIllegalOperation, "The operation requested by the application is not allowed in this context.");
        }

        internal object[] Buffer() { return buffer ?? Current.Values; }

        internal object[] Edit()
        {
            Writable();
            if (buffer == null) { buffer = (object[])Current.Values.Clone(); editMode = Ado.adEditInProgress; }
            return buffer;
        }

        public void AddNew([Optional] object fieldNames, [Optional] object fieldValues)
        {
            Check();
            Settle();
            Writable();
            var row = new Row { Values = Columns.Select(c => (object)DBNull.Value).ToArray(), Mark = ++mark };
            view.Add(row);
            pos = view.Count - 1;
            buffer = row.Values;
            editMode = Ado.adEditAdd;
            if (fieldNames != null && fieldNames != Type.Missing) Update(fieldNames, fieldValues);
        }

        public void CancelUpdate()
        {
            if (editMode == Ado.adEditAdd) { view.RemoveAt(pos); pos = view.Count == 0 ? 0 : Math.Min(pos, view.Count - 1); }
            buffer = null;
            editMode = Ado.adEditNone;
        }

        public void Update([Optional] object fieldNames, [Optional] object fieldValues)
        {
            Check();
            if (fieldNames != null && fieldNames != Type.Missing)
            {
                object[] names = fieldNames is Array ? ((Array)fieldNames).Cast<object>().ToArray() : new[] { fieldNames };
                object[] values = fieldValues is Array && !(fieldValues is byte[]) ? ((Array)fieldValues).Cast<object>().ToArray() : new[] { fieldValues };
                if (names.Length != values.Length) throw new Fault(Ado.adErrInvalidArgument, "Arguments are of the wrong type, are out of acceptable range, or are in conflict with one another.");
                object[] b = Edit();
                for (int i = 0; i < names.Length; i++)
                    b[names[i] is string ? Array.FindIndex(Columns, c => string.Equals(c.Name, (string)names[i], StringComparison.OrdinalIgnoreCase)) : Convert.ToInt32(names[i])] = values[i];
            }
            if (editMode == Ado.adEditNone) return;
            Row row = view[pos];
            string[] cols = Columns.Select(c => "[" + c.Name + "]").ToArray();
            if (editMode == Ado.adEditAdd)
            {
                var set = Enumerable.Range(0, cols.Length).Where(i => !(buffer[i] is DBNull)).ToArray();
                string sql = set.Length == 0 ? "INSERT INTO [" + Table + "] DEFAULT VALUES"
                    : "INSERT INTO [" + Table + "] (" + string.Join(", ", set.Select(i => cols[i])) + ") VALUES (" + string.Join(", ", set.Select((i, n) => "@p" + n)) + ")";
                connection.Guard(() =>
                {
                    using (var cmd = connection.Command(sql, set.Select(i => buffer[i]).ToArray())) cmd.ExecuteNonQuery();
                    using (var cmd = connection.Command("SELECT last_insert_rowid()")) row.RowId = Convert.ToInt64(cmd.ExecuteScalar());
                    return 0;
                });
                rows.Add(row);
            }
            else
            {
                string sql = "UPDATE [" + Table + "] SET " + string.Join(", ", cols.Select((c, i) => c + " = @p" + i)) + " WHERE rowid = @p" + cols.Length;
                connection.Guard(() =>
                {
                    using (var cmd = connection.Command(sql, buffer.Concat(new object[] { row.RowId }).ToArray())) return cmd.ExecuteNonQuery();
                });
                row.Values = buffer;
            }
            buffer = null;
            editMode = Ado.adEditNone;
        }

        public void Delete([Optional] object affectRecords)
        {
            Row row = Current;
            Writable();
            connection.Guard(() => { using (var cmd = connection.Command("DELETE FROM [" + Table + "] WHERE rowid = @p0", row.RowId)) return cmd.ExecuteNonQuery(); });
            row.Deleted = true;
            buffer = null;
            editMode = Ado.adEditNone;
        }
    }

    [ComServer("ADOCE.Recordset.3.0", Interface = "_Recordset")]
    public class Recordset30 : Recordset
    {
    }
}
