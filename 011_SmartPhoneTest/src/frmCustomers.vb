''' <summary>
''' Lists customers in a combo box filled from DataAccess.CustomerList when the form loads, showing
''' CompanyName and holding CustomerID as each item's value. Picking a customer opens
''' frmCustomerDetail as a modal dialog for that ID. A flag is set only after binding succeeds, so
''' the selection-change events raised while the list is being bound do not open the detail form.
''' </summary>
Public Class frmCustomers
    Inherits System.Windows.Forms.Form

    Dim m_blFinishedLoading As Boolean = False

    Public Shared Sub Main()
        Application.Run(New frmCustomers())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ComboBox1.Hide()
            Cursor.Current = Cursors.WaitCursor
            Dim objDA As New DataAccess
            ComboBox1.DataSource = objDA.CustomerList()
            ComboBox1.DisplayMember = "CompanyName"
            ComboBox1.ValueMember = "CustomerID"
            ' Clearing the selection means no customer is preselected, so the user must pick one
            ' to open the details.
            ComboBox1.SelectedIndex = -1
            ComboBox1.Show()
            m_blFinishedLoading = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try


    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim myvar As Object = ComboBox1.SelectedValue
        If m_blFinishedLoading Then

            ' Using disposes the detail form once its modal dialog closes.
            Using objfrmCustomerDetail As New frmCustomerDetail(CStr(ComboBox1.SelectedValue))
                objfrmCustomerDetail.ShowDialog()
            End Using
        End If

    End Sub

    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Application.Exit()

    End Sub
End Class
