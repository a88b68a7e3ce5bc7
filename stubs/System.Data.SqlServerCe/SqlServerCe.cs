// Stands in for SQL Server CE's System.Data.SqlServerCe (the device database and its merge
// replication client), over SQLite (Mono.Data.Sqlite), with the members MobileProducts (007) calls.
// Settings (environment):
//   DEVICE_ROOT      the folder that stands for the device's "\" (default: the current folder);
//                    "\My Documents\products.sdf" is DEVICE_ROOT/My Documents/products.sdf.
//   SQLCE_PUBLISHER  the folder that stands for the publisher server on this machine; publisher
//                    database D is the SQLite file D.db there, its table MergeArticles(Publication,
//                    Article) names each publication's tables. The code's InternetUrl and Publisher
//                    are not contacted.
// Synchronize: the first one into a database without a subscription creates the publication's
// tables and pulls their rows; later ones first send the rows the subscriber inserted, changed or
// deleted (by primary key) to the publisher, then pull the publication again.
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public enum SecurityType { DBAuthentication = 0, NTAuthentication = 1 }

    public sealed class SqlCeError
    {
        internal SqlCeError(string message) { Message = message; }
        public string Message { get; }
    }

    public sealed class SqlCeErrorCollection : IEnumerable
    {
        readonly SqlCeError[] errors;
        internal SqlCeErrorCollection(params SqlCeError[] errors) { this.errors = errors; }
        public IEnumerator GetEnumerator() { return errors.GetEnumerator(); }
    }

    public sealed class SqlCeException : SystemException
    {
        internal SqlCeException(string message) : base(message) { Errors = new SqlCeErrorCollection(new SqlCeError(message)); }
        public SqlCeErrorCollection Errors { get; }

        internal static T Run<T>(Func<T> call)
        {
            try { return call(); }
            catch (SqliteException e) { throw new SqlCeException(e.Message); }
        }
    }

    static class Device
    {
        internal static string Source(string connectionString)
        {
            return (string)new DbConnectionStringBuilder { ConnectionString = connectionString }["data source"];
        }

        internal static string File(string source)
        {
            string root = Environment.GetEnvironmentVariable("DEVICE_ROOT");
            return Path.Combine(string.IsNullOrEmpty(root) ? "." : root, source.TrimStart('\\').Replace('\\', '/'));
        }

        internal static SqliteConnection Open(string source)
        {
            string file = File(source);
            if (!IO.File.Exists(file))
                throw new SqlCeException("The database file cannot be found. [ Data Source = " + source + " ]");
            var conn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = file }.ConnectionString);
            SqlCeException.Run(() => { conn.Open(); return 0; });
            return conn;
        }
    }

    public sealed class SqlCeEngine
    {
        readonly string source;
        public SqlCeEngine(string connectionString) { source = Device.Source(connectionString); }

        public void CreateDatabase()
        {
            string file = Device.File(source);
            if (File.Exists(file))
                throw new SqlCeException("The database file already exists. [ Data Source = " + source + " ]");
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)));
            SqliteConnection.CreateFile(file);
        }
    }

    public sealed class SqlCeConnection
    {
        readonly string source;
        internal SqliteConnection Conn;
        public SqlCeConnection(string connectionString) { source = Device.Source(connectionString); }
        public void Open() { Conn = Device.Open(source); }
        public void Close() { if (Conn != null) Conn.Close(); }
    }

    public sealed class SqlCeParameter
    {
        internal readonly SqliteParameter Param;
        internal SqlCeParameter(SqliteParameter param) { Param = param; }
        public object Value { get { return Param.Value; } set { Param.Value = value; } }
    }

    public sealed class SqlCeParameterCollection
    {
        internal readonly List<SqlCeParameter> Items = new List<SqlCeParameter>();

        public SqlCeParameter Add(string parameterName, SqlDbType type)
        {
            var p = new SqlCeParameter(new SqliteParameter(parameterName, new SqlParameter { SqlDbType = type }.DbType));
            Items.Add(p);
            return p;
        }
    }

    public sealed class SqlCeCommand
    {
        readonly string text;
        readonly SqlCeConnection connection;
        public SqlCeCommand(string commandText, SqlCeConnection connection) { text = commandText; this.connection = connection; }
        public SqlCeParameterCollection Parameters { get; } = new SqlCeParameterCollection();

        SqliteCommand Command()
        {
            var cmd = new SqliteCommand(text, connection.Conn);
            foreach (var p in Parameters.Items) cmd.Parameters.Add(p.Param);
            return cmd;
        }

        public SqlCeDataReader ExecuteReader(CommandBehavior behavior)
        {
            return new SqlCeDataReader(SqlCeException.Run(() => Command().ExecuteReader(behavior)));
        }

        public int ExecuteNonQuery() { return SqlCeException.Run(() => Command().ExecuteNonQuery()); }
    }

    public sealed class SqlCeDataReader
    {
        readonly SqliteDataReader reader;
        internal SqlCeDataReader(SqliteDataReader reader) { this.reader = reader; }
        public bool Read() { return SqlCeException.Run(() => reader.Read()); }
        public int GetInt32(int i) { return reader.GetInt32(i); }
        public short GetInt16(int i) { return reader.GetInt16(i); }
        public string GetString(int i) { return reader.GetString(i); }
        public void Close() { reader.Close(); }
    }

    public sealed class SqlCeReplication
    {
        public string InternetUrl { get; set; }
        public string Publisher { get; set; }
        public string PublisherDatabase { get; set; }
        /// <summary>
        /// This property is stored but never read in this stub. SQL Server CE uses the security
        /// mode to choose how it authenticates to the publisher, while Synchronize here only opens
        /// a local SQLite file.
        /// </summary>
        public SecurityType PublisherSecurityMode { get; set; }
        public string Publication { get; set; }
        public string Subscriber { get; set; }
        public string SubscriberConnectionString { get; set; }

        public void Synchronize()
        {
            string server = Environment.GetEnvironmentVariable("SQLCE_PUBLISHER");
            string pubFile = string.IsNullOrEmpty(server) ? null : Path.Combine(server, PublisherDatabase + ".db");
            if (pubFile == null || !File.Exists(pubFile))
                throw new SqlCeException("The publisher database " + PublisherDatabase + " cannot be found. Set SQLCE_PUBLISHER to the publisher's folder.");
            using (var conn = Device.Open(Device.Source(SubscriberConnectionString)))
                SqlCeException.Run(() => { Merge(conn, pubFile); return 0; });
        }

        void Merge(SqliteConnection conn, string pubFile)
        {
            Exec(conn, "ATTACH DATABASE @p0 AS pub", pubFile);
            using (var tx = conn.BeginTransaction())
            {
                var articles = Column(conn, "SELECT Article FROM pub.MergeArticles WHERE Publication = @p0", Publication);
                if (articles.Count == 0)
                    throw new SqlCeException("The publication " + Publication + " does not exist at the publisher.");
                bool subscribed = Column(conn, "SELECT name FROM main.sqlite_master WHERE name = '__Subscription'").Count > 0;
                if (subscribed && Column(conn, "SELECT Publication FROM __Subscription WHERE Publication = @p0", Publication).Count == 0)
                    throw new SqlCeException("The database subscribes to another publication than " + Publication + ".");
                foreach (string article in articles)
                {
                    string t = Quote(article), log = Quote("__Changes_" + article);
                    string key = Quote(Column(conn, "SELECT name FROM pragma_table_info(@p0, 'pub') WHERE pk = 1", article)[0]);
                    if (!subscribed)
                    {
                        Exec(conn, Column(conn, "SELECT sql FROM pub.sqlite_master WHERE type = 'table' AND name = @p0", article)[0]);
                        Exec(conn, "CREATE TABLE " + log + " (k)");
                        foreach (var ev in new[] { "INSERT:NEW", "UPDATE:OLD", "UPDATE:NEW", "DELETE:OLD" })
                        {
                            string[] e = ev.Split(':');
                            Exec(conn, "CREATE TRIGGER " + Quote("__" + ev + "_" + article) + " AFTER " + e[0] + " ON " + t +
                                " BEGIN INSERT INTO " + log + " VALUES (" + e[1] + "." + key + "); END");
                        }
                    }
                    else
                    {
                        // In this stub, each changed row reaches the publisher as a delete
                        // followed by an insert on its key, so the subscriber's row simply
                        // replaces the publisher's. SQL Server CE merge replication instead
                        // detects conflicting changes and resolves them at the publisher.
                        Exec(conn, "DELETE FROM pub." + t + " WHERE " + key + " IN (SELECT k FROM main." + log + ")");
                        Exec(conn, "INSERT INTO pub." + t + " SELECT * FROM main." + t + " WHERE " + key + " IN (SELECT k FROM main." + log + ")");
                    }
                    Exec(conn, "DELETE FROM main." + t);
                    Exec(conn, "INSERT INTO main." + t + " SELECT * FROM pub." + t);
                    Exec(conn, "DELETE FROM main." + log);
                }
                if (!subscribed)
                {
                    Exec(conn, "CREATE TABLE __Subscription (Publisher, PublisherDatabase, Publication, Subscriber)");
                    Exec(conn, "INSERT INTO __Subscription VALUES (@p0, @p1, @p2, @p3)", Publisher, PublisherDatabase, Publication, Subscriber);
                }
                tx.Commit();
            }
        }

        static string Quote(string name) { return "\"" + name.Replace("\"", "\"\"") + "\""; }

        static SqliteCommand Cmd(SqliteConnection conn, string sql, object[] args)
        {
            var cmd = new SqliteCommand(sql, conn);
            for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, args[i]);
            return cmd;
        }

        static void Exec(SqliteConnection conn, string sql, params object[] args)
        {
            using (var cmd = Cmd(conn, sql, args)) cmd.ExecuteNonQuery();
        }

        static List<string> Column(SqliteConnection conn, string sql, params object[] args)
        {
            var list = new List<string>();
            using (var cmd = Cmd(conn, sql, args))
            using (var r = cmd.ExecuteReader())
                while (r.Read()) list.Add(r.GetString(0));
            return list;
        }
    }
}
