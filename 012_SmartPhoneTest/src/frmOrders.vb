''' <summary>
''' Lets the user browse one customer's orders and add new ones. The constructor stores the customer
''' ID. Check_For_Orders runs on load and again after the new-order dialog closes; it fetches that
''' customer's orders as a DataView, binds the combo box to it, and shows the order controls or a
''' "Zero Orders!" message. Picking an item binds the quantity and date labels to the same DataView,
''' so they follow the combo box's current row.
''' </summary>
Public Class frmOrders

    ''' *****************************************************
    ''' <summary>Class Level Variables
    ''' </summary>
    ''' *****************************************************
    ''' 
    Dim m_strCustID As String
    ''' <summary>
    ''' Replaced on every Check_For_Orders call; the combo box and both value labels bind to this
    ''' one view and share its position.
    ''' </summary>
    Dim m_dvOrders As DataView
    ''' <summary>
    ''' Stays False until a load returns at least one order, so selection-change events raised
    ''' during that first binding skip the label rebinding.
    ''' </summary>
    Dim m_blFinishedLoading As Boolean = False

    ''' *****************************************************
    ''' <summary>Form Constructor
    ''' </summary>
    ''' *****************************************************
    Public Sub New(ByVal CustomerID As String)
        MyBase.New()
        ' Stored before InitializeComponent so every reload and the product list dialog use the
        ' same customer.
        m_strCustID = CustomerID

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' *****************************************************
    ''' <summary>Form Loaded.
    ''' </summary>
    ''' *****************************************************
    Private Sub frmOrders_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Check_For_Orders()

    End Sub
    ''' *****************************************************
    ''' <summary>New Order from Main Form clicked
    ''' </summary>
    ''' *****************************************************
    Private Sub mitNewOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitNewOrder.Click

        Dim frm As New frmProductList(m_strCustID)
        ' ShowDialog blocks until the product list closes, so the reload below sees any order
        ' added there.
        frm.ShowDialog()
        frm.Dispose()

        Check_For_Orders()

    End Sub
    ''' *****************************************************
    ''' <summary>Selected Index of combo box changed.  Fill in the
    ''' Qty and Date information automatically for the selected Item.
    ''' </summary>
    ''' *****************************************************
    Private Sub cboItem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboItem.SelectedIndexChanged

        Try
            If m_blFinishedLoading = True Then
                ' Bindings are cleared first because binding "Text" a second time on the same
                ' label would throw.
                lblQtyVal.DataBindings.Clear()
                lblDateVal.DataBindings.Clear()
                lblQtyVal.DataBindings.Add(New Binding("Text", m_dvOrders, "Quantity"))
                lblDateVal.DataBindings.Add(New Binding("Text", m_dvOrders, "OrderDate"))

                ' Turns the bound date into a short date, e.g. a date with a time part loses the
                ' time; unparseable text throws and is reported below.
                lblDateVal.Text = Date.Parse(lblDateVal.Text).ToShortDateString

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    ''' *****************************************************
    ''' <summary>Back button pressed on the main form
    ''' </summary>
    ''' *****************************************************
    Private Sub mitBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitBack.Click
        Me.Close()
    End Sub
    ''' *****************************************************
    ''' <summary>Populate the combobox with the order
    ''' </summary>
    ''' *****************************************************
    Sub Check_For_Orders()
        Try

            ' Kept hidden while rebinding and stays hidden when no orders come back.
            cboItem.Hide()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim oDataAcess As DataAccess = New DataAccess()
            m_dvOrders = oDataAcess.CustomerOrders(m_strCustID)
            cboItem.DataSource = m_dvOrders
            cboItem.DisplayMember = "ProductName"

            ' Leaves no item preselected, matching the blanked value labels.
            cboItem.SelectedIndex = -1

            If cboItem.Items.Count > 0 Then

                m_blFinishedLoading = True
                lblCustomer.Text = "Customer Orders:"
                lblQty.Visible = True
                lblDate.Visible = True

                lblQtyVal.Text = ""
                lblDateVal.Text = ""
                lblQtyVal.Visible = True
                lblDateVal.Visible = True
                cboItem.Show()

            Else 'no records returned
                lblCustomer.Text = "Zero Orders!"
                lblQty.Visible = False
                lblDate.Visible = False
                lblQtyVal.Visible = False
                lblDateVal.Visible = False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' Restores the cursor whether or not the fetch or binding failed.
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub


End Class
