Imports System.Globalization
Imports System.Net.NetworkInformation
Imports System.Web.UI.HtmlControls
Imports POSMySQL.POSControl

Namespace ClsWebInventory

    ''' <summary>
    ''' Carries a shop as GetInventoryView fills it: ProductLevelID holds the ShopID and
    ''' ProductLevelName holds the ShopName.
    ''' </summary>
    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String = ""
    End Class

    Public Class PropertyValue_Data
        Public HasTemplateFeature As Integer
        ''' <summary>99: the documents live in the shop's HQ database.</summary>
        Public CreateConnectionDatabasePODocument As Integer
    End Class

    ''' <summary>
    ''' One shophqaddress row: a server address and a database name, the same pair of values that
    ''' CDBUtil.EstablishConnection(server, database) takes.
    ''' </summary>
    Public Class IPConnection_Data
        Public IPConnection As String = ""
        Public DatabaseName As String = ""
    End Class

    ''' <summary>
    ''' A value and its display text for a date drop-down, as Year, Month and Day fill it.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    Public Class Vendor_Data
        Public VendorTermOfPayment As Integer
        Public VendorCreditDay As Integer
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
    End Class

    Public Class Shops

        ''' <summary>
        ''' Removes every staffaccessdocument row of this staff and document type; when none match,
        ''' nothing changes and no error is raised.
        ''' </summary>
        Public Shared Sub ClearCurrentStaffAccessDocument(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByVal documentTypeID As Integer)
            CDBUtil.Execute(cnn, "DELETE FROM staffaccessdocument WHERE StaffID=@p0 AND DocumentTypeID=@p1", staffID, documentTypeID)
        End Sub

        ''' <summary>The inventories the staff role may use.</summary>
        Public Shared Sub InventoryDefault(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef lstShop As List(Of Shop_Data), ByRef resultText As String)
            ' Appends to lstShop, so items already in it stay and a repeated call adds the shops
            ' again; resultText is left untouched.
            lstShop.AddRange(GetInventoryView(db, cnn, 0, staffRoleID))
        End Sub

        ''' <summary>
        ''' Returns the shops linked to the role through staffroleshop, ordered by ShopID; the rows
        ''' depend on staffRoleID alone, and a role with no links gives an empty list.
        ''' </summary>
        Public Shared Function GetInventoryView(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal inventoryID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            Dim result As New List(Of Shop_Data)
            For Each row As DataRow In CDBUtil.Query(cnn, "SELECT s.ShopID, s.ShopName FROM shops s INNER JOIN staffroleshop r ON r.ShopID=s.ShopID WHERE r.StaffRoleID=@p0 ORDER BY s.ShopID", staffRoleID).Rows
                result.Add(New Shop_Data With {.ProductLevelID = row("ShopID"), .ProductLevelName = row("ShopName")})
            Next
            Return result
        End Function

        ''' <summary>
        ''' Only the first globalproperty row counts; with no row, both fields of the result stay at
        ''' 0.
        ''' </summary>
        Public Shared Function GetPropertyValue(ByVal db As CDBUtil, ByVal cnn As MySqlConnection) As PropertyValue_Data
            Dim result As New PropertyValue_Data
            Dim dt As DataTable = CDBUtil.Query(cnn, "SELECT HasTemplateFeature, CreateConnectionDatabasePODocument FROM globalproperty")
            If dt.Rows.Count > 0 Then
                result.HasTemplateFeature = dt.Rows(0)("HasTemplateFeature")
                result.CreateConnectionDatabasePODocument = dt.Rows(0)("CreateConnectionDatabasePODocument")
            End If
            Return result
        End Function

        ''' <summary>The HQ address (IP or host name) and database of a shop.</summary>
        Public Shared Function GetIPConnection(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal shopID As Integer, ByRef resultText As String) As List(Of IPConnection_Data)
            Dim result As New List(Of IPConnection_Data)
            For Each row As DataRow In CDBUtil.Query(cnn, "SELECT IPConnection, DatabaseName FROM shophqaddress WHERE ShopID=@p0", shopID).Rows
                result.Add(New IPConnection_Data With {.IPConnection = row("IPConnection"), .DatabaseName = row("DatabaseName")})
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sends one echo with a 2000 ms timeout and returns True only for IPStatus.Success; a
        ''' timeout or an unreachable host gives False, while a host name that cannot be resolved
        ''' makes Send throw a PingException.
        ''' </summary>
        Public Shared Function PingHost(ByVal host As String) As Boolean
            Using pinger As New Ping()
                Return pinger.Send(host, 2000).Status = IPStatus.Success
            End Using
        End Function

        ''' <summary>The items of the date lists; each list starts with a "--" entry of value -1.</summary>
        Public Class DropDownListDate

            ''' <summary>
            ''' Years run inclusively from yearsBefore before the current year to yearsAfter after
            ''' it, so 2 and 1 give the placeholder plus four years; a negative span leaves only the
            ''' placeholder.
            ''' </summary>
            Public Shared Function Year(ByVal langID As Integer, ByVal yearsBefore As Integer, ByVal yearsAfter As Integer) As List(Of DropDownListDate_Data)
                Dim result As List(Of DropDownListDate_Data) = Empty()
                For y As Integer = Now.Year - yearsBefore To Now.Year + yearsAfter
                    result.Add(New DropDownListDate_Data With {.Value = y, .Text = y.ToString()})
                Next
                Return result
            End Function

            ''' <summary>
            ''' langID 1 takes the first array; any other value uses the invariant culture's English
            ''' names, whose array has a thirteenth empty entry that the 1 to 12 loop never reads.
            ''' </summary>
            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim result As List(Of DropDownListDate_Data) = Empty()
                Dim names As String() = If(langID = 1, {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"},
                                                 CultureInfo.InvariantCulture.DateTimeFormat.MonthNames)
                For m As Integer = 1 To 12
                    result.Add(New DropDownListDate_Data With {.Value = m, .Text = names(m - 1)})
                Next
                Return result
            End Function

            ''' <summary>
            ''' Always lists days 1 to 31 whatever the month, so 31 is offered for shorter months
            ''' too.
            ''' </summary>
            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim result As List(Of DropDownListDate_Data) = Empty()
                For d As Integer = 1 To 31
                    result.Add(New DropDownListDate_Data With {.Value = d, .Text = d.ToString()})
                Next
                Return result
            End Function

            ''' <summary>
            ''' Builds a new list on each call, so every caller gets its own placeholder entry and
            ''' can add to the list without affecting other callers.
            ''' </summary>
            Private Shared Function Empty() As List(Of DropDownListDate_Data)
                Return New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Value = -1, .Text = "--"}}
            End Function
        End Class
    End Class

    Public Class Documents

        ''' <summary>Lets a button post once: a second click before the page comes back does nothing.</summary>
        Public Shared Sub ClickOnceButton(ByVal page As System.Web.UI.Page, ByVal button As HtmlButton)
            ' Replaces any earlier onclick script. The first click marks the button with
            ' data-posted and proceeds, later clicks return false and are cancelled, and a freshly
            ' rendered page starts unmarked.
            button.Attributes("onclick") = "if (this.getAttribute('data-posted')) return false; this.setAttribute('data-posted', '1');"
        End Sub

        ''' <summary>
        ''' Pairs values and names by index, so both arrays must keep the same length and order; 99
        ''' is the cancelled status that CancelDocument sets.
        ''' </summary>
        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Dim names As String()
            If langID = 1 Then
                names = {"เอกสารใหม่", "กำลังดำเนินการ", "อนุมัติแล้ว", "รับสินค้าบางส่วน", "รับสินค้าครบแล้ว", "ยกเลิก"}
            Else
                names = {"New", "Working", "Approved", "Partially received", "Received", "Cancelled"}
            End If
            Dim values As Integer() = {0, 1, 2, 3, 4, 99}
            Dim result As New List(Of ListItem_Data)
            For i As Integer = 0 To values.Length - 1
                result.Add(New ListItem_Data With {.Value = values(i), .Text = names(i)})
            Next
            Return result
        End Function
    End Class

    Public Class Vendors
        ''' <summary>
        ''' Assigns into the vendor instance the caller passes, so it must not be Nothing; with no
        ''' matching vendor it returns False and leaves vendor and resultText as they were.
        ''' </summary>
        Public Shared Function VendorInfo(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal vendorID As Integer, ByVal infoType As Integer, ByRef vendor As Vendor_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = CDBUtil.Query(cnn, "SELECT VendorTermOfPayment, VendorCreditDay FROM vendors WHERE VendorID=@p0", vendorID)
            If dt.Rows.Count = 0 Then Return False
            vendor.VendorTermOfPayment = dt.Rows(0)("VendorTermOfPayment")
            vendor.VendorCreditDay = dt.Rows(0)("VendorCreditDay")
            Return True
        End Function
    End Class

    Public Class Staffs
        ''' <summary>
        ''' Unlike VendorInfo, replaces staff with a new instance, so the caller may pass Nothing;
        ''' it returns False when no staff row matches, leaving staff unchanged.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByRef staff As Staff_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = CDBUtil.Query(cnn, "SELECT StaffFirstName, StaffLastName FROM staffs WHERE StaffID=@p0", staffID)
            If dt.Rows.Count = 0 Then Return False
            staff = New Staff_Data With {.StaffFirstName = dt.Rows(0)("StaffFirstName"), .StaffLastName = dt.Rows(0)("StaffLastName")}
            Return True
        End Function
    End Class

    Public Class InventoryUtil
        ''' <summary>The text at that position of the list, or the default where the list has none.</summary>
        Public Shared Function GetLangText(ByVal list As List(Of pRoMiSeLanguage.Language_Data), ByVal index As Integer, ByVal defaultText As String) As String
            ' Returns defaultText when the index is past the end or the entry is empty: with three
            ' entries, index 5 gives the default. The index must not be negative, since list(-1)
            ' throws.
            If index < list.Count AndAlso list(index).Lang <> "" Then Return list(index).Lang
            Return defaultText
        End Function
    End Class

End Namespace
