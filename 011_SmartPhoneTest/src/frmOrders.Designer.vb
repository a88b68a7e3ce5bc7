Partial Public Class frmOrders
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents lblCustomer As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblDateVal As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents lblQtyVal As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.lblCustomer = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.lblQtyVal = New System.Windows.Forms.Label()
        Me.lblDateVal = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblQty = New System.Windows.Forms.Label()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem4)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Back"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "NewOrder"
        '
        'lblCustomer
        '
        Me.lblCustomer.ForeColor = System.Drawing.Color.Gray
        Me.lblCustomer.Location = New System.Drawing.Point(20, 1)
        Me.lblCustomer.Size = New System.Drawing.Size(136, 22)
        Me.lblCustomer.Text = "Customer Orders:"
        Me.lblCustomer.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ComboBox1
        '
        Me.ComboBox1.Location = New System.Drawing.Point(4, 24)
        Me.ComboBox1.Size = New System.Drawing.Size(168, 26)
        '
        'lblQtyVal
        '
        Me.lblQtyVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblQtyVal.ForeColor = System.Drawing.Color.Navy
        Me.lblQtyVal.Location = New System.Drawing.Point(2, 88)
        Me.lblQtyVal.Size = New System.Drawing.Size(168, 22)
        '
        'lblDateVal
        '
        Me.lblDateVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblDateVal.ForeColor = System.Drawing.Color.Navy
        Me.lblDateVal.Location = New System.Drawing.Point(2, 152)
        Me.lblDateVal.Size = New System.Drawing.Size(174, 22)
        '
        'lblDate
        '
        Me.lblDate.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblDate.Location = New System.Drawing.Point(2, 120)
        Me.lblDate.Size = New System.Drawing.Size(168, 22)
        Me.lblDate.Text = "Order Date:"
        '
        'lblQty
        '
        Me.lblQty.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblQty.Location = New System.Drawing.Point(2, 56)
        Me.lblQty.Size = New System.Drawing.Size(168, 22)
        Me.lblQty.Text = "Quantity:"
        '
        'frmOrders
        '
        Me.Controls.Add(Me.lblDateVal)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblQtyVal)
        Me.Controls.Add(Me.lblQty)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.lblCustomer)
        Me.Menu = Me.MainMenu1
        Me.Text = "Orders"

    End Sub

End Class
