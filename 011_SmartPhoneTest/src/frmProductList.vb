' Lets a customer pick a product category, then a product, shows that product's unit price, and
' opens the order form for the chosen item. Loading the form fills the category list. Each
' category change reloads the products for that category and rebinds the price label. Two flags
' gate the flow: product loading waits until the categories are in place, and ordering waits until
' a product list has loaded.
Option Explicit On

Public Class frmProductList

    Private m_strCustomerID As String
    Private m_blFormLoaded = False
    Private m_blProductsLoaded = False

    Public Sub New(ByVal CustomerID As String)
        MyBase.New()
        m_strCustomerID = CustomerID
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmProductList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dtProductCategories As New DataTable
        Dim objDataAccess As New DataAccess()
        Try
            Cursor.Current = Cursors.WaitCursor
            dtProductCategories = objDataAccess.ProductCategory()
            cboxCategory.DataSource = dtProductCategories
            cboxCategory.DisplayMember = "CategoryName"
            cboxCategory.ValueMember = "CategoryID"
            ' No category starts selected, so products load only after the user chooses one.
            cboxCategory.SelectedIndex = -1
            ' Set last because binding the data source above raises SelectedIndexChanged, and that
            ' handler ignores the event until this flag is true.
            m_blFormLoaded = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub cboxCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxCategory.SelectedIndexChanged
        Dim dvProducts As DataView
        Dim dtProduct As DataTable
        Dim objDataAccess As DataAccess
        ' Cleared first so that a failed or skipped load keeps the order menu from acting on a
        ' stale product list.
        m_blProductsLoaded = False

        If m_blFormLoaded Then
            objDataAccess = New DataAccess()
            dtProduct = New DataTable
            ' Clearing first avoids binding the label's Text property twice, which Windows Forms
            ' rejects.
            lblPriceVal.DataBindings.Clear()
            cboxProducts.Hide()
            Try
                Cursor.Current = Cursors.WaitCursor
                dvProducts = objDataAccess.Products(CStr(cboxCategory.SelectedValue))
                cboxProducts.DataSource = dvProducts
                cboxProducts.DisplayMember = "ProductName"
                cboxProducts.ValueMember = "ProductID"

                ' Bound to the same view as the product combo, so the price shown follows
                ' whichever product is selected.
                lblPriceVal.DataBindings.Add(New Binding("Text", dvProducts, "UnitPrice"))
                m_blProductsLoaded = True
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Exit Sub
            Finally
                Cursor.Current = Cursors.Default
                cboxProducts.Show()
            End Try
        End If

    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        If m_blProductsLoaded Then
            Dim frmOrder As New frmSaveOrders(m_strCustomerID, cboxProducts.Text, Int32.Parse(CStr(cboxCategory.SelectedValue)), CInt(cboxProducts.SelectedValue), lblPriceVal.Text)
            frmOrder.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            frmOrder.Dispose()
        End If
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Close()
    End Sub
End Class
