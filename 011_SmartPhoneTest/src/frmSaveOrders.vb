' Shows one chosen product with its price, keeps a running total as the quantity changes, and
' saves the order through DataAccess. The constructor stores the values passed in by the product
' list form, and the load handler copies the name and price into labels. The save sends the
' customer ID, the product name shown and the typed quantity.
Option Explicit On

Public Class frmSaveOrders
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

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmSaveOrders_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblProductNameVal.Text = m_strProductName
        lblPriceVal.Text = CStr(m_dbPrice)
    End Sub

    Private Sub txtQuantity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtQuantity.TextChanged
        Dim dbTotal As Double = 0.0
        Dim intQuantity As Integer

        Try
            intQuantity = Convert.ToInt32(txtQuantity.Text.Trim())
            ' Zero or unparsable text is replaced by 1. Setting Text raises this handler again,
            ' and that call computes the total from 1: for example, a price of 2.5 with text "abc"
            ' shows $2.5.
            If intQuantity = 0 Then txtQuantity.Text = CStr(1)
        Catch
            txtQuantity.Text = CStr(1)
        End Try

        Try
            dbTotal = Convert.ToDouble(txtQuantity.Text.Trim()) * m_dbPrice
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        lblTotalVal.Text = "$" & CStr(dbTotal)
    End Sub

    Private Sub mitSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitSave.Click
        Dim blStatus As Boolean
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim objDataAccess As New DataAccess()
            Dim intQuantity As Integer
            intQuantity = Convert.ToInt32(txtQuantity.Text.Trim())
            blStatus = objDataAccess.SaveOrder(m_strCustomerID, lblProductNameVal.Text, intQuantity)
            If blStatus = True Then
                MessageBox.Show("Save was Successful!")
                ' Resetting the quantity to 1 after a successful save also recomputes the total
                ' for the next order.
                txtQuantity.Text = CStr(1)
            Else
                MessageBox.Show("Save was Un-Successful!")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub
End Class
