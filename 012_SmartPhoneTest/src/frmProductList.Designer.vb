Partial Public Class frmProductList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblPriceVal As System.Windows.Forms.Label
    Friend WithEvents cboCategory As System.Windows.Forms.ComboBox
    Friend WithEvents cboProducts As System.Windows.Forms.ComboBox
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents lblProducts As System.Windows.Forms.Label
    Friend WithEvents mitBack As System.Windows.Forms.MenuItem
    Friend WithEvents mitGo As System.Windows.Forms.MenuItem
    Friend WithEvents lblPrice As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cboCategory = New System.Windows.Forms.ComboBox()
        Me.cboProducts = New System.Windows.Forms.ComboBox()
        Me.lblCategory = New System.Windows.Forms.Label()
        Me.lblProducts = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mitBack = New System.Windows.Forms.MenuItem()
        Me.mitGo = New System.Windows.Forms.MenuItem()
        Me.lblPrice = New System.Windows.Forms.Label()
        Me.lblPriceVal = New System.Windows.Forms.Label()
        '
        'cboCategory
        '
        Me.cboCategory.Location = New System.Drawing.Point(4, 24)
        Me.cboCategory.Size = New System.Drawing.Size(168, 26)
        '
        'cboProducts
        '
        Me.cboProducts.Location = New System.Drawing.Point(4, 88)
        Me.cboProducts.Size = New System.Drawing.Size(168, 26)
        '
        'lblCategory
        '
        Me.lblCategory.ForeColor = System.Drawing.Color.Gray
        Me.lblCategory.Location = New System.Drawing.Point(38, 1)
        Me.lblCategory.Size = New System.Drawing.Size(100, 22)
        Me.lblCategory.Text = "Category List:"
        '
        'lblProducts
        '
        Me.lblProducts.ForeColor = System.Drawing.Color.Gray
        Me.lblProducts.Location = New System.Drawing.Point(40, 64)
        Me.lblProducts.Size = New System.Drawing.Size(96, 22)
        Me.lblProducts.Text = "Product List:"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mitBack)
        Me.MainMenu1.MenuItems.Add(Me.mitGo)
        '
        'mitBack
        '
        Me.mitBack.Text = "Back"
        '
        'mitGo
        '
        Me.mitGo.Text = "Go"
        '
        'lblPrice
        '
        Me.lblPrice.ForeColor = System.Drawing.Color.Gray
        Me.lblPrice.Location = New System.Drawing.Point(2, 144)
        Me.lblPrice.Size = New System.Drawing.Size(62, 22)
        Me.lblPrice.Text = "Price:  $"
        '
        'lblPriceVal
        '
        Me.lblPriceVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblPriceVal.ForeColor = System.Drawing.Color.Navy
        Me.lblPriceVal.Location = New System.Drawing.Point(64, 144)
        Me.lblPriceVal.Size = New System.Drawing.Size(104, 22)
        '
        'frmProductList
        '
        Me.Controls.Add(Me.lblPriceVal)
        Me.Controls.Add(Me.lblPrice)
        Me.Controls.Add(Me.lblProducts)
        Me.Controls.Add(Me.lblCategory)
        Me.Controls.Add(Me.cboCategory)
        Me.Controls.Add(Me.cboProducts)
        Me.Menu = Me.MainMenu1
        Me.Text = "ProductList"

    End Sub

End Class
