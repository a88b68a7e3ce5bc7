Partial Class frmOrders
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblCustomer As System.Windows.Forms.Label
    Friend WithEvents lblDateVal As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents lblQtyVal As System.Windows.Forms.Label
    Friend WithEvents cboItem As System.Windows.Forms.ComboBox
    Friend WithEvents mitBack As System.Windows.Forms.MenuItem
    Friend WithEvents mitNewOrder As System.Windows.Forms.MenuItem

    ''' *****************************************************
    ''' <summary>Initialize the Controls on the form
    ''' </summary>
    ''' *****************************************************
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mitBack = New System.Windows.Forms.MenuItem
        Me.mitNewOrder = New System.Windows.Forms.MenuItem
        Me.lblCustomer = New System.Windows.Forms.Label
        Me.cboItem = New System.Windows.Forms.ComboBox
        Me.lblQtyVal = New System.Windows.Forms.Label
        Me.lblDateVal = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblQty = New System.Windows.Forms.Label
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mitBack)
        Me.MainMenu1.MenuItems.Add(Me.mitNewOrder)
        '
        'mitBack
        '
        Me.mitBack.Text = "Back"
        '
        'mitNewOrder
        '
        Me.mitNewOrder.Text = "NewOrder"
        '
        'lblCustomer
        '
        Me.lblCustomer.ForeColor = System.Drawing.Color.Gray
        Me.lblCustomer.Location = New System.Drawing.Point(20, 1)
        Me.lblCustomer.Size = New System.Drawing.Size(136, 22)
        Me.lblCustomer.Text = "Customer Orders:"
        Me.lblCustomer.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cboItem
        '
        Me.cboItem.Location = New System.Drawing.Point(4, 24)
        Me.cboItem.Size = New System.Drawing.Size(168, 26)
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
        Me.Controls.Add(Me.cboItem)
        Me.Controls.Add(Me.lblCustomer)
        Me.Menu = Me.MainMenu1
        Me.Text = "Orders"

    End Sub

End Class
