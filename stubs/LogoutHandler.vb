''' <summary>
''' Sign-in stand-in for the larger program's /logout.aspx (its sign-in is not part of this project):
''' signs the user out, asks for staff code, password and language, checks the pair against staffs and
''' opens the purchase order page signed in.
''' </summary>
Public Class LogoutHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim message As String = ""
        If context.Request.HttpMethod = "POST" Then
            Dim langID As String = If(context.Request.Form("lang") = "2", "2", "1")
            Using cnn As MySqlConnection = New POSMySQL.POSControl.CDBUtil().EstablishConnection()
                Dim cmd As New MySqlCommand("SELECT s.StaffID, s.StaffRoleID, (SELECT MIN(r.ShopID) FROM staffroleshop r WHERE r.StaffRoleID=s.StaffRoleID) AS ShopID " &
                                            "FROM staffs s WHERE s.StaffCode=@code AND s.StaffPassword=@password", cnn)
                cmd.Parameters.AddWithValue("@code", context.Request.Form("code"))
                cmd.Parameters.AddWithValue("@password", FormsAuthentication.HashPasswordForStoringInConfigFile(context.Request.Form("password"), "SHA1"))
                Dim staff As New DataTable()
                Using adapter As New MySqlDataAdapter(cmd)
                    adapter.Fill(staff)
                End Using
                If staff.Rows.Count > 0 Then
                    FormsAuthentication.SetAuthCookie(context.Request.Form("code"), False)
                    context.Response.Redirect("Inventory/PurchaseDocument_New.aspx?LangID=" & langID & "&StaffID=" & staff.Rows(0)("StaffID") &
                                              "&StaffRoleID=" & staff.Rows(0)("StaffRoleID") & "&InvenID=" & staff.Rows(0)("ShopID"), False)
                    Return
                End If
            End Using
            message = "<p style=""color:red"">Wrong staff code or password.</p>"
        Else
            FormsAuthentication.SignOut()
        End If
        context.Response.ContentType = "text/html; charset=utf-8"
        context.Response.Write("<!DOCTYPE html><html><head><meta charset=""utf-8""><title>Sign in</title></head><body><h2>Sign in</h2>" & message &
                               "<form method=""post"" action=""logout.aspx"">Staff code <input name=""code""><br>Password <input name=""password"" type=""password""><br>" &
                               "Language <select name=""lang""><option value=""1"">ไทย</option><option value=""2"">English</option></select><br>" &
                               "<button type=""submit"">Sign in</button></form></body></html>")
    End Sub
End Class
