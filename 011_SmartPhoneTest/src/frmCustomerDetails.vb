' Shows one customer's company, contact and address, looked up through DataAccess when the form
' loads, and opens modal order-history and new-order forms for the same customer ID.
Partial Public Class frmCustomerDetail
    Private m_strCustID As String

    Public Sub New(ByVal CustomerID As String)
        MyBase.New()
        m_strCustID = CustomerID
        InitializeComponent()
    End Sub

    Private Sub frmCustomerDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim dConn As New DataAccess
            Dim dr As DataRow

            ' An unknown ID yields Nothing, so indexing dr below throws and the Catch shows the
            ' message instead of filling the labels.
            dr = dConn.CustomerDetails(m_strCustID)

            'Update Form with Customer's Details
            lblNameVal.Text = CStr(dr("CompanyName"))
            lblContactVal.Text = CStr(dr("ContactName"))
            lblAddressVal.Text = CStr(dr("Address"))

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub menuOrders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOrders.Click
        'Show Orders
        Dim dlg As New frmOrders(m_strCustID)
        ' ShowDialog blocks until the orders form closes; Dispose then releases it, since a form
        ' shown modally is not disposed when it closes.
        dlg.ShowDialog()
        dlg.Dispose()
    End Sub

    Private Sub menuNewOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuNewOrder.Click
        'New Orders
        Dim dlg As New frmProductList(m_strCustID)
        dlg.ShowDialog()
        dlg.Dispose()
    End Sub

    Private Sub menuBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuBack.Click
        'Exit
        Me.Close()
    End Sub
End Class
