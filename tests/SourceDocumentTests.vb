''' <summary>
''' Tests cover creating a new document from an existing source on the document page: a template
''' (Action=5), a PO (Action=4) and a copy (Action=6). Each test drives a signed-in browser and
''' reads the results back with SQL through Db. Header fields are compared as pipe-joined strings
''' and lines through Lines. Some tests change document type properties in the database partway
''' through, then reload the page to check which controls become disabled or hidden. A missing
''' source must show a message and keep the working document.
''' </summary>
Public Class SourceDocumentTests
    Inherits PageTest

    ''' <summary>
    ''' Each line becomes MaterialID:UnitID:Amount:PricePerUnit, and lines are joined by commas in
    ''' DocDetailID order. Two documents therefore match only with the same lines in the same order.
    ''' For example, "1:2:2.0000:950.0000,3:3:6.0000:35.0000" is two lines.
    ''' </summary>
    Private Function Lines(ByVal id As Integer) As Object
        Return Db("SELECT GROUP_CONCAT(CONCAT_WS(':', MaterialID, UnitID, Amount, PricePerUnit) ORDER BY DocDetailID) FROM docdetail WHERE DocumentID=@p0", id)
    End Function

    <Fact>
    Public Sub ATemplateMakesADocumentWithItsVendorAndLines()
        Browser.SignIn().PostBack("btnCreateDocumentfromTemplate")
        Assert.Contains("window.open('SearchDocumentTemplate.aspx?Action=5", Browser.Html)
        ' Building from template 1 should redirect to a new document in Action=1. Its DocumentID
        ' is then read from the query.
        Browser.Open("Action=5&DocumentID=1&DocumentShopID=1")
        Assert.Equal("1", Browser.Query("Action"))
        Dim id As Integer = CInt(Browser.Query("DocumentID"))
        Assert.Equal("3|2|1|1", Db("SELECT CONCAT_WS('|', VendorID, VendorGroupID, TemplateID, TemplateShopID) FROM document WHERE DocumentID=@p0", id))
        Assert.Equal("1:2:2.0000:950.0000,3:3:6.0000:35.0000", Lines(id))
        Assert.Equal("3", Browser.Selected("ddlVendor"))
        ' With the global template feature off, the button must be hidden on the next load.
        Db("UPDATE globalproperty SET HasTemplateFeature=0")
        Assert.Contains("display:none", Browser.Open().Tag("btnCreateDocumentfromTemplate"))
    End Sub

    <Fact>
    Public Sub APOAndACopyMakeDocumentsWithItsHeaderAndLines()
        Dim id As Integer = WorkingDocument()
        AddLine("M001")
        AddLine("M003")
        Browser.Open("Action=4&DocumentID=" & id & "&DocumentShopID=1&DocumentStatus=1")
        ' A document made from a PO opens in Action=2, while a copy opens in Action=1.
        Assert.Equal("2", Browser.Query("Action"))
        Dim fromPO As Integer = CInt(Browser.Query("DocumentID"))
        Browser.Open("Action=6&DocumentID=" & id & "&DocumentShopID=1&DocumentStatus=1")
        Assert.Equal("1", Browser.Query("Action"))
        Dim copy As Integer = CInt(Browser.Query("DocumentID"))
        For Each made As Integer In {fromPO, copy}
            Assert.NotEqual(id, made)
            Assert.Equal(Lines(id), Lines(made))
            ' Both new documents start at status 0 with today's date, even though the source was
            ' opened with DocumentStatus=1.
            Assert.Equal(String.Format("0|1|1|{0:yyyy-MM-dd}", Now), Db("SELECT CONCAT_WS('|', DocumentStatus, VendorID, VendorGroupID, DATE(DocumentDate)) FROM document WHERE DocumentID=@p0", made))
        Next
    End Sub

    <Fact>
    Public Sub DocumentTypePropertiesLockCreationVendorAndEditor()
        WorkingDocument()
        AddLine("M001")
        ' With CanEditOnlyAmount set, price and discount are locked and only the amount stays
        ' editable.
        Db("UPDATE documenttypeproperty SET CanEditOnlyAmount=1")
        Browser.Open("Action=2&DocumentID=" & Browser.Query("DocumentID") & "&DocumentShopID=1")
        Assert.Contains("disabled", Browser.Tag("txtPricePerUnit"))
        Assert.Contains("disabled", Browser.Tag("txtDiscount"))
        Assert.DoesNotContain("disabled", Browser.Tag("txtAmount"))
        ' NewDocumentOnlyFromTemplate hides creation, locks the vendor, hides the editor row and
        ' removes line checkboxes.
        Db("UPDATE documenttypeproperty SET NewDocumentOnlyFromTemplate=1")
        Browser.Open("Action=2&DocumentID=" & Browser.Query("DocumentID") & "&DocumentShopID=1")
        Assert.Contains("display:none", Browser.Tag("btnCreateDocument"))
        Assert.Contains("disabled", Browser.Tag("ddlVendor"))
        Assert.Contains("display:none", Browser.Tag("trEdit"))
        Assert.DoesNotContain("name=""chk""", Browser.Html)
    End Sub

    <Fact>
    Public Sub TemplateOnlyLinesAfterTheEditorHaveNoCheckboxOrLink()
        Browser.SignIn().Open("Action=5&DocumentID=1&DocumentShopID=1")
        Dim id As Integer = CInt(Browser.Query("DocumentID"))
        Browser.PostBack("btnSave", Fields("RdoDues_DdlDay", "1", "RdoDues_DdlMonth", "1", "RdoDues_DdlYear", CStr(Now.Year)))
        Db("UPDATE documenttypeproperty SET NewDocumentOnlyFromTemplate=1")
        Dim first As Object = Db("SELECT MIN(DocDetailID) FROM docdetail WHERE DocumentID=@p0", id)
        ' Row tr2 follows the editor for the first line, so the template line it shows must have
        ' no checkbox.
        Browser.Open("Action=3&ModeEdit=1&DocDetailID=" & first & "&DocumentID=" & id & "&DocumentShopID=1")
        Assert.Contains("Fish sauce", Browser.Text("tr2"))
        Assert.DoesNotContain("name=""chk""", Browser.Text("tr2"))
    End Sub

    <Fact>
    Public Sub AMissingSourceShowsTheMessageAndTheWorkingDocument()
        Dim id As Integer = WorkingDocument()
        ' Template 99 and document 999999 are expected not to exist, so the hidden field should
        ' still hold the working document.
        Browser.Open("Action=5&DocumentID=99&DocumentShopID=1")
        Assert.Equal("The document template was not found.", Browser.Text("msgResponse"))
        Assert.Equal(CStr(id), Browser.Value("hdfDocumentID"))
        Browser.Open("Action=6&DocumentID=999999&DocumentShopID=1&DocumentStatus=1")
        Assert.Equal("The document was not found.", Browser.Text("msgResponse"))
        Assert.Equal(CStr(id), Browser.Value("hdfDocumentID"))
    End Sub
End Class
