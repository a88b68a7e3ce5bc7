// Example for 018 (ADO CE wrappers): creates a table, inserts rows and reads them back.
// Usage: mono AdoceExample.exe [database file]
using System;
using System.IO;
using Selmelin.ADOCE;

static class Program
{
    static void Main(string[] args)
    {
        string file = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "example.cdb");
        // File.Delete does nothing when the file is missing, so each run starts from a new, empty
        // database.
        File.Delete(file);
        using (var conn = new AdoConnection(AdoVersionEnum.adVersion31))
        {
            conn.Open("Data Source=" + file);
            // Execute's result is disposed at once, because this statement yields no rows to read.
            conn.Execute("CREATE TABLE customer (id INTEGER, name NVARCHAR(40))").Dispose();
            using (var rs = new AdoRecordset(AdoVersionEnum.adVersion31))
            {
                rs.Open("customer", conn, AdoCursorTypeEnum.adOpenKeyset, AdoLockTypeEnum.adLockOptimistic, AdoCommandEnum.adCmdTable);
                // AddNew pairs field names with values by position, so id gets 1 and name gets the
                // string.
                rs.AddNew(new[] { "id", "name" }, new object[] { 1, "Ada" });
                rs.AddNew(new[] { "id", "name" }, new object[] { 2, "Grace" });
            }
            // Rows are read from the first until EOF in id order, so the two inserted rows print
            // as id 1, then id 2.
            using (var rs = conn.Execute("SELECT id, name FROM customer ORDER BY id"))
                for (; !rs.EOF; rs.MoveNext())
                    Console.WriteLine("{0} {1}", rs.Fields["id"].Value, rs.Fields["name"].Value);
            conn.Close();
        }
    }
}
