Partial Class Authors
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents AuthorsGrid As System.Windows.Forms.DataGrid
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.AuthorsGrid = New System.Windows.Forms.DataGrid
        '
        'AuthorsGrid
        '
        Me.AuthorsGrid.Size = New System.Drawing.Size(240, 272)
        Me.AuthorsGrid.Text = "DataGrid1"
        Me.Controls.Add(Me.AuthorsGrid)
        '
        'Authors
        '
        Me.Menu = Me.MainMenu1
        Me.Text = "Authors"

    End Sub

End Class
