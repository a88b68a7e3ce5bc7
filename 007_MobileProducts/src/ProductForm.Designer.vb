Partial Public Class ProductForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CreateButton As System.Windows.Forms.Button
    Friend WithEvents SynchronizeButton As System.Windows.Forms.Button
    Friend WithEvents UpdateButton As System.Windows.Forms.Button
    Friend WithEvents ProductName As System.Windows.Forms.Label
    Friend WithEvents InStock As System.Windows.Forms.NumericUpDown
    Friend WithEvents FetchButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents FinishButton As System.Windows.Forms.Button
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CreateButton = New System.Windows.Forms.Button()
        Me.SynchronizeButton = New System.Windows.Forms.Button()
        Me.UpdateButton = New System.Windows.Forms.Button()
        Me.ProductName = New System.Windows.Forms.Label()
        Me.InStock = New System.Windows.Forms.NumericUpDown()
        Me.FetchButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 18.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.Label1.Location = New System.Drawing.Point(0, 8)
        Me.Label1.Size = New System.Drawing.Size(232, 32)
        Me.Label1.Text = "Northwind Traders"
        '
        'CreateButton
        '
        Me.CreateButton.Location = New System.Drawing.Point(8, 48)
        Me.CreateButton.Size = New System.Drawing.Size(112, 22)
        Me.CreateButton.Text = "Create Database"
        '
        'SynchronizeButton
        '
        Me.SynchronizeButton.Location = New System.Drawing.Point(8, 80)
        Me.SynchronizeButton.Size = New System.Drawing.Size(122, 22)
        Me.SynchronizeButton.Text = "Synchronize"
        '
        'UpdateButton
        '
        Me.UpdateButton.Enabled = False
        Me.UpdateButton.Location = New System.Drawing.Point(144, 80)
        Me.UpdateButton.Size = New System.Drawing.Size(56, 22)
        Me.UpdateButton.Text = "Update"
        '
        'ProductName
        '
        Me.ProductName.Location = New System.Drawing.Point(8, 120)
        Me.ProductName.Size = New System.Drawing.Size(216, 20)
        '
        'InStock
        '
        Me.InStock.Location = New System.Drawing.Point(104, 152)
        Me.InStock.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.InStock.Size = New System.Drawing.Size(64, 20)
        '
        'FetchButton
        '
        Me.FetchButton.Location = New System.Drawing.Point(8, 184)
        Me.FetchButton.Size = New System.Drawing.Size(48, 22)
        Me.FetchButton.Text = "Fetch"
        '
        'NextButton
        '
        Me.NextButton.Enabled = False
        Me.NextButton.Location = New System.Drawing.Point(72, 184)
        Me.NextButton.Size = New System.Drawing.Size(48, 22)
        Me.NextButton.Text = "Next"
        '
        'FinishButton
        '
        Me.FinishButton.Enabled = False
        Me.FinishButton.Location = New System.Drawing.Point(136, 184)
        Me.FinishButton.Size = New System.Drawing.Size(48, 22)
        Me.FinishButton.Text = "Finish"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 152)
        Me.Label2.Size = New System.Drawing.Size(88, 20)
        Me.Label2.Text = "In Stock:"
        '
        'ProductForm
        '
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.FinishButton)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.FetchButton)
        Me.Controls.Add(Me.InStock)
        Me.Controls.Add(Me.ProductName)
        Me.Controls.Add(Me.UpdateButton)
        Me.Controls.Add(Me.SynchronizeButton)
        Me.Controls.Add(Me.CreateButton)
        Me.Controls.Add(Me.Label1)
        Me.Menu = Me.MainMenu1
        Me.Text = "Products In Stock"

    End Sub

End Class
