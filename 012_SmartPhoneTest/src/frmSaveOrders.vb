''' <summary>
''' Shows one product's name and price, keeps the quantity box at a nonzero whole number while
''' recalculating the total, and saves an order through DataAccess. The constructor stores the
''' values before InitializeComponent, and Load copies them into the labels. Save sends the customer
''' ID, the label's product name and the quantity.
''' </summary>
Public Class frmSaveOrders
    Inherits System.Windows.Forms.Form

    Private m_strCustomerID As String
    Private m_strProductName As String
    Private m_strCategoryID As String
    Private m_dbPrice As Double
    Private m_intProductID As Double

    Public Sub New(ByVal CustomerID As String, ByVal ProductName As String, ByVal CategoryID As String, ByVal ProductID As Integer, ByVal Price As Double)
        MyBase.New()

        m_strCustomerID = CustomerID
        m_strProductName = ProductName
        m_strCategoryID = CategoryID
        m_dbPrice = Price
        m_intProductID = ProductID

        'This call is required by the Win Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmSaveOrders_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblProductNameVal.Text = m_strProductName
        lblPriceVal.Text = CStr(m_dbPrice)
    End Sub

    Private Sub txtQuantity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtQuantity.TextChanged
        Dim dbTotal As Double = 0

        Try
            ' Empty, non-numeric or zero text is replaced with "1". Setting Text raises this
            ' handler again, which then runs with "1".
            Dim intQuantity As Integer = Convert.ToInt32(txtQuantity.Text.Trim())
            If intQuantity = 0 Then
                txtQuantity.Text = CStr(1)
            End If
        Catch
            txtQuantity.Text = CStr(1)
        End Try

        Try
            ' For example, quantity "3" at price 2.5 gives 7.5, shown as "$7.5".
            dbTotal = Convert.ToDouble(txtQuantity.Text.Trim()) * m_dbPrice
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return
        End Try

        lblTotalVal.Text = "$" & CStr(dbTotal)
    End Sub

    Private Sub mitSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitSave.Click

        Try
            Cursor.Current = Cursors.WaitCursor

            Dim objDA As New DataAccess()
            Dim intQuantity As Integer = Convert.ToInt32(txtQuantity.Text.Trim())

            If (objDA.SaveOrder(m_strCustomerID, lblProductNameVal.Text, intQuantity) = True) Then
                MessageBox.Show("Save was Successful!")
                ' Resetting to "1" raises TextChanged, so the total goes back to one unit's price.
                txtQuantity.Text = CStr(1)
            Else
                MessageBox.Show("Save was Un-Successful!")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' Finally restores the cursor even when the save throws.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub mitBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitBack.Click
        Me.Close()
    End Sub
End Class
