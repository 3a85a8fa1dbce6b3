''' <summary>
''' Exercises the material line editor and the lines table of a working document. Each test starts
''' from WorkingDocument and then either types a material code or opens a saved line with
''' Action=3&amp;ModeEdit=1. It changes one editor field per postback, reads the total the page
''' recomputes, and checks saved lines through docdetail. The expected sums follow one rule: amount
''' times price, less the discount, plus VAT. The discount is a fixed sum by default and a percent
''' when ddlDiscount is 2. VAT adds 7% when ddlVAT is 2 and nothing when it is 0.
''' </summary>
Public Class LineTests
    Inherits PageTest

    <Fact>
    Public Sub CodeShowsTheMaterialAndAnUnknownCodeShowsNoData()
        WorkingDocument()
        Browser.PostBack("txtCode", Fields("txtCode", "M001"))
        Assert.Equal("Jasmine rice", Browser.Text("lbMaterialName"))
        Assert.Equal({"kg", "bag"}, Browser.Options("ddlUnit"))
        Assert.Equal("2", Browser.Selected("ddlUnit"))
        Assert.Equal("950.00", Browser.Value("txtPricePerUnit"))
        Assert.Equal("1.00", Browser.Value("txtAmount"))
        Assert.Equal("2", Browser.Selected("ddlVAT"))
        ' 950.00 × 1 plus 7% VAT gives 1,016.50.
        Assert.Equal("1,016.50", Browser.Text("lbTotal"))
        Browser.PostBack("txtCode", Fields("txtCode", "X999"))
        Assert.Equal("No Data", Browser.Text("lbMaterialName"))
        Assert.Contains("disabled", Browser.Tag("btnSaveMaterial"))
    End Sub

    <Fact>
    Public Sub TheLineTotalFollowsEachChangeInTheEditor()
        WorkingDocument()
        Browser.PostBack("txtCode", Fields("txtCode", "M001"))
        ' 3 × 950 = 2,850, plus 7% gives 3,049.50. Each following postback keeps the values set
        ' before it.
        Assert.Equal("3,049.50", Browser.PostBack("txtAmount", Fields("txtAmount", "3")).Text("lbTotal"))
        Assert.Equal("2,889.00", Browser.PostBack("txtPricePerUnit", Fields("txtPricePerUnit", "900")).Text("lbTotal"))
        Assert.Equal("2,782.00", Browser.PostBack("txtDiscount", Fields("txtDiscount", "100")).Text("lbTotal"))
        ' With ddlDiscount 2 the 10 is a percent: 2,700 less 270 is 2,430, plus 7% gives 2,600.10.
        Assert.Equal("2,600.10", Browser.PostBack("ddlDiscount", Fields("ddlDiscount", "2", "txtDiscount", "10")).Text("lbTotal"))
        ' VAT 0 drops the tax and leaves 2,430.00.
        Assert.Equal("2,430.00", Browser.PostBack("ddlVAT", Fields("ddlVAT", "0")).Text("lbTotal"))
        ' Switching to unit 1 (kg) loads that unit's price, 40.00, while amount 3 and the 10%
        ' discount stay: 120 less 12 is 108.00.
        Browser.PostBack("ddlUnit", Fields("ddlUnit", "1"))
        Assert.Equal("40.00", Browser.Value("txtPricePerUnit"))
        Assert.Equal("108.00", Browser.Text("lbTotal"))
    End Sub

    <Fact>
    Public Sub SaveItemAddsAndUpdatesLinesAndDeleteRemovesTheChecked()
        Dim id As Integer = WorkingDocument()
        AddLine("M001")
        AddLine("M003", Fields("txtAmount", "6"))
        AddLine("M002")
        Assert.Equal("2", Browser.Query("Action"))
        Assert.Equal(3L, Db("SELECT COUNT(*) FROM docdetail WHERE DocumentID=@p0", id))
        Dim first As Integer = CInt(Db("SELECT MIN(DocDetailID) FROM docdetail WHERE DocumentID=@p0", id))
        ' ModeEdit loads the saved line into the editor. Its price comes back with the four
        ' decimals stored in docdetail, not the two shown when a code is typed.
        Browser.Open("Action=3&ModeEdit=1&DocDetailID=" & first & "&DocumentID=" & id & "&DocumentShopID=1")
        Assert.Equal("M001", Browser.Value("txtCode"))
        Assert.Equal("950.0000", Browser.Value("txtPricePerUnit"))
        Browser.PostBack("btnSaveMaterial", Fields("txtAmount", "2", "txtPricePerUnit", "900"))
        Assert.Equal("2", Browser.Query("Action"))
        ' The net price is amount × price with no discount: 2 × 900 = 1800.
        Assert.Equal("2.0000|900.0000|1800.0000", Db("SELECT CONCAT_WS('|', Amount, PricePerUnit, MaterialNetPrice) FROM docdetail WHERE DocDetailID=@p0", first))
        Browser.Open("Action=3&ModeEdit=1&DocDetailID=" & first & "&DocumentID=" & id & "&DocumentShopID=1").PostBack("btnCancelMaterial")
        Assert.Equal("2", Browser.Query("Action"))
        ' PostBack never scrapes checkboxes, so chk is passed by hand as a comma-separated list of
        ' DocDetailIDs.
        Browser.PostBack("btnDelete", Fields("chk", first.ToString()))
        Assert.Equal(2L, Db("SELECT COUNT(*) FROM docdetail WHERE DocumentID=@p0", id))
        Browser.PostBack("btnDelete", Fields("chk", String.Join(",", Db("SELECT GROUP_CONCAT(DocDetailID) FROM docdetail WHERE DocumentID=@p0", id))))
        Assert.Equal(0L, Db("SELECT COUNT(*) FROM docdetail WHERE DocumentID=@p0", id))
    End Sub

    <Fact>
    Public Sub RowsAndSummaryFollowTheLineRules()
        WorkingDocument()
        AddLine("M001", Fields("txtAmount", "2", "txtDiscount", "100"))
        AddLine("M002", Fields("txtAmount", "3", "txtDiscount", "10", "ddlDiscount", "2"))
        AddLine("M003", Fields("txtAmount", "6"))
        ' M001's row is 2 × 950 less 100, which is 1,800, plus 126 VAT, giving 1,926.00. M002's
        ' row is 3 × 120 less 10%, giving 324.00.
        Assert.Contains(">1,926.00</td>", Browser.Text("tr1"))
        Assert.Contains(">324.00</td>", Browser.Text("tr1"))
        ' Subtotal is 1,900 + 360 + 210 and discount is 100 + 36, so net is 2,334. The VAT of 126
        ' is 7% of M001's 1,800 alone, so the other two lines carry none, and the grand total is
        ' 2,460.
        Assert.Equal({"2,470.00", "136.00", "2,334.00", "126.00", "2,460.00"},
                     {Browser.Text("lbSubTotal"), Browser.Text("lbDiscount"), Browser.Text("lbNetPrice"), Browser.Text("lbTotalVAT"), Browser.Text("lbGrandTotal")})
        Assert.DoesNotContain("SUP-RICE-25", Browser.Html)
        Browser.Open("Action=3&ModeEdit=1&DocDetailID=" & CStr(Db("SELECT DocDetailID FROM docdetail WHERE DocumentID=@p0 AND MaterialID=2", CInt(Browser.Query("DocumentID")))) & "&DocumentID=" & Browser.Query("DocumentID") & "&DocumentShopID=1")
        Assert.Equal("2", Browser.Selected("ddlDiscount"))
        Assert.Equal("324.00", Browser.Text("lbTotal"))
        ' Property 24 at '1' adds a column showing the code SUP-RICE-25 in M001's row; Reset turns
        ' it off again.
        Db("UPDATE ProgramPropertyValue SET PropertyValue='1' WHERE PropertyID=24")
        Browser.Open("Action=2&DocumentID=" & Browser.Query("DocumentID") & "&DocumentShopID=1")
        Assert.Contains(">SUP-RICE-25</td>", Browser.Text("tr1"))
    End Sub

    <Fact>
    Public Sub ABlankBoxCountsAsZeroAndAFailedSaveItemShowsTheMessage()
        Dim id As Integer = WorkingDocument()
        AddLine("M001")
        Browser.PostBack("txtCode", Fields("txtCode", "M001"))
        Assert.Equal("0.00", Browser.PostBack("txtAmount", Fields("txtAmount", "")).Text("lbTotal"))
        ' Clearing hdfMaterialID makes the save fail with the message instead of adding a line.
        Browser.PostBack("btnSaveMaterial", Fields("hdfMaterialID", ""))
        Assert.Equal("Please check the material.", Browser.Text("msgResponse"))
        Browser.Open("Action=3&ModeEdit=1&DocDetailID=" & CStr(Db("SELECT MIN(DocDetailID) FROM docdetail WHERE DocumentID=@p0", id)) & "&DocumentID=" & id & "&DocumentShopID=1")
        Assert.Equal("0.00", Browser.PostBack("txtAmount", Fields("txtAmount", "", "txtPricePerUnit", "")).Text("lbTotal"))
    End Sub

    <Fact>
    Public Sub TheMaterialSearchFillsTheEditor()
        Dim id As Integer = WorkingDocument()
        Browser.PostBack("btnSearchMaterial")
        Assert.Contains("window.open('SearchMaterials.aspx?Action=2", Browser.Html)
        ' Opening with selMaterial=1 and MaterialCode=M003 fills the editor as typing the code
        ' would. 1 × 35.00 with no VAT gives 35.00.
        Browser.Open("Action=2&selMaterial=1&MaterialCode=M003&DocumentID=" & id & "&DocumentShopID=1")
        Assert.Equal("M003", Browser.Value("txtCode"))
        Assert.Equal("Fish sauce", Browser.Text("lbMaterialName"))
        Assert.Equal("35.00", Browser.Text("lbTotal"))
    End Sub
End Class
