Partial Public Class frmCustomers
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents mitExit As System.Windows.Forms.MenuItem
    Friend WithEvents cboCustomers As System.Windows.Forms.ComboBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblCustomers As System.Windows.Forms.Label
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmCustomers))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mitExit = New System.Windows.Forms.MenuItem
        Me.lblCustomers = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.cboCustomers = New System.Windows.Forms.ComboBox
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mitExit)
        '
        'mitExit
        '
        Me.mitExit.Text = "Exit"
        '
        'lblCustomers
        '
        Me.lblCustomers.ForeColor = System.Drawing.Color.Gray
        Me.lblCustomers.Location = New System.Drawing.Point(32, 40)
        Me.lblCustomers.Size = New System.Drawing.Size(112, 22)
        Me.lblCustomers.Text = "Customer List:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Size = New System.Drawing.Size(176, 32)
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Size = New System.Drawing.Size(173, 28)
        '
        'cboCustomers
        '
        Me.cboCustomers.Location = New System.Drawing.Point(4, 72)
        Me.cboCustomers.Size = New System.Drawing.Size(168, 26)
        '
        'frmCustomers
        '
        Me.Controls.Add(Me.cboCustomers)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblCustomers)
        Me.Menu = Me.MainMenu1
        Me.Text = "Customers"

    End Sub

End Class
