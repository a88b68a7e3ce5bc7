Imports System.Diagnostics
Imports System.IO
Imports System.Linq
Imports System.Data
Imports PdaClient
Imports Xunit

' Opens the Authors form as a user does, on the PdaData site and the SQL Server stand-in (stubs/),
' started here by their scripts and stopped by pid. A lock file, held by a flock child process,
' keeps other test runs off the two ports meanwhile.
Public Class AuthorsTests
    Implements IDisposable

    Private ReadOnly root As String = FindRoot()
    Private ReadOnly holder As Process

    Public Sub New()
        Dim psi As New ProcessStartInfo("flock", "-w 600 /tmp/parts-servers.lock sh -c 'echo locked; exec cat'")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        holder = Process.Start(psi)
        If holder.StandardOutput.ReadLine() <> "locked" Then Throw New InvalidOperationException("servers lock not taken")
        Run("SqlServer/start.sh")
        Run("AspNetHost/start.sh")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("AspNetHost/stop.sh")
        Run("SqlServer/stop.sh")
        holder.StandardInput.Close()
        holder.WaitForExit()
    End Sub

    Private Shared Function FindRoot() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(d, "stubs"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Return d
    End Function

    Private Sub Run(ByVal script As String)
        Dim psi As New ProcessStartInfo("sh", Path.Combine(root, "stubs", script))
        psi.UseShellExecute = False
        Dim p As Process = Process.Start(psi)
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New InvalidOperationException(script & " failed")
    End Sub

    <Fact>
    Public Sub LoadingTheFormFillsTheGridWithTheAuthors()
        Using form As New Authors()
            form.Show()

            Dim table As DataTable = CType(form.AuthorsGrid.DataSource, DataTable)
            Assert.Equal("Authors", table.TableName)
            Assert.Equal(New String() {"172-32-1176 Johnson White", "213-46-8915 Marjorie Green", "238-95-7766 Cheryl Carson",
                "267-41-2394 Michael O'Leary", "274-80-9391 Dean Straight"},
                table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)))
        End Using
    End Sub
End Class
