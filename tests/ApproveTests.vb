''' <summary>
''' Checks the approval step of a saved purchase document. Approve posts the page back through
''' btnAppove, with the approver's code and password typed into txtUser and txtPass. An approval
''' that goes through moves DocumentStatus from 1 to 2, records the approver's staff ID and hides
''' the editing controls. A refused one leaves the status at 1.
''' </summary>
Public Class ApproveTests
    Inherits PageTest

    Private Function Approve(ByVal code As String, ByVal password As String) As Site
        Return Browser.PostBack("btnAppove", Fields("txtUser", code, "txtPass", password))
    End Function

    <Fact>
    Public Sub AStaffWithApprovePermissionApprovesADocumentWithLines()
        Dim id As Integer = WorkingDocument()
        AddLine("M001")
        Approve("admin", "admin")
        ' CONCAT_WS joins status and approver, so "2|1" means status 2, approved by staff 1, the
        ' admin.
        Assert.Equal("2|1", Db("SELECT CONCAT_WS('|', DocumentStatus, ApproveStaffID) FROM document WHERE DocumentID=@p0", id))
        Assert.Equal("Approved", Browser.Text("lbDocumentStatus"))
        Assert.Contains("Approve by: </span><span>Somchai  Jaidee", Browser.Html)
        Assert.Contains("display:none", Browser.Tag("btnSave"))
        Assert.Contains("display:none", Browser.Tag("btnAppove"))
        Assert.Contains("display:none", Browser.Tag("trEdit"))
        Assert.Contains("window.open('EDI.aspx?a=0", Browser.Html)
    End Sub

    <Fact>
    Public Sub AWrongPasswordAStaffWithoutPermissionAndADocumentWithoutLinesAreRefused()
        Dim id As Integer = WorkingDocument()
        Approve("admin", "")
        Assert.Equal("ตรวจสอบสิทธิที่ใช้งานการอนุมัติเอกสารใหม่อีกครั้ง.", Browser.Text("msgResponse"))
        AddLine("M001")
        Approve("clerk", "secret")
        Assert.Equal("ตรวจสอบสิทธิที่ใช้งานการอนุมัติเอกสารใหม่อีกครั้ง.", Browser.Text("msgResponse"))
        ' With every line removed, even valid credentials must leave the document at status 1.
        Db("DELETE FROM docdetail WHERE DocumentID=@p0", id)
        Approve("admin", "admin")
        Assert.Equal(1, CInt(Db("SELECT DocumentStatus FROM document WHERE DocumentID=@p0", id)))
    End Sub
End Class
