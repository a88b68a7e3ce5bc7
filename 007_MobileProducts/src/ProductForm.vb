' A handheld form keeps a local SQL Server CE copy of a product table in step with a server
' publication through merge replication, and lets the user page through products and edit stock
' counts. Create rebuilds the local file and fills it by replicating, and Synchronize replicates
' again to exchange changes. Fetch opens the shared connection and reader and shows the first row.
' Next moves through the reader, Update writes the shown row's stock, and Finish closes the
' reader. The button enabling in Fetch and Finish keeps that order, so Next and Update only run
' while the reader is open.
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Net

Partial Public Class ProductForm

    Private Const INTERNETURL As String = "http://192.168.0.133/Northwind/sscesa20.dll"
    Private Const PUBLISHERSERVER As String = "dbserver.example\REPLICA"
    Private Const PUBLISHERDATABASE As String = "Northwind"
    Private Const PUBLISHERSECURITYMODE As SecurityType = SecurityType.NTAuthentication
    Private Const PUBLICATION As String = "NorthwindProducts"
    ''' <summary>
    ''' Not a Const because Dns.GetHostName runs when the form object is created; the device's host
    ''' name then serves as the subscriber name for the publication.
    ''' </summary>
    Private SUBSCRIBER As String = Dns.GetHostName()
    Private Const LOCALDATABASE As String = "\My Documents\products.sdf"
    ''' <summary>
    ''' The engine, the replication object and the connection all use this one string, so they all
    ''' work on the same local file.
    ''' </summary>
    Private Const CONNECTIONSTRING As String = "data source=" + LOCALDATABASE
    ''' <summary>
    ''' The connection and reader live across button clicks: Fetch opens them, Next and Update use
    ''' them, and Finish closes them.
    ''' </summary>
    Private ceConn As SqlCeConnection = Nothing
    Private ceReader As SqlCeDataReader = Nothing
    ''' <summary>
    ''' Key of the row now on screen, which Update uses in its WHERE clause.
    ''' </summary>
    Private productId As Integer

    Public Shared Sub Main()
        Application.Run(New ProductForm())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Builds the replication settings from the constants and runs Synchronize, which exchanges
    ''' changes in both directions; failures surface as SqlCeException to the calling handler.
    ''' </summary>
    Private Sub ReplicateData()
        Dim replica As SqlCeReplication
        replica = New SqlCeReplication()
        replica.InternetUrl = INTERNETURL
        replica.Publisher = PUBLISHERSERVER
        replica.PublisherDatabase = PUBLISHERDATABASE
        replica.PublisherSecurityMode = PUBLISHERSECURITYMODE
        replica.Publication = PUBLICATION
        replica.Subscriber = SUBSCRIBER
        replica.SubscriberConnectionString = CONNECTIONSTRING
        replica.Synchronize()
    End Sub

    Private Sub CreateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateButton.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim sqlCeDb As SqlCeEngine = New SqlCeEngine(CONNECTIONSTRING)
            ' CreateDatabase fails when the file already exists, so any old replica is removed
            ' first and each Create starts from an empty file.
            If File.Exists(DevicePath(LOCALDATABASE)) Then
                File.Delete(DevicePath(LOCALDATABASE))
            End If
            sqlCeDb.CreateDatabase()
            ' The new database is empty until this first synchronization brings in the
            ' publication's tables and rows.
            ReplicateData()
            Cursor.Current = Cursors.Default
            MessageBox.Show("Replica database created", "Replicated", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        Catch ex As SqlCeException
            Cursor.Current = Cursors.Default
            ' One SqlCeException can carry several errors, so each one gets its own message box.
            For Each er As SqlCeError In ex.Errors
                MessageBox.Show(er.Message, "Error subscribing to database", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Next er
        End Try
    End Sub

    Private Sub FetchButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FetchButton.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            ceConn = New SqlCeConnection(CONNECTIONSTRING)
            ceConn.Open()
            Dim cmd As New SqlCeCommand( _
                "SELECT ProductID, ProductName, UnitsInStock FROM Products ORDER BY ProductID", _
                ceConn)
            ' With CloseConnection, closing the reader also closes ceConn; the no-rows branch
            ' below and Finish rely on this instead of closing the connection directly.
            ceReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            ' On success only Next, Update and Finish stay enabled, so Create and Synchronize
            ' cannot run while the local file is held open.
            If ceReader.Read() Then
                productId = ceReader.GetInt32(0)
                ProductName.Text = ceReader.GetString(1)
                ' GetInt16 reads UnitsInStock as a 16-bit value, which matches the SmallInt
                ' parameter that Update writes back.
                InStock.Value = ceReader.GetInt16(2)
                FetchButton.Enabled = False
                CreateButton.Enabled = False
                SynchronizeButton.Enabled = False
                NextButton.Enabled = True
                FinishButton.Enabled = True
                UpdateButton.Enabled = True
                Cursor.Current = Cursors.Default
            Else
                ceReader.Close()
                Cursor.Current = Cursors.Default
                MessageBox.Show("No products found", "No Products", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            End If
        Catch ex As SqlCeException
            ceConn.Close()
            Cursor.Current = Cursors.Default
            For Each er As SqlCeError In ex.Errors
                MessageBox.Show(er.Message, "Error fetching data", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Next er
        End Try
    End Sub

    Private Sub NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Advances the reader that Fetch opened. At the end of the rows it only shows a
            ' message, and the reader stays open until Finish.
            If ceReader.Read() Then
                productId = ceReader.GetInt32(0)
                ProductName.Text = ceReader.GetString(1)
                InStock.Value = ceReader.GetInt16(2)
                Cursor.Current = Cursors.Default
            Else
                Cursor.Current = Cursors.Default
                MessageBox.Show("No more products available", "No More Products", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            End If
        Catch ex As SqlCeException
            Cursor.Current = Cursors.Default
            For Each er As SqlCeError In ex.Errors
                MessageBox.Show(er.Message, "Error fetching data", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Next er
        End Try
    End Sub

    Private Sub UpdateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateButton.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Runs on ceConn, which is still open because the reader holds it. The ? markers are
            ' positional, so the parameters must be added stock first and ID second. For example,
            ' product 7 shown with a stock of 25 gives UnitsInStock = 25 WHERE ProductID = 7.
            Dim cmd As New SqlCeCommand( _
                "UPDATE Products SET UnitsInStock = ? WHERE ProductID = ?", _
                ceConn)
            ' CShort turns the control's value into a 16-bit integer to match the SmallInt column.
            cmd.Parameters.Add("UnitsInStock", SqlDbType.SmallInt).Value = CShort(InStock.Value)
            cmd.Parameters.Add("ProductID", SqlDbType.Int).Value = productId
            ' Only the local replica changes here; the server sees the change after the next
            ' Synchronize.
            cmd.ExecuteNonQuery()
            Cursor.Current = Cursors.Default
            MessageBox.Show("Database updated", "Updated", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        Catch ex As SqlCeException
            Cursor.Current = Cursors.Default
            For Each er As SqlCeError In ex.Errors
                MessageBox.Show(er.Message, "Error updating local database", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Next er
        End Try
    End Sub

    Private Sub FinishButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            ProductName.Text = ""
            InStock.Value = 0
            ' Closing the reader also closes ceConn through CloseConnection. Re-enabling Fetch,
            ' Create and Synchronize is then possible because the file is no longer held open.
            ceReader.Close()
            FetchButton.Enabled = True
            CreateButton.Enabled = True
            SynchronizeButton.Enabled = True
            NextButton.Enabled = False
            FinishButton.Enabled = False
            UpdateButton.Enabled = False
            Cursor.Current = Cursors.Default
            MessageBox.Show("Database connection closed", "Closed", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        Catch ex As SqlCeException
            Cursor.Current = Cursors.Default
            For Each er As SqlCeError In ex.Errors
                MessageBox.Show(er.Message, "Error closing connection", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Next er
        End Try
    End Sub

    Private Sub SynchronizeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SynchronizeButton.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Uses the same settings as Create, so local stock edits go up to the server and
            ' server changes come down into the existing file.
            ReplicateData()
            Cursor.Current = Cursors.Default
            MessageBox.Show("Databases synchronized", "Synchronized", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        Catch ex As SqlCeException
            Cursor.Current = Cursors.Default
            For Each er As SqlCeError In ex.Errors
                MessageBox.Show(er.Message, "Error synchronizing with server database", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Next er
        End Try
    End Sub

End Class
