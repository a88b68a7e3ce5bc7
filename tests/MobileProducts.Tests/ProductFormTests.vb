Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports MobileProducts
Imports Xunit

' Drives ProductForm's buttons as a user would, against a publisher folder built from Northwind.sql
' and a device folder, both in a temporary folder. Each message box is recorded and closed.
Public Class ProductFormTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own publisher and device
    ''' folders.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "mobileproducts-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly pubFile As String = Path.Combine(dir, "publisher", "Northwind.db")
    ''' <summary>
    ''' This is where DevicePath puts "\My Documents\products.sdf" once DEVICE_ROOT names the device
    ''' folder.
    ''' </summary>
    Private ReadOnly replicaFile As String = Path.Combine(dir, "device", "My Documents", "products.sdf")
    Private ReadOnly boxes As New List(Of String)
    ''' <summary>
    ''' WithEvents lets Closer_Tick attach through Handles. The short interval closes boxes quickly
    ''' during button clicks.
    ''' </summary>
    Private WithEvents Closer As New Timer With {.Interval = 20}
    Private form As ProductForm

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(pubFile))
        ' The whole Northwind.sql script, read from the working folder, runs as one command to
        ' build the publisher database.
        Using conn As New SqliteConnection("Data Source=" & pubFile), cmd As New SqliteCommand(File.ReadAllText("Northwind.sql"), conn)
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
        ' Both variables are process-wide and set before any form exists. Dispose clears them so
        ' later tests start unset.
        Environment.SetEnvironmentVariable("DEVICE_ROOT", Path.Combine(dir, "device"))
        Environment.SetEnvironmentVariable("SQLCE_PUBLISHER", Path.GetDirectoryName(pubFile))
        ' Closer starts here so that boxes are closed in every test, including those raised while
        ' Main runs.
        Closer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Stop()
        If form IsNot Nothing Then form.Dispose()
        Environment.SetEnvironmentVariable("DEVICE_ROOT", Nothing)
        Environment.SetEnvironmentVariable("SQLCE_PUBLISHER", Nothing)
        Directory.Delete(dir, True)
    End Sub

    Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
        For Each f As Form In Application.OpenForms
            ' Matching on the type name leaves ProductForm itself open. Each box is recorded as
            ' "caption: text", and only one is closed per tick because Close changes OpenForms.
            If f.GetType().Name = "MessageBoxForm" Then
                boxes.Add(f.Text & ": " & CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shown creates and shows the form at most once per test. Dispose disposes it.
    ''' </summary>
    Private Function Shown() As ProductForm
        If form Is Nothing Then
            form = New ProductForm()
            form.Show()
        End If
        Return form
    End Function

    ' Clicks a button and returns the message boxes it showed.
    Private Function Click(ByVal button As Button) As String
        ' boxes is cleared first so the result holds only this click's boxes. Any box the handler
        ' shows runs a modal loop in which Closer ticks, so each box is recorded by the time
        ' PerformClick returns. With no box, the result is "".
        boxes.Clear()
        button.PerformClick()
        Return String.Join(" | ", boxes)
    End Function

    Private Function Publisher(ByVal sql As String, ByVal ParamArray args() As Object) As Object
        Using conn As New SqliteConnection("Data Source=" & pubFile), cmd As New SqliteCommand(sql, conn)
            conn.Open()
            For i As Integer = 0 To args.Length - 1
                ' Parameters are named @p0, @p1 and so on, in argument order.
                cmd.Parameters.AddWithValue("@p" & i, args(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ' Counts this process's open files on the device's replica.
    Private Function ReplicaHandles() As Integer
        ' On Linux each /proc/self/fd entry is a link to a file this process has open. Counting
        ' the links that point at replicaFile gives the replica handles still open.
        Return Directory.GetFiles("/proc/self/fd").Count(Function(fd) New Mono.Unix.UnixSymbolicLinkInfo(fd).ContentsPath = replicaFile)
    End Function

    <Fact>
    Public Sub MainCreatesReplicaOfPublication()
        Dim seen As String = Nothing
        ' Main blocks in its message loop. This timer ticks inside that loop, clicks Create and
        ' closes the main form so that Main returns.
        Dim driver As New Timer With {.Interval = 50}
        AddHandler driver.Tick,
            Sub()
                ' Stopping first makes the handler run only once, even though the click's box
                ' keeps the loop ticking.
                driver.Stop()
                Dim main As ProductForm = Application.OpenForms.OfType(Of ProductForm)().First()
                seen = Click(main.CreateButton)
                main.Close()
            End Sub
        driver.Start()
        ProductForm.Main()
        Assert.Equal("Replicated: Replica database created", seen)
        ' Opening the replica with SQLite directly checks that Create copied the Products table
        ' into it.
        Using conn As New SqliteConnection("Data Source=" & replicaFile),
              cmd As New SqliteCommand("SELECT COUNT(*) FROM Products", conn)
            conn.Open()
            Assert.Equal(77L, cmd.ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub CreateTwiceReplacesReplicaAndDropsUnsentEdits()
        Dim f As ProductForm = Shown()
        Click(f.CreateButton)
        Click(f.FetchButton)
        ' This edit is never synchronized. A second Create must replace the replica, so the first
        ' product reads its publisher value again.
        f.InStock.Value = 7
        Click(f.UpdateButton)
        Click(f.FinishButton)
        Assert.Equal("Replicated: Replica database created", Click(f.CreateButton))
        Click(f.FetchButton)
        Assert.Equal(39D, f.InStock.Value)
    End Sub

    <Fact>
    Public Sub FetchShowsFirstProductAndLocksOtherJobs()
        Dim f As ProductForm = Shown()
        Click(f.CreateButton)
        Assert.Equal("", Click(f.FetchButton))
        Assert.Equal("Chai", f.ProductName.Text)
        Assert.Equal(39D, f.InStock.Value)
        ' While a fetch is open, only Next, Update and Finish are usable.
        ' FinishClosesAndEnablesFetchAgain checks the reverse.
        Assert.False(f.CreateButton.Enabled Or f.SynchronizeButton.Enabled Or f.FetchButton.Enabled)
        Assert.True(f.NextButton.Enabled And f.UpdateButton.Enabled And f.FinishButton.Enabled)
    End Sub

    <Fact>
    Public Sub NextShowsFollowingProduct()
        Dim f As ProductForm = Shown()
        Click(f.CreateButton)
        Click(f.FetchButton)
        Click(f.NextButton)
        Assert.Equal("Chang", f.ProductName.Text)
        Assert.Equal(17D, f.InStock.Value)
    End Sub

    <Fact>
    Public Sub UpdateWritesUnitsInStockOfShownProduct()
        Dim f As ProductForm = Shown()
        Click(f.CreateButton)
        Click(f.FetchButton)
        Click(f.NextButton)
        ' The edit goes to the second product. After Finish and a new fetch, the first product
        ' still holds 39 and the second holds 4321, so Update wrote only the shown row and kept
        ' it.
        f.InStock.Value = 4321
        Assert.Equal("Updated: Database updated", Click(f.UpdateButton))
        Click(f.FinishButton)
        Click(f.FetchButton)
        Assert.Equal(39D, f.InStock.Value)
        Click(f.NextButton)
        Assert.Equal(4321D, f.InStock.Value)
    End Sub

    <Fact>
    Public Sub FinishClosesAndEnablesFetchAgain()
        Dim f As ProductForm = Shown()
        Click(f.CreateButton)
        Click(f.FetchButton)
        Assert.Equal("Closed: Database connection closed", Click(f.FinishButton))
        Assert.Equal("", f.ProductName.Text)
        Assert.True(f.FetchButton.Enabled And f.CreateButton.Enabled And f.SynchronizeButton.Enabled)
        Assert.False(f.NextButton.Enabled Or f.UpdateButton.Enabled Or f.FinishButton.Enabled)
    End Sub

    <Fact>
    Public Sub SynchronizeSendsUpdateToPublisherAndPullsItsChanges()
        Dim f As ProductForm = Shown()
        Click(f.CreateButton)
        Click(f.FetchButton)
        f.InStock.Value = 55
        Click(f.UpdateButton)
        Click(f.FinishButton)
        ' One Synchronize must move changes both ways: 55 goes from the replica up to the
        ' publisher, and 3 comes from the publisher down to the replica.
        Publisher("UPDATE Products SET UnitsInStock = 3 WHERE ProductID = 2")
        Assert.Equal("Synchronized: Databases synchronized", Click(f.SynchronizeButton))
        ' SQLite returns integer columns as Long, hence 55L.
        Assert.Equal(55L, Publisher("SELECT UnitsInStock FROM Products WHERE ProductID = 1"))
        Click(f.FetchButton)
        Click(f.NextButton)
        Assert.Equal(3D, f.InStock.Value)
    End Sub

    <Fact>
    Public Sub FetchOfEmptyReplicaLeavesNoConnectionOpen()
        ' With an empty publisher, the replica Create builds holds no products.
        Publisher("DELETE FROM Products")
        Dim f As ProductForm = Shown()
        Click(f.CreateButton)
        Assert.Equal("No Products: No products found", Click(f.FetchButton))
        Assert.True(f.FetchButton.Enabled)
        ' The fetch that found nothing must still close its connection.
        Assert.Equal(0, ReplicaHandles())
    End Sub

    <Fact>
    Public Sub FetchWithoutDatabaseShowsSqlCeError()
        Dim f As ProductForm = Shown()
        ' With no Create, no replica file exists, so Fetch reports the SQL CE error.
        Dim shownBoxes As String = Click(f.FetchButton)
        Assert.StartsWith("Error fetching data: The database file cannot be found.", shownBoxes)
        Assert.True(f.FetchButton.Enabled)
    End Sub

    <Fact>
    Public Sub CreateWithoutPublisherShowsSqlCeError()
        ' Pointing at a missing folder makes Create fail, so the Fetch after it fails too. Neither
        ' failure may leave the replica open.
        Environment.SetEnvironmentVariable("SQLCE_PUBLISHER", Path.Combine(dir, "nowhere"))
        Dim f As ProductForm = Shown()
        Assert.StartsWith("Error subscribing to database: The publisher database Northwind cannot be found.", Click(f.CreateButton))
        Assert.StartsWith("Error fetching data: ", Click(f.FetchButton))
        Assert.Equal(0, ReplicaHandles())
    End Sub
End Class
