' Starts the application with a combo box that lists customers by company name. Choosing a
' customer opens a modal detail form for that customer ID. A load flag stops the selection events
' raised while the list is bound from opening a form.
Partial Public Class frmCustomers

    Public Shared Sub Main()
        Application.Run(New frmCustomers)
    End Sub


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Stays False until binding has finished, because setting DataSource and SelectedIndex raise
    ''' SelectedIndexChanged.
    ''' </summary>
    Private m_blFinishedLoading As Boolean = False

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'prepare form for loading
        Dim da As DataAccess

        Try
            cboCustomers.Hide()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            da = New DataAccess
            cboCustomers.DataSource = da.CustomerList

            cboCustomers.DisplayMember = "CompanyName"
            cboCustomers.ValueMember = "CustomerID"
            ' Setting -1 leaves no customer preselected; the flag is still False, so the event
            ' this raises opens nothing.
            cboCustomers.SelectedIndex = -1
            cboCustomers.Show()
            ' Set only after binding succeeds; if binding throws, the flag stays False and later
            ' selections never open a form.
            m_blFinishedLoading = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            ' Restores the cursor on both success and failure.
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub cboCustomers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCustomers.SelectedIndexChanged
        Dim strCustID As Object
        Dim frm As frmCustomerDetail

        ' ValueMember makes this the CustomerID column of the chosen row.
        strCustID = cboCustomers.SelectedValue

        If m_blFinishedLoading Then
            frm = New frmCustomerDetail(CType(strCustID, String))
            frm.ShowDialog()
            frm.Dispose()
        End If
    End Sub

    Private Sub mitExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitExit.Click
        Application.Exit()
    End Sub

End Class
