' Windows Forms program whose form, on load, fetches an authors DataSet from the PdaWS service and
' binds its Authors table to the grid.
Imports PdaClient.PdaData

Public Class Authors

    Private authorsData As DataSet

    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Authors())
    End Sub 'Main

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub AuthorsLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim pda As New PdaWS()

        authorsData = pda.GetAuthors()
        ' A DataSet with no table named Authors gives Nothing here, leaving the grid empty.
        AuthorsGrid.DataSource = authorsData.Tables("Authors")
    End Sub

End Class
