Partial Class frmSaveOrders
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Win Form Designer
    'It can be modified using the Win Form Designer.  
    'Do not modify it using the code editor.

    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblProductNameVal As System.Windows.Forms.Label
    Friend WithEvents lblPriceVal As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
    Friend WithEvents lblTotalVal As System.Windows.Forms.Label
    Friend WithEvents mitSave As System.Windows.Forms.MenuItem
    Friend WithEvents lblPrice As System.Windows.Forms.Label
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents mitBack As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblProductNameVal = New System.Windows.Forms.Label()
        Me.lblPrice = New System.Windows.Forms.Label()
        Me.lblPriceVal = New System.Windows.Forms.Label()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.txtQuantity = New System.Windows.Forms.TextBox()
        Me.lblTotalVal = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mitBack = New System.Windows.Forms.MenuItem()
        Me.mitSave = New System.Windows.Forms.MenuItem()
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblName.ForeColor = System.Drawing.Color.Gray
        Me.lblName.Location = New System.Drawing.Point(28, 1)
        Me.lblName.Size = New System.Drawing.Size(140, 22)
        Me.lblName.Text = "Product Name:"
        Me.lblProductNameVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblProductNameVal.Location = New System.Drawing.Point(8, 24)
        Me.lblProductNameVal.Size = New System.Drawing.Size(160, 22)
        Me.lblProductNameVal.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblPrice.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblPrice.ForeColor = System.Drawing.Color.Gray
        Me.lblPrice.Location = New System.Drawing.Point(60, 56)
        Me.lblPrice.Size = New System.Drawing.Size(56, 22)
        Me.lblPrice.Text = "Price:"
        Me.lblPriceVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblPriceVal.ForeColor = System.Drawing.Color.Navy
        Me.lblPriceVal.Location = New System.Drawing.Point(12, 80)
        Me.lblPriceVal.Size = New System.Drawing.Size(152, 22)
        Me.lblPriceVal.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblQuantity.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblQuantity.ForeColor = System.Drawing.Color.Gray
        Me.lblQuantity.Location = New System.Drawing.Point(2, 120)
        Me.lblQuantity.Size = New System.Drawing.Size(84, 22)
        Me.lblQuantity.Text = "Quantity:"
        Me.lblTotal.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTotal.ForeColor = System.Drawing.Color.Gray
        Me.lblTotal.Location = New System.Drawing.Point(104, 120)
        Me.lblTotal.Size = New System.Drawing.Size(56, 22)
        Me.lblTotal.Text = "Total:"
        Me.txtQuantity.ForeColor = System.Drawing.Color.Navy
        Me.txtQuantity.Location = New System.Drawing.Point(4, 144)
        Me.txtQuantity.Size = New System.Drawing.Size(68, 25)
        Me.txtQuantity.Text = "1"
        Me.lblTotalVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblTotalVal.ForeColor = System.Drawing.Color.Navy
        Me.lblTotalVal.Location = New System.Drawing.Point(88, 144)
        Me.lblTotalVal.Size = New System.Drawing.Size(80, 22)
        Me.lblTotalVal.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.MainMenu1.MenuItems.Add(Me.mitBack)
        Me.MainMenu1.MenuItems.Add(Me.mitSave)
        Me.mitBack.Text = "Back"
        Me.mitSave.Text = "Save"
        Me.Controls.Add(Me.lblTotalVal)
        Me.Controls.Add(Me.txtQuantity)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.lblQuantity)
        Me.Controls.Add(Me.lblPriceVal)
        Me.Controls.Add(Me.lblPrice)
        Me.Controls.Add(Me.lblProductNameVal)
        Me.Controls.Add(Me.lblName)
        Me.Menu = Me.MainMenu1
        Me.Text = "SaveOrder"
    End Sub

#End Region

End Class
