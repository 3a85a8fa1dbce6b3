''' <summary>
''' Checks what the page shows on first opening. SignIn(1) gives Thai labels and SignIn(2) gives
''' English ones, the lists are filled, the document date defaults to today and no due day is
''' chosen. Opening without sign-in, or signed in but without StaffID in the query string, must end
''' at logout.aspx.
''' </summary>
Public Class OpenPageTests
    Inherits PageTest

    <Fact>
    Public Sub SignedInStaffSeesThePageInItsLanguage()
        Browser.SignIn(1)
        Assert.Equal("สถานะ", Browser.Text("lb1"))
        Assert.Contains(">สร้างเอกสาร</button>", Browser.Html)
        Browser.SignIn(2)
        Assert.Equal("Status", Browser.Text("lb1"))
        Assert.Equal("Vendor group", Browser.Text("lb7"))
        Assert.Equal("Grand total", Browser.Text("lf5"))
        Assert.Equal({"Main store", "Kitchen store"}, Browser.Options("ddlInv"))
        Assert.Equal({"-- Select --", "Fresh food", "Dry goods"}, Browser.Options("ddlVendorGroup"))
        Assert.Equal({"Select:", "Siam Foods Co., Ltd.", "Siam Foods Kitchen Co., Ltd."}, Browser.Options("ddlAccountData"))
        Assert.Equal(CStr(Now.Day), Browser.Selected("RdoDocs_DdlDay"))
        Assert.Equal(CStr(Now.Month), Browser.Selected("RdoDocs_DdlMonth"))
        Assert.Equal(CStr(Now.Year), Browser.Selected("RdoDocs_DdlYear"))
        Assert.Equal("-1", Browser.Selected("RdoDues_DdlDay"))
        Assert.Equal("-", Browser.Text("lbDocumentStatus"))
        Assert.DoesNotContain("disabled", Browser.Tag("btnCreateDocument"))
    End Sub

    <Fact>
    Public Sub WithoutSignInOrStaffThePageSendsToLogout()
        Browser.Open()
        Assert.EndsWith("/logout.aspx", Browser.Url.AbsolutePath)
        ' Url is the address after redirects, so it shows where the page sent the browser.
        Browser.SignIn().Open(path:="Inventory/PurchaseDocument_New.aspx?LangID=2&StaffRoleID=1&InvenID=1")
        Assert.EndsWith("/logout.aspx", Browser.Url.AbsolutePath)
    End Sub
End Class
