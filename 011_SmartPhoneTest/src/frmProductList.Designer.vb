Option Explicit On

Partial Class frmProductList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboxCategory As System.Windows.Forms.ComboBox
    Friend WithEvents cboxProducts As System.Windows.Forms.ComboBox
    Friend WithEvents lblPriceVal As System.Windows.Forms.Label
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cboxCategory = New System.Windows.Forms.ComboBox
        Me.cboxProducts = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblPriceVal = New System.Windows.Forms.Label
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        '
        'cboxCategory
        '
        Me.cboxCategory.Location = New System.Drawing.Point(4, 24)
        Me.cboxCategory.Size = New System.Drawing.Size(168, 26)
        '
        'cboxProducts
        '
        Me.cboxProducts.Location = New System.Drawing.Point(4, 88)
        Me.cboxProducts.Size = New System.Drawing.Size(168, 26)
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Location = New System.Drawing.Point(38, 1)
        Me.Label1.Size = New System.Drawing.Size(100, 22)
        Me.Label1.Text = "Category List:"
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.Color.Gray
        Me.Label3.Location = New System.Drawing.Point(40, 64)
        Me.Label3.Size = New System.Drawing.Size(96, 22)
        Me.Label3.Text = "Product List:"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem2)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Go"
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.Color.Gray
        Me.Label2.Location = New System.Drawing.Point(2, 144)
        Me.Label2.Size = New System.Drawing.Size(62, 22)
        Me.Label2.Text = "Price:  $"
        '
        'lblPriceVal
        '
        Me.lblPriceVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblPriceVal.ForeColor = System.Drawing.Color.Navy
        Me.lblPriceVal.Location = New System.Drawing.Point(64, 144)
        Me.lblPriceVal.Size = New System.Drawing.Size(104, 22)
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "Back"
        '
        'frmProductList
        '
        Me.Controls.Add(Me.lblPriceVal)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboxCategory)
        Me.Controls.Add(Me.cboxProducts)
        Me.Menu = Me.MainMenu1
        Me.Text = "ProductList"

    End Sub

End Class
