/*
 * Tests the ADOCE wrappers and the COM runtime beneath them. Each AdoTests instance opens a
 * connection on a fresh temporary database file and creates an item table with three rows; Dispose
 * closes the connection and deletes the file. Table opens an editable keyset recordset on the
 * whole table, and Column walks a recordset from its first row to EOF to collect one field.
 * ComRuntimeTests create ComObject by ProgID, invoke members by name and fire events through
 * ComEvents, checking error texts, event arguments, by-reference values that come back, and
 * handler exceptions.
 */
using System;
using System.Collections.Generic;
using System.IO;
using ComHost;
using Selmelin.ADOCE;
using Selmelin.CFCOM;
using Xunit;

public class AdoTests : IDisposable
{
    /// <summary>
    /// A unique name for each test, so no two tests share a database file.
    /// </summary>
    readonly string file = Path.Combine(Path.GetTempPath(), "adoce-" + Guid.NewGuid().ToString("N") + ".cdb");
    readonly AdoConnection conn = new AdoConnection(AdoVersionEnum.adVersion31);

    public AdoTests()
    {
        conn.Open("Data Source=" + file);
        // Execute returns a disposable recordset even for statements without rows, so each one is
        // disposed at once.
        conn.Execute("CREATE TABLE item (id INTEGER, name NVARCHAR(20), price FLOAT)").Dispose();
        conn.Execute("INSERT INTO item VALUES (1, 'pen', 1.5), (2, 'ink', 3.0), (3, 'pad', 2.25)").Dispose();
    }

    public void Dispose()
    {
        conn.Close();
        conn.Dispose();
        File.Delete(file);
    }

    AdoRecordset Table()
    {
        var rs = new AdoRecordset(AdoVersionEnum.adVersion31);
        rs.Open("item", conn, AdoCursorTypeEnum.adOpenKeyset, AdoLockTypeEnum.adLockOptimistic, AdoCommandEnum.adCmdTable);
        return rs;
    }

    static List<object> Column(AdoRecordset rs, string name)
    {
        var list = new List<object>();
        // MoveFirst rewinds, so Column reads every row whatever the current position, and it
        // leaves the recordset at EOF.
        for (rs.MoveFirst(); !rs.EOF; rs.MoveNext()) list.Add(rs.Fields[name].Value);
        return list;
    }

    [Fact]
    public void OpensTheDatabaseFile()
    {
        Assert.Equal(AdoObjectStateEnum.adStateOpen, conn.State);
        Assert.Equal("3.1", conn.Version);
        Assert.True(File.Exists(file));
    }

    [Fact]
    public void ExecuteReportsRowsAffectedThroughOutParameter()
    {
        int n;
        // Rows 2 and 3 have id > 1, so n comes back as 2.
        conn.Execute("UPDATE item SET price = price * 2 WHERE id > 1", out n).Dispose();
        Assert.Equal(2, n);
    }

    [Fact]
    public void MovesThroughARecordset()
    {
        using (var rs = Table())
        {
            Assert.Equal(3, rs.RecordCount);
            Assert.False(rs.BOF);
            // AbsolutePosition counts from 1: the first row is 1, and the last of three is 3.
            Assert.Equal(1, rs.AbsolutePosition);
            rs.MoveLast();
            Assert.Equal(3, rs.AbsolutePosition);
            rs.MoveNext();
            Assert.True(rs.EOF);
            // Moving on past EOF throws rather than staying in place.
            Assert.Throws<ComException>(() => rs.MoveNext());
            rs.MovePrevious();
            // MovePrevious from EOF returns to row 3, and Move(-2) lands on row 1. One more
            // MovePrevious then reaches BOF.
            rs.Move(-2);
            Assert.Equal(1, rs.AbsolutePosition);
            rs.MovePrevious();
            Assert.True(rs.BOF);
            rs.AbsolutePosition = 2;
            Assert.Equal("ink", rs.Fields["name"].Value);
        }
    }

    [Fact]
    public void QueryRecordsetReadsFieldsByIndexAndName()
    {
        using (var rs = conn.Execute("SELECT name, price FROM item WHERE id = 3"))
        {
            AdoFields f = rs.Fields;
            Assert.Equal(2, f.Count);
            Assert.Equal("pad", f[0].Value);
            Assert.Equal(2.25, f["price"].Value);
            Assert.Equal("price", f[1].Name);
            // The FLOAT column is reported as adDouble, and its values come back as double, as
            // 2.25 shows.
            Assert.Equal(AdoDataTypeEnum.adDouble, f[1].Type);
        }
    }

    [Fact]
    public void AddNewUpdateDeleteAndCancelUpdateReachTheFile()
    {
        using (var rs = Table())
        {
            rs.AddNew(new[] { "id", "name", "price" }, new object[] { 4, "cap", 0.5 });
            rs.MoveFirst();
            rs.Fields["name"].Value = "quill";
            rs.Update();
            rs.MoveLast();
            rs.Fields["name"].Value = "lost";
            // CancelUpdate drops the pending "lost" edit, so the added row stays "cap".
            // MovePrevious then reaches "pad", Delete removes it, and MoveNext lands on "cap".
            rs.CancelUpdate();
            rs.MovePrevious();
            rs.Delete();
            rs.MoveNext();
            Assert.Equal("cap", rs.Fields["name"].Value);
        }
        using (var rs = conn.Execute("SELECT name FROM item ORDER BY id"))
            Assert.Equal(new object[] { "quill", "ink", "cap" }, Column(rs, "name"));
    }

    [Fact]
    public void FindAndFilter()
    {
        using (var rs = Table())
        {
            rs.Find("name = 'pad'");
            Assert.Equal(3, rs.Fields["id"].Value);
            rs.Find("name = 'none'");
            Assert.True(rs.EOF);
            // AND binds tighter than OR. Id 1 matches by id and id 3 (pad, 2.25) by price and
            // name; ink costs 3.0 but does not match 'p*'.
            rs.Filter = "price >= 2 AND name LIKE 'p*' OR id = 1";
            Assert.Equal(new object[] { 1, 3 }, Column(rs, "id"));
            // Clearing the filter brings the count back to all three rows.
            rs.Filter = AdoFilterGroupEnum.adFilterNone;
            Assert.Equal(3, rs.RecordCount);
        }
    }

    [Fact]
    public void GetRowsGivesFieldsByRows()
    {
        using (var rs = conn.Execute("SELECT id, name FROM item ORDER BY id"))
        {
            // GetRows reads from the current row to the end and leaves the recordset at EOF. After
            // skipping id 1 it returns two rows of two fields, and [1, 1] holds "pad".
            rs.MoveNext();
            object[,] rows = rs.GetRows();
            Assert.Equal(2, rows.GetLength(0));
            Assert.Equal(2, rows.GetLength(1));
            Assert.Equal("pad", rows[1, 1]);
            Assert.True(rs.EOF);
        }
    }

    [Fact]
    public void RollbackUndoesAndCommitKeeps()
    {
        // BeginTrans returns the nesting level, 1 for the first open transaction.
        Assert.Equal(1, conn.BeginTrans());
        conn.Execute("DELETE FROM item").Dispose();
        conn.RollbackTrans();
        conn.BeginTrans();
        conn.Execute("DELETE FROM item WHERE id = 1").Dispose();
        conn.CommitTrans();
        conn.BeginTrans();
        conn.Execute("DELETE FROM item").Dispose();
        // A recordset on the same connection rolls back the connection's open transaction. The
        // last delete is undone, so the two rows left after the commit remain.
        using (var rs = Table()) rs.RollbackTrans();
        using (var rs = conn.Execute("SELECT * FROM item")) Assert.Equal(2, rs.RecordCount);
    }

    [Fact]
    public void SeekMovesInTheOrderOfTheIndex()
    {
        conn.Execute("INSERT INTO item VALUES (4, 'ink', 9.0)").Dispose();
        // Two rows are now named ink, id 2 at 3.0 and id 4 at 9.0, and the index orders them by
        // name, then price.
        conn.Execute("CREATE INDEX byname ON item (name, price)").Dispose();
        using (var rs = Table())
        {
            Assert.True(rs.Supports(AdoCursorOptionEnum.adSeek));
            rs.Index = "byname";
            // "INK" matches "ink" regardless of case, and the default seek lands on the first
            // equal key, id 2.
            rs.Seek(new object[] { "INK" });
            Assert.Equal(2, rs.Fields["id"].Value);
            rs.MoveNext();
            Assert.Equal(4, rs.Fields["id"].Value);
            rs.Seek(new object[] { "ink" }, AdoSeekEnum.adSeekLastEQ);
            Assert.Equal(4, rs.Fields["id"].Value);
            // The key after (ink, 3.0) is (ink, 9.0), which is id 4.
            rs.Seek(new object[] { "ink", 3.0 }, AdoSeekEnum.adSeekAfter);
            Assert.Equal(4, rs.Fields["id"].Value);
            // No key equals "o", so AfterEQ lands on the next key, pad.
            rs.Seek(new object[] { "o" }, AdoSeekEnum.adSeekAfterEQ);
            Assert.Equal("pad", rs.Fields["name"].Value);
            // The key before pad is the last ink, id 4. BeforeEQ with "o" finds that same row.
            rs.Seek(new object[] { "pad" }, AdoSeekEnum.adSeekBefore);
            Assert.Equal(4, rs.Fields["id"].Value);
            rs.Seek(new object[] { "o" }, AdoSeekEnum.adSeekBeforeEQ);
            Assert.Equal(4, rs.Fields["id"].Value);
            rs.Seek(new object[] { "ink" }, AdoSeekEnum.adSeekBeforeEQ);
            Assert.Equal(2, rs.Fields["id"].Value);
            rs.Seek(new object[] { "zz" });
            Assert.True(rs.EOF);
            // No key sorts before "a", and a failed seek leaves the recordset at EOF, as "zz"
            // does.
            rs.Seek(new object[] { "a" }, AdoSeekEnum.adSeekBefore);
            Assert.True(rs.EOF);
        }
    }

    [Fact]
    public void FailingStatementFillsErrorsAndThrowsItsText()
    {
        var e = Assert.Throws<ComException>(() => conn.Execute("SELECT * FROM nowhere"));
        Assert.Contains("nowhere", e.Message);
        using (AdoErrors errors = conn.Errors)
        {
            Assert.Equal(1, errors.Count);
            // The single error's description forms the end of the thrown message, and it carries a
            // nonzero native error.
            Assert.EndsWith(errors[0].Description, e.Message);
            Assert.NotEqual(0, errors[0].NativeError);
        }
    }

    [Fact]
    public void PropertiesAndCollectionsIterateWithForeach()
    {
        var names = new List<string>();
        using (AdoProperties props = conn.Properties)
            foreach (AdoProperty p in props) names.Add(p.Name);
        Assert.Contains("Data Source", names);
        Assert.Equal(file, conn.Properties["Data Source"].Value);
        // Provider Name refuses a write, while Data Source accepts a new value and reads it back.
        Assert.Throws<ComException>(() => conn.Properties["Provider Name"].Value = "x");
        conn.Properties["Data Source"].Value = "other.cdb";
        Assert.Equal("other.cdb", conn.Properties["Data Source"].Value);
        names.Clear();
        using (var rs = Table())
            foreach (AdoField f in rs.Fields) names.Add(f.Name);
        Assert.Equal(new[] { "id", "name", "price" }, names);
    }
}

public class ComRuntimeTests
{
    [Fact]
    public void UnknownProgIdThrowsTheSystemText()
    {
        var e = Assert.Throws<ComException>(() => new ComObject("No.Such.Object"));
        // The HRESULT is kept as a signed int, and the message puts the code in hex before the
        // system text.
        Assert.Equal(unchecked((int)0x80040154), e.ErrorCode);
        Assert.Equal("0x80040154: Class not registered", e.Message);
    }

    [Fact]
    public void FailedCallByNameThrowsTheSystemText()
    {
        using (var o = new ComObject("ADOCE.Connection.3.1"))
        {
            Assert.Equal("0x80020006: Unknown name.", Assert.Throws<ComException>(() => o.Invoke("NoSuchMember", InvokeFlags.Method)).Message);
            Assert.Equal("0x8002000E: Invalid number of parameters.", Assert.Throws<ComException>(() => o.Invoke("Close", InvokeFlags.Method, 1)).Message);
        }
    }

    [Fact]
    public void EventReachesComEventAndItsOutParameterComesBack()
    {
        using (var o = new ComObject("ADOCE.Connection.3.1"))
        {
            ComEventArgs seen = null;
            // The handler writes through the OutParameter in slot 1, and the ByRef passed to Fire
            // receives that value.
            o.ComEvent += (s, e) => { seen = e; ((OutParameter)e.Parameters[1]).Value = "done"; };
            var slot = new ByRef("start");
            ComEvents.Fire(Bridge.Target(o.Handle), "Notice", 7, slot);
            Assert.Equal("Notice", seen.Name);
            Assert.Equal(7, seen.Parameters[0]);
            Assert.Equal("done", slot.Value);
        }
    }

    [Fact]
    public void HandlerExceptionComesBackToTheSource()
    {
        using (var o = new ComObject("ADOCE.Connection.3.1"))
        {
            o.ComEvent += (s, e) => { throw new ComException(ErrorCodes.E_INVALIDARG, "refused"); };
            // A ComException thrown in the handler reaches the firing side as a Fault with the
            // same HRESULT, and the Fault's message ends with the handler's text.
            var f = Assert.Throws<Fault>(() => ComEvents.Fire(Bridge.Target(o.Handle), "Notice"));
            Assert.Equal(ErrorCodes.E_INVALIDARG, f.HResult);
            Assert.EndsWith("refused", f.Message);
        }
    }
}
