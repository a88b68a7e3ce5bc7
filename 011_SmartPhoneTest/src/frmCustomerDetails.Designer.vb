Partial Public Class frmCustomerDetail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblNameVal As System.Windows.Forms.Label
    Friend WithEvents lblContactVal As System.Windows.Forms.Label
    Friend WithEvents lblAddressVal As System.Windows.Forms.Label
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents lblContact As System.Windows.Forms.Label
    Friend WithEvents menuBack As System.Windows.Forms.MenuItem
    Friend WithEvents menuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents menuOrders As System.Windows.Forms.MenuItem
    Friend WithEvents menuNewOrder As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.menuBack = New System.Windows.Forms.MenuItem()
        Me.menuMenu = New System.Windows.Forms.MenuItem()
        Me.menuOrders = New System.Windows.Forms.MenuItem()
        Me.menuNewOrder = New System.Windows.Forms.MenuItem()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblNameVal = New System.Windows.Forms.Label()
        Me.lblContactVal = New System.Windows.Forms.Label()
        Me.lblAddressVal = New System.Windows.Forms.Label()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.lblContact = New System.Windows.Forms.Label()
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Location = New System.Drawing.Point(24, 1)
        Me.Label1.Size = New System.Drawing.Size(128, 22)
        Me.Label1.Text = "Customer Details:"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.menuBack)
        Me.MainMenu1.MenuItems.Add(Me.menuMenu)
        '
        'menuBack
        '
        Me.menuBack.Text = "Back"
        '
        'menuMenu
        '
        Me.menuMenu.MenuItems.Add(Me.menuOrders)
        Me.menuMenu.MenuItems.Add(Me.menuNewOrder)
        Me.menuMenu.Text = "Menu"
        '
        'menuOrders
        '
        Me.menuOrders.Text = "Orders"
        '
        'menuNewOrder
        '
        Me.menuNewOrder.Text = "NewOrder"
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblName.Location = New System.Drawing.Point(1, 24)
        Me.lblName.Size = New System.Drawing.Size(152, 22)
        Me.lblName.Text = "Name:"
        '
        'lblNameVal
        '
        Me.lblNameVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblNameVal.ForeColor = System.Drawing.Color.Navy
        Me.lblNameVal.Location = New System.Drawing.Point(1, 48)
        Me.lblNameVal.Size = New System.Drawing.Size(174, 22)
        Me.lblNameVal.Text = "wewe"
        '
        'lblContactVal
        '
        Me.lblContactVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblContactVal.ForeColor = System.Drawing.Color.Navy
        Me.lblContactVal.Location = New System.Drawing.Point(1, 96)
        Me.lblContactVal.Size = New System.Drawing.Size(174, 22)
        Me.lblContactVal.Text = "tyhK"
        '
        'lblAddressVal
        '
        Me.lblAddressVal.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblAddressVal.ForeColor = System.Drawing.Color.Navy
        Me.lblAddressVal.Location = New System.Drawing.Point(1, 156)
        Me.lblAddressVal.Size = New System.Drawing.Size(174, 22)
        Me.lblAddressVal.Text = "OPP"
        '
        'lblAddress
        '
        Me.lblAddress.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblAddress.Location = New System.Drawing.Point(1, 128)
        Me.lblAddress.Size = New System.Drawing.Size(174, 22)
        Me.lblAddress.Text = "Address:"
        '
        'lblContact
        '
        Me.lblContact.Font = New System.Drawing.Font("Nina", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblContact.Location = New System.Drawing.Point(1, 72)
        Me.lblContact.Size = New System.Drawing.Size(152, 22)
        Me.lblContact.Text = "Contact:"
        '
        'frmCustomerDetails
        '
        Me.Controls.Add(Me.lblContactVal)
        Me.Controls.Add(Me.lblNameVal)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblAddressVal)
        Me.Controls.Add(Me.lblAddress)
        Me.Controls.Add(Me.lblContact)
        Me.Controls.Add(Me.Label1)
        Me.Menu = Me.MainMenu1
        Me.Text = "CustomerDetail"

    End Sub
End Class
