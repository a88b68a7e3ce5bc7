''' <summary>
''' Reads customer, category, product and order data from XML files in the folder of the running
''' assembly, and appends new orders to Orders.xml. Each read method loads its file into a new
''' DataSet on every call and takes the first table. It returns that table, one row picked by
''' customer ID, or a filtered DataView, and nothing is cached between calls. Every read swallows
''' its exceptions, so a missing or unreadable file gives Nothing instead of an error. SaveOrder
''' goes through InsertOrder, which edits and resaves Orders.xml, so a later CustomerOrders call
''' sees the new order.
''' </summary>
Public Class DataAccess

    ''' <summary>
    ''' Folder of the executing assembly with a trailing backslash, so each method can append a bare
    ''' file name.
    ''' </summary>
    Private m_strAppPAth As String

    Public Sub New()
        ' CodeBase is a file URI, so it is converted through Uri.LocalPath to get a file system
        ' path before its directory is taken.
        m_strAppPAth = System.IO.Path.GetDirectoryName(New System.Uri(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase).LocalPath) & "\"
    End Sub

    Public Function CustomerList() As DataTable
        Dim dt As DataTable
        Dim ds As DataSet
        Dim strFile As String

        strFile = m_strAppPAth & "CustomerDetails.xml"
        ds = New DataSet
        Try
            ds.ReadXml(strFile)
            ' Any exception here leaves dt unassigned, so the caller gets Nothing.
            dt = ds.Tables(0)
        Catch ex As Exception
        End Try
        Return dt

    End Function

    Public Function CustomerDetails(ByVal strCustID As String) As DataRow
        Dim adrCust() As DataRow
        Dim drCust As DataRow
        Dim ds As DataSet
        Dim strFilter As String
        Dim strFile As String

        strFile = m_strAppPAth & "CustomerDetails.xml"
        ds = New DataSet
        ' Apostrophes are doubled, so an ID such as O'Brien becomes 'O''Brien' in the Select
        ' expression and does not end the literal early.
        strFilter = "CustomerID = '" & Replace(strCustID, "'", "''") & "'"
        Try
            ds.ReadXml(strFile)
            adrCust = ds.Tables(0).Select(strFilter)
            ' An unknown ID gives an empty array, and GetValue(0) throws; the Catch swallows that,
            ' so Nothing is returned.
            drCust = adrCust.GetValue(0)
        Catch ex As Exception
        End Try
        Return drCust
    End Function

    Public Function CustomerOrders(ByVal strCustID As String) As DataView
        Dim dv As DataView
        Dim ds As DataSet
        Dim dvView As DataView
        Dim strFilter As String
        Dim strFile As String

        strFile = m_strAppPAth & "Orders.xml"
        ds = New DataSet
        strFilter = "CustomerID = '" & Replace(strCustID, "'", "''") & "'"
        Try
            ds.ReadXml(strFile)
            dvView = New DataView
            dvView.Table = ds.Tables(0)
            dvView.RowFilter = strFilter
            ' Orders are listed newest first by OrderDate, which InsertOrder writes as yyyy-MM-dd so
            ' that the text sorts by date.
            dvView.Sort = "OrderDate DESC"
            dv = dvView
        Catch ex As Exception
        End Try
        Return dv

    End Function

    Public Function ProductCategory() As DataTable
        Dim dt As DataTable
        Dim ds As DataSet
        Dim strFile As String

        strFile = m_strAppPAth & "ProductCategory.xml"
        ds = New DataSet
        Try
            ds.ReadXml(strFile)
            dt = ds.Tables(0)
        Catch ex As Exception
        End Try

        Return dt
    End Function

    Public Function Products(ByVal CategoryID As String) As DataView
        Dim dv As DataView
        Dim ds As DataSet
        Dim dvView As DataView
        Dim strFilter As String
        Dim strFile As String

        strFile = m_strAppPAth & "Products.xml"
        ds = New DataSet
        ' Escaped the same way as the customer filters, so a quote in the category ID cannot break
        ' the RowFilter expression.
        strFilter = "CategoryID = '" & Replace(CategoryID, "'", "''") & "'"
        Try
            ds.ReadXml(strFile)
            dvView = New DataView
            dvView.Table = ds.Tables(0)
            dvView.RowFilter = strFilter
            dv = dvView
        Catch ex As Exception
        End Try
        Return dv

    End Function

    Public Function SaveOrder(ByVal CustomerID As String, _
    ByVal ProductName As String, ByVal Quantity As Int32) As Boolean

        Dim blSaved As Boolean = False

        Try
            'save here
            blSaved = InsertOrder(CustomerID, ProductName, Quantity)
        Catch ex As Exception

        Finally
            ' Assigned in Finally, so the result is False when InsertOrder throws.
            SaveOrder = blSaved

        End Try

    End Function

    Private Function InsertOrder(ByVal CustomerID As String, ByVal ProductName As String, ByVal Quantity As Int32) As Boolean
        Dim adoDoc As Xml.XmlDocument
        Dim adoRootNode As Xml.XmlElement
        Dim adoOrderRecNode As Xml.XmlElement
        Dim adoFieldNode As Xml.XmlElement
        Dim strMyPath As String

        adoDoc = New Xml.XmlDocument
        ' With no resolver, Load does not fetch external resources such as DTDs that the file
        ' refers to.
        adoDoc.XmlResolver = Nothing

        Try
            strMyPath = m_strAppPAth & "Orders.xml"
            adoDoc.Load(strMyPath)

            ' CustomerOrders reads ds.Tables(0), so the new record only lands in that table if its
            ' element name matches the existing rows.
            adoOrderRecNode = adoDoc.CreateElement("Table")

            adoFieldNode = adoDoc.CreateElement("ProductName")
            adoFieldNode.InnerText = ProductName
            adoOrderRecNode.AppendChild(adoFieldNode)
            adoFieldNode = adoDoc.CreateElement("Quantity")
            ' The integer is converted to text implicitly, so 5 is stored as "5".
            adoFieldNode.InnerText = Quantity
            adoOrderRecNode.AppendChild(adoFieldNode)
            adoFieldNode = adoDoc.CreateElement("OrderDate")
            ' Only the local date is stored, with no time part.
            adoFieldNode.InnerText = Date.Now.ToString("yyyy-MM-dd")
            adoOrderRecNode.AppendChild(adoFieldNode)
            adoFieldNode = adoDoc.CreateElement("CustomerID")
            adoFieldNode.InnerText = CustomerID
            adoOrderRecNode.AppendChild(adoFieldNode)

            adoRootNode = adoDoc.DocumentElement
            adoRootNode.AppendChild(adoOrderRecNode)
            ' Save rewrites the whole file. If Load or Save fails, the Catch returns False.
            adoDoc.Save(strMyPath)
            InsertOrder = True

        Catch
            InsertOrder = False

        Finally
        End Try

    End Function

End Class
