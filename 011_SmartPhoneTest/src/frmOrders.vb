' Shows one customer's orders in a combo box of product names, bound to a DataView from
' DataAccess.CustomerOrders for the customer ID given to the constructor. Choosing an order
' rebinds the quantity and date labels to the same view, so they follow its current row, and the
' date is shown as a short date. With no orders, the detail labels are hidden and a message is
' shown instead. A menu item opens frmProductList for the same customer.
Imports System.Data

Public Class frmOrders
    Inherits System.Windows.Forms.Form

    Private m_strCustID As String
    Private m_dvOrders As DataView
    ''' <summary>
    ''' Stays False when the customer has no orders, so the change handler never binds the labels to
    ''' an empty view.
    ''' </summary>
    Private m_blFinishedLoading As Boolean = False

    Public Sub New(ByVal CustomerID As String)
        MyBase.New()

        m_strCustID = CustomerID

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmOrders_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Cursor.Current = Cursors.WaitCursor

            Dim objDA As New DataAccess
            m_dvOrders = objDA.CustomerOrders(m_strCustID)

            ComboBox1.Hide()
            ComboBox1.DataSource = m_dvOrders
            ComboBox1.DisplayMember = "ProductName"
            ComboBox1.SelectedIndex = -1

            If ComboBox1.Items.Count > 0 Then
                m_blFinishedLoading = True
                ComboBox1.Show()
            Else
                lblCustomer.Text = "Zero Orders!"
                lblQty.Visible = False
                lblDate.Visible = False
                lblQtyVal.Visible = False
                lblDateVal.Visible = False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Dim objProductList As New frmProductList(m_strCustID)
        objProductList.ShowDialog()
        objProductList.Dispose()

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            If m_blFinishedLoading Then
                ' Existing bindings are cleared first because adding a second Text binding to the
                ' same label raises an exception.
                lblQtyVal.DataBindings.Clear()
                lblDateVal.DataBindings.Clear()
                lblQtyVal.DataBindings.Add(New Binding("Text", m_dvOrders, "Quantity"))
                lblDateVal.DataBindings.Add(New Binding("Text", m_dvOrders, "OrderDate"))
                ' Replaces the bound text with the date part only.
                lblDateVal.Text = Date.Parse(lblDateVal.Text).ToShortDateString
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub
End Class
