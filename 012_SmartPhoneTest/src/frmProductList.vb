''' <summary>
''' Lets the user pick a product category and then a product for the customer ID passed to the
''' constructor, showing the product's unit price. It then opens an order form for that choice. The
''' load handler fills the category list first. Each category change refills the product list and
''' rebinds the price label. Two flags keep the handlers in order: category changes are ignored
''' until loading ends, and Go does nothing until a product list has bound.
''' </summary>
Public Class frmProductList

    Public Sub New(ByVal CustomerID As String)
        MyBase.New()

        m_strCustomerID = CustomerID
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private m_strCustomerID As String
    Private Sub frmProductList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As New DataTable
        Dim dat As New DataAccess
        Try
            Cursor.Current = Cursors.WaitCursor
            dt = dat.ProductCategory
            Me.cboCategory.DataSource = dt
            Me.cboCategory.DisplayMember = "CategoryName"
            Me.cboCategory.ValueMember = "CategoryID"
            ' Leaves no category selected, so the user must pick one before any products load.
            Me.cboCategory.SelectedIndex = -1
            ' Set only after binding, so SelectedIndexChanged events raised while the list is
            ' filled are ignored.
            m_blFormLoaded = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    Private m_blFormLoaded = False
    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        'Only want products bound to combo box once product list has been loaded
        m_blProductsLoaded = False
        If m_blFormLoaded Then
            Dim dat As New DataAccess
            Dim dv As DataView
            Dim dt As New DataTable
            'Clear Data Bindings
            Me.lblPriceVal.DataBindings.Clear()
            Me.cboProducts.Hide()
            Try
                Cursor.Current = Cursors.WaitCursor
                dv = dat.Products(Me.cboCategory.SelectedValue)
                Me.cboProducts.DataSource = dv
                Me.cboProducts.DisplayMember = "ProductName"
                Me.cboProducts.ValueMember = "ProductID"
                ' Binding to the same view as the product list makes the label follow the selected
                ' product's row.
                Me.lblPriceVal.DataBindings.Add(New Binding("Text", dv, "UnitPrice"))
                m_blProductsLoaded = True
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                Cursor.Current = Cursors.Default
                Me.cboProducts.Show()
            End Try
        End If
    End Sub

    Private Sub mitGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitGo.Click
        Dim frmOrders As frmSaveOrders
        If m_blProductsLoaded Then
            'Create an instance of frmSaveOrders 
            frmOrders = New frmSaveOrders(m_strCustomerID, Me.cboProducts.Text, Integer.Parse(Me.cboCategory.SelectedValue), Me.cboProducts.SelectedValue, Me.lblPriceVal.Text)
            frmOrders.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            frmOrders.Dispose()
        End If
    End Sub

    Private m_blProductsLoaded = False
    Private Sub mitBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitBack.Click
        Me.Close()
    End Sub
End Class
