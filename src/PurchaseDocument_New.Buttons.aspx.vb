Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Web.Services

Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports POSInventoryPOROModule
Imports POSInventoryPOROModule.ClsWebInventory

Imports System.Web.Script.Serialization

Partial Public Class Inventory_PurchaseDocument_New
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Tells the refresh code which entry control triggered it, and Initail (-1) means a plain
    ''' redisplay with no control change. UnitName writes the unit's price into the price box for
    ''' Code, and for Unit only when that price is above 0.
    ''' </summary>
    Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6

    End Enum
    ''' <summary>
    ''' The values are matched against staffpermission.permissionitemid, and CheckPermisionDocument
    ''' puts the number straight into its SQL, so each member must equal a stored permission item
    ''' ID.
    ''' </summary>
    Enum PermissionID
        Approve = 19
        Cancel = 20
    End Enum

    ''' <summary>
    ''' Saves the line being edited: Action 2 adds it to the document, Action 3 replaces the line at
    ''' hdfIndexList, and any other Action does nothing. Success reloads the page as Action 2 with a
    ''' cleared entry form, and failure keeps the page and rebuilds the document view with the error
    ''' shown.
    ''' </summary>
    Protected Sub btnSaveMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnSaveMaterial.ServerClick
        Try
            Dim bolRes As Boolean
            Dim strError As String
            ' Every handler here runs only while checkConHQ is True, except the vendor search,
            ' template edit and send-PO buttons.
            If checkConHQ = True Then
                strError = ""
                ' Quantity, price and both discounts start at 0, so a box holding non-numeric text
                ' is saved as 0 rather than rejected.
                Dim decQty, decDiscountAmount, decPricePerUnit, decDiscountPercent As Decimal
                decQty = 0
                decDiscountAmount = 0
                decPricePerUnit = 0
                decDiscountPercent = 0
                If IsNumeric(txtAmount.Text) = True Then decQty = CDec(txtAmount.Text)
                If IsNumeric(txtPricePerUnit.Text) = True Then decPricePerUnit = CDec(txtPricePerUnit.Text)
                ' Discount type 2 means percent. Only one of the two discount values is set from
                ' the box and the other stays 0, so for example 10 with type 2 sends percent 10
                ' and amount 0.
                If ddlDiscount.SelectedValue = 2 Then
                    If IsNumeric(txtDiscount.Text) = True Then decDiscountPercent = CDec(txtDiscount.Text)
                Else
                    If IsNumeric(txtDiscount.Text) = True Then decDiscountAmount = CDec(txtDiscount.Text)
                End If
                If Request.QueryString("Action") = 2 Then
                    ' CInt on an empty or non-numeric hidden field throws, which lands in the
                    ' Catch below.
                    bolRes = AddMaterialInDocDetial(CInt(hdfMaterialID.Value), decQty, CInt(ddlUnit.SelectedValue), decPricePerUnit, decDiscountAmount, decDiscountPercent, CInt(ddlVAT.SelectedValue), strError)
                    If bolRes = True Then
                        Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                    Else
                        msgResponse.Text = strError
                        ' The view is rebuilt in this order: CheckDocument gives the document
                        ' state, then the buttons are set from it, then the lines are redrawn.
                        Call CheckDocument(staffID, strError, False, docData)
                        Call DisableButton(docData)
                        Call ShowReport(docData, FocusControl.Initail)
                    End If

                ElseIf Request.QueryString("Action") = 3 Then
                    bolRes = UpdateMaterialInDocDetial(CInt(hdfIndexList.Value), CInt(hdfMaterialID.Value), decQty, CInt(ddlUnit.SelectedValue), decPricePerUnit, decDiscountAmount, decDiscountPercent, CInt(ddlVAT.SelectedValue), strError)
                    If bolRes = True Then
                        Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                    Else
                        msgResponse.Text = strError

                        Call CheckDocument(staffID, strError, False, docData)
                        Call DisableButton(docData)
                        Call ShowReport(docData, FocusControl.Initail)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception, including a failed conversion of a hidden field or dropdown value, is
            ' reported with the same generic message.
            msgResponse.Text = msgCheckMaterial
        End Try
    End Sub

    ''' <summary>
    ''' Drops the unsaved line and reloads the document as Action 2.
    ''' </summary>
    Protected Sub btnCancelMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnCancelMaterial.ServerClick
        If checkConHQ = True Then
            Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the lines whose checkboxes named chk were ticked, because the posted values for that
    ''' one name arrive joined with commas. With no box ticked the page is just reloaded.
    ''' </summary>
    Protected Sub btnDelete_ServerClick(sender As Object, e As EventArgs) Handles btnDelete.ServerClick

        Dim strvalueList As String = ""
        Dim bolRes As Boolean = False
        Dim showDoc As Boolean = False
        Dim strError As String = ""
        Dim arrList As String()


        Dim docDetailIDs As Integer()


        If checkConHQ = True Then
            strvalueList = ""
            strError = ""
            Dim strIDList As String = ""
            strvalueList = Request.Form("chk")

            strIDList = ""
            If strvalueList <> "" Then
                strIDList = strvalueList
                ' A comma means several IDs, so for example "5,8" gives {5, 8}. There is no Try in
                ' this handler, so a value that CInt cannot convert ends the request with an
                ' exception.
                If strIDList.IndexOf(",") >= 0 Then
                    arrList = strIDList.Split(",")
                    docDetailIDs = New Integer() {}
                    Dim jj As Integer
                    For jj = 0 To arrList.Length - 1 Step 1
                        ' Each pass grows the array by one and writes the new last slot, so the
                        ' IDs keep their posted order.
                        ReDim Preserve docDetailIDs(docDetailIDs.Length)
                        docDetailIDs(docDetailIDs.Length - 1) = CInt(arrList(jj))
                    Next
                Else
                    docDetailIDs = New Integer() {}
                    ReDim Preserve docDetailIDs(docDetailIDs.Length)
                    docDetailIDs(docDetailIDs.Length - 1) = CInt(strIDList)
                End If

                If docDetailIDs.Count() > 0 Then
                    ' Both actions delete in the same way, and any other Action deletes nothing.
                    If Request.QueryString("Action") = 2 Then
                        bolRes = DeleteMaterialInDocDetail(docDetailIDs, strError)
                        If bolRes = True Then
                            Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        Else
                            msgResponse.Text = strError
                            Call CheckDocument(staffID, strError, showDoc, docData)
                            Call DisableButton(docData)
                            Call ShowReport(docData, FocusControl.Initail)

                        End If
                    ElseIf Request.QueryString("Action") = 3 Then
                        bolRes = DeleteMaterialInDocDetail(docDetailIDs, strError)
                        If bolRes = True Then
                            Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        Else
                            msgResponse.Text = strError
                            Call CheckDocument(staffID, strError, showDoc, docData)
                            Call DisableButton(docData)
                            Call ShowReport(docData, FocusControl.Initail)
                        End If
                    End If

                End If
            Else
                Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the template search as Action 5 with the current document and the selected inventory.
    ''' JavaScriptStringEncode escapes the URL so it can sit inside the single-quoted script string.
    ''' </summary>
    Protected Sub btnCreateDocumentfromTemplate_ServerClick(sender As Object, e As EventArgs) Handles btnCreateDocumentfromTemplate.ServerClick
        If checkConHQ = True Then
            Dim strOpenPopup As String = ""


            strOpenPopup = "window.open('" & HttpUtility.JavaScriptStringEncode("SearchDocumentTemplate.aspx?Action=5&RequestFormID=PurchaseDocument_New&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value _
                                & "&selInvID=" & ddlInv.SelectedValue & "&DocumentTypeID=1" & pms_url) & "','_blank','width=800,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1')"


            ' Every popup here registers under the same type and key "KEY", and a second
            ' registration under that key in one request is ignored.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", strOpenPopup, True)


        End If
    End Sub



    Protected Sub btnPrint_ServerClick(sender As Object, e As EventArgs) Handles btnPrint.ServerClick


        If checkConHQ = True Then
            Dim strOpenPopup As String = ""
            ' The supplier-code setting picks which report page prints the document, and both
            ' pages get the same document IDs and type 1.
            If (bolDisplaySupplierMaterialCode) Then

                strOpenPopup = "window.open('" & HttpUtility.JavaScriptStringEncode("Report/CRReportPurchase_Sysaria.aspx?DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&DocumentTypeID=1" & pms_url) & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"

            Else

                strOpenPopup = "window.open('" & HttpUtility.JavaScriptStringEncode("Report/CRReportPurchase.aspx?DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&DocumentTypeID=1" & pms_url) & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            End If
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", strOpenPopup, True)

        End If
    End Sub

    Protected Sub btnSearchMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnSearchMaterial.ServerClick
        If checkConHQ = True Then
            Dim strOpenPopup As String = ""
            ' The current Action is passed through unchanged to the material search page.
            strOpenPopup = "window.open('" & HttpUtility.JavaScriptStringEncode("SearchMaterials.aspx?Action=" & Request.QueryString("Action") & "&RequestFormID=PurchaseDocument_New&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url) & "', '', 'width=800,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", strOpenPopup, True)
        End If
    End Sub

    Protected Sub btnSearchVendor_Click(sender As Object, e As EventArgs) Handles btnSearchVendor.Click

        Dim strOpenPopup As String = ""
        Dim action As Integer

        ' A missing Action defaults to 1, and a non-numeric one throws when assigned to the
        ' Integer.
        If Request.QueryString("Action") IsNot Nothing Then
            action = Request.QueryString("Action")
        Else
            action = 1
        End If

        strOpenPopup = "window.open('" & HttpUtility.JavaScriptStringEncode("SearchVendors.aspx?Action=" & action & "&RequestFormID=PurchaseDocument_New&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url) & "', '', 'width=800,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"


        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", strOpenPopup, True)
    End Sub

#Region "Approve, Cancel"
    ''' <summary>
    ''' Returns True when a staff member with this code and password has a role granted
    ''' permissionId, and then sets approveStaffId to the first matching row's staffid. On no match
    ''' approveStaffId is left unchanged. The password is compared as its SHA1 hash, an uppercase
    ''' hex string, so staffpassword must hold hashes in that format.
    ''' </summary>
    Public Function CheckPermisionDocument(permissionId As PermissionID, userName As String, password As String, ByRef approveStaffId As Integer) As Boolean
        Dim strSql As String = ""
        Dim dt As New DataTable
        Dim hashPass As String = FormsAuthentication.HashPasswordForStoringInConfigFile(password, "SHA1")

        strSql = "SELECT * FROM staffpermission AS sp INNER JOIN staffs AS s ON sp.staffroleid=s.staffroleid  WHERE sp.permissionitemid=" & permissionId & " AND staffcode=@staffcode AND staffpassword=@staffpassword"

        Using cmd As New MySqlCommand(strSql, objCnn)
            ' Apostrophes are removed from the user name before it is bound, so a stored staff
            ' code containing one can never match.
            cmd.Parameters.AddWithValue("@staffcode", userName.Replace("'", ""))
            cmd.Parameters.AddWithValue("@staffpassword", hashPass)
            Using adapter As New MySqlDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
        End Using
        If dt.Rows.Count > 0 Then
            approveStaffId = dt.Rows(0).Item("staffid")
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Returns the outcome as ResultsData serialized to JSON, which btnAppove turns back into an
    ''' object. Approval needs the staff check to pass, the document to load and at least one detail
    ''' line.
    ''' </summary>
    <WebMethod()> _
    Public Function ApproveDocumentByStaff(txtUser As String, txtPass As String) As String
        Dim strError As String = ""
        Dim res As New ResultsData
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer
        Dim approveStaffId As Integer = 0
        Try
            If CheckPermisionDocument(PermissionID.Approve, txtUser, txtPass, approveStaffId) = True Then
                Dim documentId As Integer = 0
                Dim shopid As Integer = 0
                ' A missing Action or Action 1 takes the IDs from the hidden fields. Any other
                ' Action reads them from the query string, and an absent one stays 0.
                If Request.QueryString("Action") Is Nothing = True Or Request.QueryString("Action") = 1 Then

                    documentId = hdfDocumentID.Value
                    shopid = hdfDocumentShopID.Value
                Else
                    If (Request.QueryString("DocumentID") IsNot Nothing) Then
                        documentId = Request.QueryString("DocumentID")
                    End If
                    If (Request.QueryString("DocumentShopID") IsNot Nothing) Then
                        shopid = Request.QueryString("DocumentShopID")
                    End If
                End If
                ' LoadNewDocument fills docData, which the checks and ApproveDocument below read.
                ' When loading fails, res keeps its defaults: Status False and ResultText Nothing.
                If LoadNewDocument(shopid, documentId, 0, 0, strError) = True Then
                    If docData.DocDetailList.Count > 0 Then
                        If ApproveDocument(docData, approveStaffId, strError) = True Then
                            res.Status = True
                            res.ResultText = ""
                        Else
                            res.Status = False
                            res.ResultText = strError
                        End If
                    Else
                        ' A document with no lines is refused, with whatever text LoadNewDocument
                        ' left in strError.
                        res.Status = False
                        res.ResultText = strError
                    End If


                End If
            Else
                res.Status = False
                res.ResultText = "ตรวจสอบสิทธิที่ใช้งานการอนุมัติเอกสารใหม่อีกครั้ง."
            End If
        Catch ex As Exception
            ' Exceptions get the same text as a failed permission check, so the two cases look
            ' alike to the user.
            res.Status = False
            res.ResultText = "ตรวจสอบสิทธิที่ใช้งานการอนุมัติเอกสารใหม่อีกครั้ง."
        End Try
        Return serializer.Serialize(res)
    End Function

    ''' <summary>
    ''' Calls the web method in process with the posted txtUser and txtPass and reads its JSON back.
    ''' Success reloads the document as Action 1.
    ''' </summary>
    Protected Sub btnAppove_ServerClick(sender As Object, e As EventArgs) Handles btnAppove.ServerClick
        If checkConHQ = True Then
            Dim res As ResultsData = New JavaScriptSerializer().Deserialize(Of ResultsData)(ApproveDocumentByStaff(Request.Form("txtUser"), Request.Form("txtPass")))
            If res.Status = True Then
                Response.Redirect("PurchaseDocument_New.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            Else
                msgResponse.Text = res.ResultText
            End If
        End If
    End Sub

    Protected Sub btnCancelDocment_ServerClick(sender As Object, e As EventArgs) Handles btnCancelDocment.ServerClick
        If checkConHQ = True Then
            Dim resultText As String = ""
            ' Because of AndAlso, the cancel runs only after the document loads, and resultText
            ' then holds the message of whichever step failed. The redirect uses the IDs from
            ' docData as loaded.
            If LoadNewDocument(hdfDocumentShopID.Value, hdfDocumentID.Value, 0, 0, resultText) = True AndAlso CancelDocment(docData, resultText) = True Then
                Response.Redirect("PurchaseDocument_New.aspx?Action=1&DocumentID=" & docData.DocumentID & "&DocumentShopID=" & docData.DocumentShopID & pms_url)
            Else
                msgResponse.Text = resultText
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Opens the multi-material template editor as Action 6 for this document.
    ''' </summary>
    Protected Sub btnEditDocumentfromTemplate_ServerClick(sender As Object, e As EventArgs) Handles btnEditDocumentfromTemplate.ServerClick
        Dim strOpenPopup As String = ""


        strOpenPopup = "window.open('" & HttpUtility.JavaScriptStringEncode("DocumentTemplate_EditMultiMaterials.aspx?Action=6&requestFormID=PurchaseDocument_New&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&DocumentTypeID=1" & pms_url) & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"



        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", strOpenPopup, True)
    End Sub

    Protected Sub btnSendPoToSPA_ServerClick(sender As Object, e As EventArgs) Handles btnSendPoToSPA.ServerClick
        Dim strOpenPopup As String = ""
        ' Opens the EDI page with the same URL that DisableButton registers for statuses 2, 3, 4
        ' and 99.
        strOpenPopup = "window.open('" & HttpUtility.JavaScriptStringEncode("EDI.aspx?a=0" & pms_url & "&ROPOAction=1") & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", strOpenPopup, True)
    End Sub
End Class
''' <summary>
''' The shape exchanged as JSON between ApproveDocumentByStaff and btnAppove. The property names are
''' the JSON keys, so renaming one breaks that round trip.
''' </summary>
Public Class ResultsData
    Public Property Status As Boolean
    Public Property ResultText As String

End Class
