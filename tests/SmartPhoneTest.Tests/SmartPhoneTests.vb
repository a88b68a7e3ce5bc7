Imports SmartPhoneTest

' Each test runs on fresh copies of the shipped data files, put where the program reads them.
Public Class SmartPhoneTests
    Implements IDisposable

    ''' <summary>
    ''' This is the folder of the assembly that holds DataAccess, taken from its CodeBase URI as a
    ''' local path.
    ''' </summary>
    ReadOnly AppDir As String = Path.GetDirectoryName(New Uri(GetType(DataAccess).Assembly.CodeBase).LocalPath)

    Sub New()
        ' Failure is module-wide, so it is reset before each test.
        Ui.Failure = Nothing
        ' Overwriting with True restores the shipped data, so orders saved by one test never reach
        ' another.
        For Each f In Directory.GetFiles(Path.Combine(AppDir, "data"), "*.xml")
            File.Copy(f, Path.Combine(AppDir, Path.GetFileName(f)), True)
        Next
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' ToArray takes a snapshot because closing a form removes it from OpenForms during the
        ' loop.
        For Each f In Application.OpenForms.Cast(Of Form).ToArray()
            f.Close()
        Next
        ' An exception inside a dialog action is caught in a timer tick and cannot fail the test
        ' there. It surfaces here, wrapped.
        If Ui.Failure IsNot Nothing Then Throw New Exception("in a dialog", Ui.Failure)
    End Sub

    <Fact>
    Sub Main_ListsCustomers_ExitEnds()
        ' image starts as 1 rather than Nothing, so Assert.Null shows that the action ran and
        ' found no picture.
        Dim names As String() = Nothing, image As Object = 1
        ' The action is queued before Main so that Main's own message loop ticks its timer.
        ' Clicking Exit ends Main so that the assertions can run.
        Ui.OnNext(Sub(f)
                      Dim c = CType(f, frmCustomers)
                      names = Ui.Names(c.cboCustomers)
                      image = c.PictureBox1.Image
                      c.mitExit.PerformClick()
                  End Sub)
        frmCustomers.Main()
        Assert.Equal({"Alfreds Futterkiste", "Ana Trujillo Emparedados", "Around the Horn", "O'Reilly Foods"}, names)
        Assert.Null(image)
    End Sub

    <Fact>
    Sub PickCustomer_ShowsDetails_BackCloses()
        Dim frm As New frmCustomers
        frm.Show()
        Dim shown As String = Nothing, d As frmCustomerDetail = Nothing
        Ui.OnNext(Sub(f)
                      d = CType(f, frmCustomerDetail)
                      shown = d.lblNameVal.Text & "|" & d.lblContactVal.Text & "|" & d.lblAddressVal.Text
                      d.menuBack.PerformClick()
                  End Sub)
        ' Index 3 is O'Reilly Foods. Setting it opens the detail form, which the action reads and
        ' closes before the assignment returns, as the assertions below require.
        frm.cboCustomers.SelectedIndex = 3
        Assert.Equal("O'Reilly Foods|Sean O'Reilly|12 Quay St.", shown)
        Assert.False(d.Visible)
        Assert.True(d.IsDisposed)
    End Sub

    <Fact>
    Sub Orders_NewestFirst_PickShowsQuantityAndDate()
        Dim d As New frmCustomerDetail("ALFKI")
        d.Show()
        Dim items As String() = Nothing, qty = "", dt = ""
        Ui.OnNext(Sub(f)
                      Dim o = CType(f, frmOrders)
                      items = Ui.Names(o.cboItem)
                      ' The list is newest first, so index 1 is the older order, Chai.
                      o.cboItem.SelectedIndex = 1
                      qty = o.lblQtyVal.Text
                      dt = o.lblDateVal.Text
                      o.mitBack.PerformClick()
                  End Sub)
        d.menuOrders.PerformClick()
        Assert.Equal({"Chang", "Chai"}, items)
        Assert.Equal("10", qty)
        ' ToShortDateString uses the current culture, matching how the form formats the date.
        Assert.Equal(New Date(2025, 8, 25).ToShortDateString, dt)
    End Sub

    <Fact>
    Sub Orders_NoneSaysZeroOrders()
        Dim o As New frmOrders("AROUT")
        o.Show()
        Assert.Equal("Zero Orders!", o.lblCustomer.Text)
        Assert.False(o.cboItem.Visible)
    End Sub

    <Fact>
    Sub NewOrder_PickCategoryAndProduct_SaveShowsInOrders()
        Dim o As New frmOrders("AROUT")
        o.Show()
        ' Each action queues the next OnNext before the click that opens the next form, so the
        ' nested actions run in order: product list, save, message box.
        Dim products As String() = Nothing, price = "", name = "", total = "", after = "", save As Form = Nothing
        Ui.OnNext(Sub(f)
                      Dim p = CType(f, frmProductList)
                      ' Category index 2 lists Pavlova and Teatime Chocolate Biscuits. Product
                      ' index 1 picks the biscuits at 9.20.
                      p.cboCategory.SelectedIndex = 2
                      products = Ui.Names(p.cboProducts)
                      p.cboProducts.SelectedIndex = 1
                      price = p.lblPriceVal.Text
                      Ui.OnNext(Sub(g)
                                    Dim s = CType(g, frmSaveOrders)
                                    save = s
                                    name = s.lblProductNameVal.Text & " " & s.lblPriceVal.Text
                                    ' Typing 2 recalculates the total: 2 × 9.2 = 18.4, shown as
                                    ' "$18.4".
                                    s.txtQuantity.Text = "2"
                                    total = s.lblTotalVal.Text
                                    ' Save shows a message box, and this closes it.
                                    Ui.OnNext(Sub(m) m.Close())
                                    s.mitSave.PerformClick()
                                    after = s.txtQuantity.Text
                                    s.mitBack.PerformClick()
                                End Sub)
                      p.mitGo.PerformClick()
                      p.mitBack.PerformClick()
                  End Sub)
        o.mitNewOrder.PerformClick()
        Assert.Equal({"Pavlova", "Teatime Chocolate Biscuits"}, products)
        Assert.Equal("9.20", price)
        Assert.Equal("Teatime Chocolate Biscuits 9.2", name)
        Assert.Equal("$18.4", total)
        Assert.Equal("1", after)
        Assert.True(save.IsDisposed)
        ' Saving the first order replaces the "Zero Orders!" heading and fills the list.
        Assert.Equal("Customer Orders:", o.lblCustomer.Text)
        Assert.Equal({"Teatime Chocolate Biscuits"}, Ui.Names(o.cboItem))
        ' A fresh DataAccess reads the saved quantity back from the file.
        Assert.Equal("2", New DataAccess().CustomerOrders("AROUT")(0)("Quantity"))
    End Sub

    <Fact>
    Sub Quantity_TotalIsQuantityTimesPrice_ZeroOrTextBecomesOne()
        ' 3 × 18 gives "$54". Both "0" and "abc" turn back into 1, so the total returns to "$18".
        Dim s As New frmSaveOrders("ALFKI", "Chai", "1", 1, 18.0)
        s.Show()
        s.txtQuantity.Text = "3"
        Assert.Equal("$54", s.lblTotalVal.Text)
        s.txtQuantity.Text = "0"
        Assert.Equal("1 $18", s.txtQuantity.Text & " " & s.lblTotalVal.Text)
        s.txtQuantity.Text = "abc"
        Assert.Equal("1 $18", s.txtQuantity.Text & " " & s.lblTotalVal.Text)
    End Sub

    <Fact>
    Sub SaveOrder_IdWithQuote_ShowsFirstInNextCustomerOrders()
        Dim da As New DataAccess
        ' The quote in the ID must survive saving. The customer already has one order, so the
        ' count becomes 2 with the new order first, dated today.
        Assert.True(da.SaveOrder("O'REI", "Chai", 3))
        Dim dv = da.CustomerOrders("O'REI")
        Assert.Equal(2, dv.Count)
        Assert.Equal("Chai 3", CStr(dv(0)("ProductName")) & " " & CStr(dv(0)("Quantity")))
        Assert.Equal(Date.Today, Date.Parse(dv(0)("OrderDate")))
    End Sub

    <Fact>
    Sub SaveOrder_WithoutOrdersFile_FailsAndMakesNone()
        Dim file = Path.Combine(AppDir, "Orders.xml")
        ' With Orders.xml gone, SaveOrder must report failure and must not create the file.
        IO.File.Delete(file)
        Assert.False(New DataAccess().SaveOrder("ALFKI", "Chai", 1))
        Assert.False(IO.File.Exists(file))
    End Sub
End Class
