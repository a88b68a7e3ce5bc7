Option Explicit On

Partial Class frmSaveOrders
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblProductNameVal As System.Windows.Forms.Label
    Friend WithEvents lblPriceVal As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
    Friend WithEvents lblTotalVal As System.Windows.Forms.Label
    Friend WithEvents mitSave As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblName = New System.Windows.Forms.Label
        Me.lblProductNameVal = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblPriceVal = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtQuantity = New System.Windows.Forms.TextBox
        Me.lblTotalVal = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mitSave = New System.Windows.Forms.MenuItem
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblName.ForeColor = System.Drawing.Color.Gray
        Me.lblName.Location = New System.Drawing.Point(28, 1)
        Me.lblName.Size = New System.Drawing.Size(120, 17)
        Me.lblName.Text = "Product Name:"
        '
        'lblProductNameVal
        '
        Me.lblProductNameVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblProductNameVal.Location = New System.Drawing.Point(8, 24)
        Me.lblProductNameVal.Size = New System.Drawing.Size(160, 17)
        Me.lblProductNameVal.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.ForeColor = System.Drawing.Color.Gray
        Me.Label4.Location = New System.Drawing.Point(60, 56)
        Me.Label4.Size = New System.Drawing.Size(56, 17)
        Me.Label4.Text = "Price:"
        '
        'lblPriceVal
        '
        Me.lblPriceVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblPriceVal.ForeColor = System.Drawing.Color.Navy
        Me.lblPriceVal.Location = New System.Drawing.Point(12, 80)
        Me.lblPriceVal.Size = New System.Drawing.Size(152, 17)
        Me.lblPriceVal.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.ForeColor = System.Drawing.Color.Gray
        Me.Label6.Location = New System.Drawing.Point(2, 120)
        Me.Label6.Size = New System.Drawing.Size(84, 22)
        Me.Label6.Text = "Quantity:"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Location = New System.Drawing.Point(104, 120)
        Me.Label1.Size = New System.Drawing.Size(56, 22)
        Me.Label1.Text = "Total:"
        '
        'txtQuantity
        '
        Me.txtQuantity.ForeColor = System.Drawing.Color.Navy
        Me.txtQuantity.Location = New System.Drawing.Point(4, 144)
        Me.txtQuantity.Size = New System.Drawing.Size(68, 25)
        Me.txtQuantity.Text = "1"
        '
        'lblTotalVal
        '
        Me.lblTotalVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblTotalVal.ForeColor = System.Drawing.Color.Navy
        Me.lblTotalVal.Location = New System.Drawing.Point(88, 144)
        Me.lblTotalVal.Size = New System.Drawing.Size(80, 22)
        Me.lblTotalVal.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.mitSave)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Back"
        '
        'mitSave
        '
        Me.mitSave.Text = "Save"
        '
        'frmSaveOrders
        '
        Me.Controls.Add(Me.lblTotalVal)
        Me.Controls.Add(Me.txtQuantity)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblPriceVal)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblProductNameVal)
        Me.Controls.Add(Me.lblName)
        Me.Menu = Me.MainMenu1
        Me.Text = "SaveOrder"

    End Sub

End Class
