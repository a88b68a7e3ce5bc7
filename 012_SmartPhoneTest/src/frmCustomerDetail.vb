' Shows one customer's company, contact and address, and opens modal forms for that customer's
' order history and for placing a new order. The customer ID passed to the constructor is the only
' state, and it is handed to each form opened from the menu.
Partial Public Class frmCustomerDetail

    Public Sub New(ByVal CustomerID As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        m_strCustID = CustomerID
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private m_strCustID As String

    Private Sub frmCustomerDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim da As DataAccess
        Dim dr As DataRow

        Try
            da = New DataAccess
            ' CustomerDetails returns Nothing for an unknown ID. The field reads below then throw,
            ' and the Catch shows that message instead of filling the labels.
            dr = da.CustomerDetails(m_strCustID)

            lblNameVal.Text = dr("CompanyName")
            lblContactVal.Text = dr("ContactName")
            lblAddressVal.Text = dr("Address")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub menuOrders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOrders.Click
        Dim frm As frmOrders

        frm = New frmOrders(m_strCustID)
        frm.ShowDialog()
        ' Frees the dialog's resources as soon as ShowDialog returns.
        frm.Dispose()
    End Sub

    Private Sub menuNewOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuNewOrder.Click
        Dim frm As frmProductList

        frm = New frmProductList(m_strCustID)
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub menuBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuBack.Click
        Me.Close()
    End Sub
End Class
