' Reads customer, order, category and product data from XML files stored beside the executing
' assembly. Each call loads its file into a fresh DataSet and returns the first table, a single
' row, or a filtered DataView. New orders go the other way: SaveOrder wraps InsertOrder, which
' appends an element to Orders.xml through XmlDocument so that later CustomerOrders calls read it
' back. The only shared state is the folder path fixed in the constructor.
Imports System.IO
Imports System.Reflection
Imports System.Xml

Public Class DataAccess
    ''' <summary>
    ''' Folder of the executing assembly with a trailing backslash, so each method can append a bare
    ''' file name.
    ''' </summary>
    Private m_strAppPAth As String

    Sub New()
        'Get App Path
        m_strAppPAth = Path.GetDirectoryName(Assembly.GetExecutingAssembly.GetName.CodeBase) & "\"
    End Sub

    ''' <summary>
    ''' Reads CustomerDetails.xml and returns its first table; if reading fails the exception is
    ''' swallowed and the function returns Nothing.
    ''' </summary>
    Public Function CustomerList() As DataTable
        Dim dtCust As DataTable
        Dim strFile As String = m_strAppPAth & "CustomerDetails.xml"
        Dim ds As New DataSet

        Try
            ds.ReadXml(strFile)
            dtCust = ds.Tables(0)
            Return dtCust
        Catch ex As Exception

        End Try
    End Function

    Public Function CustomerDetails(ByVal strCustID As String) As DataRow
        Dim CustDR As DataRow
        Dim strFile As String = m_strAppPAth & "CustomerDetails.xml"
        Dim ds As New DataSet
        Dim arrCust() As DataRow
        ' Single quotes in the ID are doubled so it stays one string literal in the filter, e.g.
        ' O'Neil becomes CustomerID = 'O''Neil'.
        Dim strCriteria As String = "CustomerID = '" & Replace(strCustID, "'", "''") & "'"

        Try
            ds.ReadXml(strFile)
            arrCust = ds.Tables(0).Select(strCriteria)
            ' With no matching row GetValue(0) throws, which the Catch swallows, so callers get
            ' Nothing for an unknown ID.
            CustDR = DirectCast(arrCust.GetValue(0), DataRow)
            Return CustDR
        Catch ex As Exception

        End Try
    End Function

    Public Function CustomerOrders(ByVal strCustID As String) As DataView
        Dim dvOrders As DataView
        Dim strFile As String = m_strAppPAth & "Orders.xml"
        Dim ds As New DataSet
        Dim dvfilter As DataView
        Dim strCriteria As String = "CustomerID = '" & Replace(strCustID, "'", "''") & "'"

        Try
            ds.ReadXml(strFile)
            dvfilter = New DataView()
            dvfilter.Table = ds.Tables(0)
            dvfilter.RowFilter = strCriteria
            ' OrderDate is read as text, so a computed DateTime column is added to sort
            ' chronologically rather than alphabetically; it must exist before Sort names it.
            ds.Tables(0).Columns.Add("OrderDateSort", GetType(DateTime), "Convert(OrderDate, 'System.DateTime')")
            dvfilter.Sort = "OrderDateSort DESC"
            dvOrders = dvfilter
            Return dvOrders
        Catch ex As Exception

        End Try
    End Function

    Public Function ProductCategory() As DataTable
        Dim ds As New DataSet
        Dim dtCat As DataTable
        Dim strFile As String = m_strAppPAth & "ProductCategory.xml"

        Try
            ds.ReadXml(strFile)
            dtCat = ds.Tables(0)
            Return dtCat
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Filters a freshly read Products.xml by CategoryID, quoting the value the same way
    ''' CustomerDetails does.
    ''' </summary>
    Public Function Products(ByVal CategoryID As String) As DataView
        Dim ds As New DataSet
        Dim dvProducts As DataView
        Dim strFile As String = m_strAppPAth & "Products.xml"
        Dim dvfilter As DataView
        Dim strCriteria As String = "CategoryID = '" & Replace(CategoryID, "'", "''") & "'"

        Try
            ds.ReadXml(strFile)
            dvfilter = New DataView()
            dvfilter.Table = ds.Tables(0)
            dvfilter.RowFilter = strCriteria
            dvProducts = dvfilter
            Return dvProducts
        Catch ex As Exception

        End Try
    End Function

    Public Function SaveOrder(ByVal CustomerID As String, ByVal ProductName As String, ByVal Quantity As Integer) As Boolean
        Dim bStatus As Boolean = False

        Try
            bStatus = InsertOrder(CustomerID, ProductName, Quantity)
        Catch ex As Exception
        Finally
            ' Set in Finally so the result is False unless InsertOrder returned True.
            SaveOrder = bStatus
        End Try

    End Function

    ''' <summary>
    ''' Appends one order as a new Table element under the root of Orders.xml; Save runs last, so
    ''' any earlier failure returns False without rewriting the file.
    ''' </summary>
    Private Function InsertOrder(ByVal CustomerID As String, ByVal ProductName As String, ByVal Quantity As Integer) As Boolean
        Dim xmlDoc As New XmlDocument
        Try
            xmlDoc.Load(m_strAppPAth & "Orders.xml")
            Dim xElm As XmlElement
            ' Create a TABLE node and append it:
            xElm = xmlDoc.CreateElement("Table")
            ' Create some elements, set their values and append them to a TABLE node
            Dim xCustomerID As XmlElement
            Dim xOrderDate As XmlElement
            Dim xQuantity As XmlElement
            Dim xProductName As XmlElement
            'ProductName
            xProductName = xmlDoc.CreateElement("ProductName")
            xProductName.InnerText = ProductName
            xElm.AppendChild(xProductName)
            'Quantity
            xQuantity = xmlDoc.CreateElement("Quantity")
            xQuantity.InnerText = CType(Quantity, String)
            xElm.AppendChild(xQuantity)
            'OrderDate
            xOrderDate = xmlDoc.CreateElement("OrderDate")
            ' Stored as a short date string in the current culture; CustomerOrders converts it
            ' back to DateTime for sorting.
            xOrderDate.InnerText = DateTime.Now.ToShortDateString
            xElm.AppendChild(xOrderDate)
            'CustomerID
            xCustomerID = xmlDoc.CreateElement("CustomerID")
            xCustomerID.InnerText = CustomerID
            xElm.AppendChild(xCustomerID)
            'Finally, append the TABLE node to the document
            xmlDoc.DocumentElement.AppendChild(xElm)
            xmlDoc.Save(m_strAppPAth & "Orders.xml")
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
