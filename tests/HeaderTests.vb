''' <summary>
''' Drives the header of the purchase order page through real requests: creating a document, saving
''' its header, choosing vendors, viewing by ID, opening without an action and cancelling. Each test
''' starts from the page reached by SignIn or WorkingDocument and posts back one control at a time,
''' so the order of postbacks follows what the page needs, such as a vendor group before a vendor.
''' Results are checked twice, in the rendered page through Site and in the document table through
''' Db. DocumentStatus is 0 for a created but unsaved document, 1 for a saved one and 99 for a
''' cancelled one.
''' </summary>
Public Class HeaderTests
    Inherits PageTest

    <Fact>
    Public Sub CreateMakesANewNumberedDocument()
        Browser.SignIn().PostBack("btnCreateDocument")
        Assert.Equal("1", Browser.Query("Action"))
        Dim id As Integer = CInt(Browser.Query("DocumentID"))
        Assert.Equal(0, CInt(Db("SELECT DocumentStatus FROM document WHERE DocumentID=@p0", id)))
        ' The number is PO followed by the ID padded to six digits, so ID 42 shows as PO000042.
        Assert.Equal("PO" & id.ToString("000000"), Browser.Text("lbDocumentNumber"))
        Assert.Equal("New", Browser.Text("lbDocumentStatus"))
        Assert.DoesNotContain("display:none", Browser.Tag("btnSave"))
        Assert.DoesNotContain("disabled", Browser.Tag("btnCancelDocment"))
    End Sub

    <Fact>
    Public Sub SaveStoresTheHeaderAndMakesTheDocumentWorking()
        Browser.SignIn().PostBack("btnCreateDocument")
        ' Group and vendor are each posted on their own, group first, because the vendor list is
        ' filled from the chosen group.
        Browser.PostBack("ddlVendorGroup", Fields("ddlVendorGroup", "2"))
        Browser.PostBack("ddlVendor", Fields("ddlVendor", "3"))
        ' Only the fields given here are overridden. The rest, including the document year, are
        ' scraped from the page as it was rendered.
        Browser.PostBack("btnSave", Fields("ddlAccountData", "2", "txtInvoice", "INV-77", "ddlTermOfPayment", "1", "txtDay", "45", "txtNote", "Rush order", "RdoDocs_DdlDay", "3", "RdoDocs_DdlMonth", "2", "RdoDues_DdlDay", "9", "RdoDues_DdlMonth", "3", "RdoDues_DdlYear", CStr(Now.Year), "ddlHourFromTime", "14", "ddlMinuteFromTime", "30"))
        Assert.Equal("2", Browser.Query("Action"))
        Dim id As Integer = CInt(Browser.Query("DocumentID"))
        ' CONCAT_WS skips NULL columns, so a column left NULL would shift every later value in
        ' this string. Here 02-03 comes from RdoDocs month 2, day 3, the due time comes from
        ' 14:30, and UpdateStaffID 2 is the signed-in tester.
        Assert.Equal(String.Format("1|{0}-02-03|{0}-03-09 14:30|3|2|2|1|45|INV-77|Rush order|2|1", Now.Year),
                     Db("SELECT CONCAT_WS('|', DocumentStatus, DATE(DocumentDate), DATE_FORMAT(DueDate, '%Y-%m-%d %H:%i'), VendorID, VendorGroupID, VendorShopID, TermOfPayment, CreditDay, DocumentRefNumber, DocumentNote, UpdateStaffID, DocumentHeader) FROM document WHERE DocumentID=@p0", id))
        Assert.Equal("Working", Browser.Text("lbDocumentStatus"))
        Assert.Contains("Updated by: </span><span>Test  Buyer", Browser.Html)
    End Sub

    <Fact>
    Public Sub SaveRefusesAMissingDueDayADateThatDoesNotExistAndNoVendor()
        Browser.SignIn().PostBack("btnCreateDocument")
        Dim id As Integer = CInt(Browser.Query("DocumentID"))
        Browser.PostBack("ddlVendorGroup", Fields("ddlVendorGroup", "1"))
        ' No due day is posted, so the save stops at the delivery date check.
        Browser.PostBack("btnSave", Fields("ddlVendor", "1"))
        Assert.Contains("alert('! ตรวจสอบวันที่จัดส่งสินค้าใหม่อีกครั้ง')", Browser.Html)
        ' February 31 exists in no year, so the document date is refused even though the due date
        ' is valid.
        Browser.PostBack("btnSave", Fields("ddlVendor", "1", "RdoDocs_DdlDay", "31", "RdoDocs_DdlMonth", "2", "RdoDues_DdlDay", "1", "RdoDues_DdlMonth", "3", "RdoDues_DdlYear", CStr(Now.Year)))
        Assert.Contains("alert('! ตรวจสอบการเลือกวันที่เอกสารใหม่อีกครั้ง')", Browser.Html)
        ' Vendor 0 is the placeholder. No message is checked here, only that the status is still 0
        ' after all three attempts.
        Browser.PostBack("btnSave", Fields("ddlVendor", "0", "RdoDues_DdlDay", "1", "RdoDues_DdlMonth", "3", "RdoDues_DdlYear", CStr(Now.Year)))
        Assert.Equal(0, CInt(Db("SELECT DocumentStatus FROM document WHERE DocumentID=@p0", id)))
    End Sub

    <Fact>
    Public Sub VendorGroupListsItsVendorsAndVendorFillsItsTerms()
        Browser.SignIn().PostBack("btnCreateDocument")
        Browser.PostBack("ddlVendorGroup", Fields("ddlVendorGroup", "1"))
        Assert.Equal({"-- Select --", "Bangkok Fresh Market", "Green Farm"}, Browser.Options("ddlVendor"))
        Browser.PostBack("ddlVendor", Fields("ddlVendor", "1"))
        Assert.Equal("1", Browser.Selected("ddlTermOfPayment"))
        Assert.Equal("30", Browser.Value("txtDay"))
        ' Opening with these query values must select group 2 and vendor 3 and put credit day 15
        ' into txtDay.
        Browser.Open("Action=1&DocumentID=" & Browser.Query("DocumentID") & "&DocumentShopID=1&vendorGroupID=2&vendorID=3&creditterm=1&creditday=15")
        Assert.Equal("2", Browser.Selected("ddlVendorGroup"))
        Assert.Equal("3", Browser.Selected("ddlVendor"))
        Assert.Equal("15", Browser.Value("txtDay"))
    End Sub

    <Fact>
    Public Sub ViewShowsTheDocumentOrTheModulesMessage()
        Dim id As Integer = WorkingDocument()
        AddLine("M002")
        Browser.Open("Action=1&DocumentID=" & id & "&DocumentShopID=1")
        Assert.Equal("Working", Browser.Text("lbDocumentStatus"))
        Assert.Equal("1", Browser.Selected("ddlVendor"))
        Assert.Contains("Chicken breast", Browser.Text("tr1"))
        ' The single M002 line that AddLine saved with its defaults makes a subtotal of 120.00.
        Assert.Equal("120.00", Browser.Text("lbSubTotal"))
        Assert.Contains("Created by: </span><span>Test  Buyer", Browser.Html)
        ' An ID that does not exist gives the alert, and afterwards hdfDocumentID still holds the
        ' working document's ID.
        Browser.Open("Action=1&DocumentID=999999&DocumentShopID=1")
        Assert.Contains("alert('The document was not found.')", Browser.Html)
        Assert.Equal(CStr(id), Browser.Value("hdfDocumentID"))
    End Sub

    <Fact>
    Public Sub WithoutActionTheWorkingDocumentShowsAndAnUnsavedOneIsDiscarded()
        Browser.SignIn().PostBack("btnCreateDocument")
        Dim id As Integer = CInt(Browser.Query("DocumentID"))
        ' Opening with no query string deletes the unsaved document made by btnCreateDocument and
        ' shows no document.
        Browser.Open()
        Assert.Equal("-", Browser.Text("lbDocumentStatus"))
        Assert.Null(Db("SELECT DocumentID FROM document WHERE DocumentID=@p0", id))
        id = WorkingDocument()
        Browser.Open()
        Assert.Equal(CStr(id), Browser.Value("hdfDocumentID"))
        Assert.Equal("Working", Browser.Text("lbDocumentStatus"))
    End Sub

    <Fact>
    Public Sub CancelCancelsASavedDocumentAndDiscardsAnUnsavedOne()
        Dim id As Integer = WorkingDocument()
        Browser.PostBack("btnCancelDocment")
        Assert.Equal(99, CInt(Db("SELECT DocumentStatus FROM document WHERE DocumentID=@p0", id)))
        Assert.Equal("Cancelled", Browser.Text("lbDocumentStatus"))
        Assert.Contains("Cancel by: </span><span>Test  Buyer", Browser.Html)
        Browser.PostBack("btnCreateDocument")
        id = CInt(Browser.Query("DocumentID"))
        ' Cancelling a document still at status 0 deletes its row instead of setting 99.
        Browser.PostBack("btnCancelDocment")
        Assert.Null(Db("SELECT DocumentID FROM document WHERE DocumentID=@p0", id))
        Assert.Equal("-", Browser.Text("lbDocumentStatus"))
    End Sub

    <Fact>
    Public Sub CancelOnAClosedDocumentFollowsTheCancelPermission()
        Dim id As Integer = WorkingDocument()
        ' Status 2 is set straight in the database, without going through approval.
        Db("UPDATE document SET DocumentStatus=2 WHERE DocumentID=@p0", id)
        Browser.Open("Action=1&DocumentID=" & id & "&DocumentShopID=1")
        Assert.DoesNotContain("disabled", Browser.Tag("btnCancelDocment"))
        ' The StaffRoleID replacement must come first: it gives
        ' LangID=2&StaffID=3&StaffRoleID=2&InvenID=1, which opens the page as clerk, staff 3 with
        ' role 2, whose cancel button must be disabled. The cookie still belongs to tester; only
        ' the query changes.
        Browser.Open("Action=1&DocumentID=" & id & "&DocumentShopID=1", Site.Page.Replace("StaffRoleID=1", "StaffRoleID=2").Replace("StaffID=2", "StaffID=3"))
        Assert.Contains("disabled", Browser.Tag("btnCancelDocment"))
    End Sub

    <Fact>
    Public Sub ButtonsOpenTheirWindowsWithTheDocumentsIds()
        Dim id As Integer = WorkingDocument()
        Dim ids As String = "DocumentID=" & id & "&DocumentShopID=1"
        Dim opened = Function(target As String) Browser.PostBack(target).Html.Replace("\u0026", "&")
        Assert.Contains("window.open('SearchDocument.aspx?RequestFormID=PurchaseDocument_New&DocumentTypeID=1&" & ids & "&LangID=2", opened("btnSeachDocument"))
        Assert.Contains("SearchVendors.aspx?Action=2&RequestFormID=PurchaseDocument_New&" & ids, opened("btnSearchVendor"))
        Assert.Contains("Report/CRReportPurchase.aspx?" & ids, opened("btnPrint"))
        ' Reset puts property 24 back to '0' after the test.
        Db("UPDATE ProgramPropertyValue SET PropertyValue='1' WHERE PropertyID=24")
        Assert.Contains("Report/CRReportPurchase_Sysaria.aspx?" & ids, opened("btnPrint"))
        Assert.Contains("DocumentTemplate_EditMultiMaterials.aspx?Action=6&requestFormID=PurchaseDocument_New&" & ids, opened("btnEditDocumentfromTemplate"))
        Assert.Contains("window.open('EDI.aspx?a=0&LangID=2", opened("btnSendPoToSPA"))
    End Sub
End Class
