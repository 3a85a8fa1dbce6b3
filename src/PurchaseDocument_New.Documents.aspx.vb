Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule
Imports POSInventoryPOROModule.POSInventoryPOROModule
Imports ClsWebInventory
Imports System.Drawing

Partial Class Inventory_PurchaseDocument_New
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Recomputes the material-entry row after any edit: it reloads the current document from the
    ''' query-string IDs, looks up the material by code, rewrites amount and discount in their
    ''' display formats, refreshes the unit list, recalculates the line total and moves focus to the
    ''' next input. When the query string has ModeEdit, it only re-renders the report. When the
    ''' document cannot be loaded, it shows the error and falls back to the staff member's working
    ''' document.
    ''' </summary>
    Sub SetMaterialInControl(ByVal focusControls As FocusControl, ByVal materialCode As String, ByVal updateRows As Boolean)
        Dim resultText As String = ""
        Dim SearchMaterialCode As String = ""
        Dim materialAmount, materialPrice, materialDiscount As Decimal
        Dim isDiscountPrice As Boolean
        Dim materialdata As List(Of ListMaterialDetail_Data)
        Dim materialTotal As Decimal
        ' materialAmount is not set here, but a Decimal starts at 0, so all four numbers are 0
        ' until parsed from the text boxes.
        materialPrice = 0 : materialDiscount = 0 : materialTotal = 0

        isDiscountPrice = False
        ' The discount-type dropdown value 2 turns on isDiscountPrice; any other value leaves it
        ' False. The flag is only passed to CalculateMaterialTotalPrice.
        If ddlDiscount.SelectedValue = 2 Then
            isDiscountPrice = True
        End If

        ' When updateRows is False, the code typed in txtCode is searched and the materialCode
        ' argument is ignored. Every handler in this file passes False.
        If updateRows = False Then
            SearchMaterialCode = txtCode.Text
        Else
            SearchMaterialCode = materialCode
        End If

        ' These values are read before the text boxes are rewritten, so non-numeric input stays 0.
        ' For example, an amount of "abc" is later written back as zero in MaterialQtyFormat.
        If IsNumeric(txtAmount.Text) Then materialAmount = txtAmount.Text
        If IsNumeric(txtDiscount.Text) Then materialDiscount = txtDiscount.Text
        ' Every field edit reloads the document into docData, because nothing carries docData over
        ' from the previous postback. The parameter order is shop ID first, then document ID,
        ' matching LoadNewDocument.
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) = True Then
            DisableButton(docData)

            ' The mere presence of ModeEdit, whatever its value, skips the material lookup and
            ' total calculation.
            If Not Request.QueryString("ModeEdit") Is Nothing Then
                ShowReport(docData, focusControls)
            Else
                materialdata = SearchMaterialByCodeAndName(docData, SearchMaterialCode, resultText)
                ' Only the first matching material is used, even if the code matches several.
                If materialdata.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = materialdata.Item(0).MaterialName
                    lbMaterialName.ForeColor = Color.Black

                    txtAmount.Text = materialAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = materialDiscount.ToString(formatObject.CurrencyFormat, InvC)
                    ' Unit options are refreshed for the found material, keeping the current unit
                    ' selection. The price is read from txtPricePerUnit only after this call, so
                    ' any price it places there is the one the total uses.
                    UnitName(docData, focusControls, -1, materialdata.Item(0).MaterialID, ddlUnit.SelectedValue(), CInt(Request.QueryString("DocumentShopID")))

                    ' Amount and discount are parsed again from the formatted text, so the total
                    ' is based on the value as displayed, after any rounding done by the format,
                    ' rather than on the raw input.
                    If IsNumeric(txtAmount.Text) Then
                        materialAmount = txtAmount.Text
                    End If

                    If IsNumeric(txtPricePerUnit.Text) Then
                        materialPrice = txtPricePerUnit.Text
                    End If

                    If IsNumeric(txtDiscount.Text) Then
                        materialDiscount = txtDiscount.Text
                    End If

                    ' The VAT dropdown value goes straight into the calculation, and the result is
                    ' shown in currency format.
                    materialTotal = objInv.CalculateMaterialTotalPrice(materialAmount, materialPrice, materialDiscount, isDiscountPrice, ddlVAT.SelectedValue())
                    lbTotal.Text = materialTotal.ToString(formatObject.CurrencyFormat, InvC)

                Else
                    ' No match: saving the line is blocked, the name label turns red and the
                    ' numeric fields reset to formatted zero. The unit list is refreshed with
                    ' material ID 0.
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    ' In ASP.NET, the last Focus call in a request wins, so a matching case in the
                    ' Select below replaces this focus.
                    txtAmount.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    UnitName(docData, focusControls, -1, 0, ddlUnit.SelectedValue(), CInt(Request.QueryString("DocumentShopID")))
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If

                ' Focus moves to the next input: amount → price, price → discount, discount →
                ' discount type, discount type → VAT, unit → discount. Any other FocusControl
                ' value leaves focus where it is.
                Select Case focusControls
                    Case FocusControl.Amount
                        txtPricePerUnit.Focus()
                    Case FocusControl.Price
                        txtDiscount.Focus()
                    Case FocusControl.Discount
                        ddlDiscount.Focus()
                    Case FocusControl.isDiscount
                        ddlVAT.Focus()
                    Case FocusControl.VAT
                        ' After a VAT change, focus goes to the save button only when Action is 2
                        ' or 3. A missing Action or any other value sets no focus here.
                        If Not Request.QueryString("Action") Is Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select
            End If
        Else
            ' The load failed: resultText holds the load error, which is shown before
            ' CheckDocument reuses and overwrites that variable.
            msgResponse.Text = resultText

            Dim showDoc As Boolean
            CheckDocument(staffID, resultText, showDoc, docData)
            DisableButton(docData)
            ShowReport(docData, FocusControl.Initail)
        End If
    End Sub
    ''' <summary>
    ''' Adds one detail line to the document named in the query string. It returns False if either
    ''' the reload or the add fails, and resultText carries the message from whichever step failed.
    ''' </summary>
    Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal price As Decimal _
                                                               , ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean

        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) = True Then
            If objInv.AddDocDetailForRODocument(docData, materialId, Amount, UnitId, price, discountAmount, discountPercent, vatType, resultText) = False Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same flow as AddMaterialInDocDetial, but replaces the existing line at position indexList in
    ''' the loaded document's details.
    ''' </summary>
    Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal price As Decimal _
                                                               , ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean

        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) = True Then
            If objInv.UpdateDocDetailForRODocument(docData, indexList, materialId, Amount, UnitId, price, discountAmount, discountPercent, vatType, resultText) = False Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Deletes the detail rows whose IDs are in docDetailId, after reloading the document. Failure
    ''' at either step returns False.
    ''' </summary>
    Function DeleteMaterialInDocDetail(ByVal docDetailId() As Integer, ByRef resultText As String) As Boolean

        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) = True Then
            If objInv.DeleteDocDetail(docDetailId, docData, resultText) = True Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Always returns a list; the lookup's own return value is ignored. Callers treat an empty list
    ''' as "not found", and resultText may then hold the reason.
    ''' </summary>
    Function SearchMaterialByCodeAndName(ByVal docData As Document_Data, ByVal searchCode As String, ByRef resultText As String) As List(Of ListMaterialDetail_Data)
        Dim materialList As New List(Of ListMaterialDetail_Data)

        Call objInv.Material_GetMaterialByCode(searchCode, docData, materialList, resultText)
        Return materialList
    End Function

    ''' <summary>
    ''' Returns first and last name joined by two spaces, or an empty string when the lookup fails.
    ''' </summary>
    Function StaffInfo(ByVal staffId As Integer) As String
        Dim resultText As String = ""
        Dim staffData As Staff_Data = Nothing
        Dim staffName As String
        staffName = ""

        If Staffs.StaffInfo(objDB, objCnn, staffId, staffData, resultText) = True Then
            staffName = staffData.StaffFirstName & "  " & staffData.StaffLastName

        Else
            staffName = ""
        End If

        Return staffName
    End Function

    ''' <summary>
    ''' Creates a new PO document for the inventory selected in ddlInv. The hidden fields are set
    ''' from docData on both success and failure, so the page always holds whatever IDs docData has
    ''' after the attempt.
    ''' </summary>
    Function CreateNewDocument(ByRef resultText As String) As Boolean
        If objInv.NewPODirectRODocument(DocumentType.PO, ddlInv.SelectedValue, docData, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID

            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function
    ''' <summary>
    ''' Template overload: the new PO is dated today with no time part (Now.Date) and copies the
    ''' template identified by templateID and templateShopID.
    ''' </summary>
    Function CreateNewDocument(ByVal templateID As Integer, ByVal templateShopID As Integer, ByRef resultText As String) As Boolean
        If objInv.NewPODirectRODocumentFromTemplate(DocumentType.PO, ddlInv.SelectedValue, Now.Date, templateID, templateShopID, docData, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID

            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clones the referenced document as a PO stamped with the current date and time, unlike the
    ''' template overload, which uses only the date. Hidden fields are updated either way.
    ''' </summary>
    Function CopyPODocument(ByVal refDocumentID As Integer, ByVal refDocumentShopID As Integer, ByVal refDocumentStatus As Integer, ByRef resultText As String) As Boolean

        If objInv.CloneDocument(refDocumentID, refDocumentShopID, DocumentType.PO, System.DateTime.Now, False, docData, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function
    ''' <summary>
    ''' Saves the header fields of the loaded document. docData must already be loaded, which is why
    ''' callers run LoadNewDocument first.
    ''' </summary>
    Function SaveDocument(ByVal inventoryID As Integer, _
                           ByVal DocumentDate As DateTime, _
                           ByVal vendorID As Integer, _
                           ByVal vendorGroupID As Integer, _
                          ByVal vendorShopID As Integer, _
                          ByVal note As String, _
                          ByVal invoiceNo As String, _
                           ByVal termOfPayment As Integer, _
                           ByVal creditDay As Integer, _
                           ByVal DueDate As DateTime, _
                           ByRef resultText As String) As Boolean

        If objInv.SavePODocumentDataIntoDB(docData, inventoryID, DocumentDate, termOfPayment, creditDay, DueDate, vendorID, vendorGroupID, vendorShopID, note, invoiceNo, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            ' Runs only after a successful save. It sets DocumentHeader to 1 on the row matching
            ' both the document ID and the shop ID, and its own result is not checked.
            objDB.sqlExecute("UPDATE document SET DocumentHeader=1 WHERE documentid=" & docData.DocumentID & " AND shopid=" & docData.DocumentShopID, objCnn)

            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function
    ''' <summary>
    ''' Thin wrapper that returns CancelDocument's result unchanged.
    ''' </summary>
    Function CancelDocment(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
        If objInv.CancelDocument(docData, resultText) = True Then

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Approves the loaded PO under the given staff ID and returns the library result unchanged.
    ''' </summary>
    Function ApproveDocument(ByRef docData As Document_Data, ByVal staffId As Integer, ByRef resultText As String) As Boolean
        If objInv.ApprovePODocumentData(docData, staffId, resultText) = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Looks up the PO this staff member is working on. If the loaded document has status 0, it is
    ''' cancelled and the report is redrawn. The return value reflects only the search, not the
    ''' cancel. foundDocument is set by the search itself.
    ''' </summary>
    Function CheckDocument(ByVal StaffID As Integer, ByRef resultText As String, ByRef foundDocument As Boolean, ByRef docData As Document_Data) As Boolean

        If objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentType.PO, foundDocument, docData, resultText) = True Then
            If docData.DocumentStatus = 0 Then
                objInv.CancelDocument(docData, resultText)
                ShowReport(docData, FocusControl.Initail)
            End If
            ' The hidden fields take docData's IDs whenever the search succeeds, whether or not
            ' anything was cancelled.
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Loads document DocID in shop ShopID into docData; the old IDs are passed to the library
    ''' along with them. On failure the hidden fields revert to the old IDs, which are 0 when
    ''' callers pass 0, and a browser alert shows resultText.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        If objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docData, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = oldDocID
            hdfDocumentShopID.Value = oldShopID
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText & "');", True)
            Return False
        End If
    End Function
    ''' <summary>
    ''' Runs at the end of every request and closes both the local and HQ connections opened for the
    ''' page.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
        objCnnHQ.Close()
    End Sub

    ''' <summary>
    ''' Works only when checkConHQ is True. On success it redirects with Action=1 and the new IDs.
    ''' On failure it shows the error and falls back to the staff member's working document.
    ''' </summary>
    Protected Sub btnCreateDocument_ServerClick(sender As Object, e As EventArgs) Handles btnCreateDocument.ServerClick
        If checkConHQ = True Then
            Dim resultText As String = ""
            Dim showDoc As Boolean
            If CreateNewDocument(resultText) = True Then
                Response.Redirect("PurchaseDocument_New.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            Else
                msgResponse.Text = resultText
                CheckDocument(staffID, resultText, showDoc, docData)
                DisableButton(docData)
                ShowReport(docData, FocusControl.Initail)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves the header. A missing Action or Action=1 is treated as a new document identified by
    ''' the hidden fields. Any other Action uses the document IDs from the query string.
    ''' </summary>
    Protected Sub btnSave_ServerClick(sender As Object, e As EventArgs) Handles btnSave.ServerClick
        If checkConHQ = True Then
            Dim resultText As String = ""
            ' All three due-date dropdowns must have a selection, not -1, before anything is
            ' saved. Otherwise an alert is shown and nothing else runs.
            If RdoDues_DdlDay.SelectedValue = -1 Or RdoDues_DdlMonth.SelectedValue = -1 Or RdoDues_DdlYear.SelectedValue = -1 Then
                Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "StockAlert", "alert('! ตรวจสอบวันที่จัดส่งสินค้าใหม่อีกครั้ง');", True)
            Else
                Dim newDueDate As New DateTime
                Dim newDocumentDate As DateTime
                Try
                    ' The DateTime constructor throws on impossible dates such as day 30 of month
                    ' 2. The catch turns that into an alert, focuses the day dropdown and stops.
                    newDocumentDate = New DateTime(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
                Catch ex As Exception
                    Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "AlertDocDate", "alert('! ตรวจสอบการเลือกวันที่เอกสารใหม่อีกครั้ง');", True)
                    RdoDocs_DdlDay.Focus()
                    Exit Sub
                End Try
                Dim DocID As Integer = 0
                Dim shopID As Integer = 0

                ' The Action=2 redirect after a successful save sends later saves to the Else
                ' branch.
                If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
                    Dim creditDay As Integer
                    ' creditDay stays 0 when txtDay is not numeric.
                    If IsNumeric(txtDay.Text) Then
                        creditDay = CInt(txtDay.Text)
                    End If

                    ' The due date takes its hour and minute from the time dropdowns, with seconds
                    ' fixed at 0. An invalid combination shows an alert and stops before any save.
                    If RdoDues_DdlDay.SelectedValue() > -1 And RdoDues_DdlMonth.SelectedValue() > -1 And RdoDues_DdlYear.SelectedValue() > -1 Then
                        Try
                            newDueDate = New DateTime(RdoDues_DdlYear.SelectedValue, RdoDues_DdlMonth.SelectedValue, RdoDues_DdlDay.SelectedValue, ddlHourFromTime.SelectedValue, ddlMinuteFromTime.SelectedValue, 0)
                        Catch ex As Exception
                            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "StockAlert", "alert('! ตรวจสอบวันที่จัดส่งสินค้าใหม่อีกครั้ง');", True)
                            Exit Sub
                        End Try
                    Else
                        newDueDate = Nothing
                    End If

                    Dim vendorShopID As Integer = 0
                    ' The vendor shop falls back to the selected inventory when the account list
                    ' is empty or its selection is 0. For example, account 0 with inventory 5
                    ' gives vendorShopID 5.
                    If ddlAccountData.Items.Count > 0 Then
                        If ddlAccountData.SelectedValue = 0 Then
                            vendorShopID = ddlInv.SelectedValue
                        Else
                            vendorShopID = ddlAccountData.SelectedValue
                        End If
                    Else
                        vendorShopID = ddlInv.SelectedValue
                    End If

                    ' Reloads by the hidden-field IDs with no old IDs. If the load fails, only the
                    ' alert from LoadNewDocument is shown.
                    If LoadNewDocument(hdfDocumentShopID.Value, hdfDocumentID.Value, 0, 0, resultText) = True Then
                        Dim noteText As String = ""
                        Dim invoiceText As String = ""

                        ' Every ' and = character is removed from the note and invoice number. For
                        ' example, "A'B=C" becomes "ABC".
                        noteText = txtNote.Text.Replace("'", "").Replace("=", "")
                        invoiceText = txtInvoice.Text.Replace("'", "").Replace("=", "")
                        ' In this branch the inventory ID saved is the ddlInv selection. The Else
                        ' branch below passes the query-string shop ID instead.
                        If SaveDocument(ddlInv.SelectedValue, newDocumentDate, ddlVendor.SelectedValue, ddlVendorGroup.SelectedValue, vendorShopID, noteText, invoiceText, _
                                        ddlTermOfPayment.SelectedValue, creditDay, newDueDate, resultText) = False Then
                            msgResponse.Text = resultText
                            Dim showDoc As Boolean
                            CheckDocument(staffID, resultText, showDoc, docData)
                            DisableButton(docData)
                            ShowReport(docData, FocusControl.Initail)
                        Else
                            Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        End If
                    End If
                Else

                    ' A missing DocumentID or DocumentShopID leaves 0, which is then passed to
                    ' LoadNewDocument.
                    If Not Request.QueryString("DocumentID") Is Nothing Then
                        DocID = CInt(Request.QueryString("DocumentID"))
                    End If

                    If Not Request.QueryString("DocumentShopID") Is Nothing Then
                        shopID = CInt(Request.QueryString("DocumentShopID"))
                    End If
                    Dim creditDay As Integer
                    ' The document is loaded before credit days and due date are computed, so a
                    ' failed load skips the save entirely.
                    If LoadNewDocument(shopID, DocID, 0, 0, resultText) = True Then
                        If IsNumeric(txtDay.Text) Then
                            creditDay = CInt(txtDay.Text)
                        End If

                        If RdoDues_DdlDay.SelectedValue() > -1 And RdoDues_DdlMonth.SelectedValue() > -1 And RdoDues_DdlYear.SelectedValue() > -1 Then
                            Try
                                newDueDate = New DateTime(RdoDues_DdlYear.SelectedValue, RdoDues_DdlMonth.SelectedValue, RdoDues_DdlDay.SelectedValue, ddlHourFromTime.SelectedValue, ddlMinuteFromTime.SelectedValue, 0)
                            Catch ex As Exception
                                Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "StockAlert", "alert('! ตรวจสอบวันที่จัดส่งสินค้าใหม่อีกครั้ง');", True)
                                Exit Sub
                            End Try
                        Else
                            newDueDate = Nothing
                        End If
                        Dim vendorShopID As Integer = 0
                        If ddlAccountData.Items.Count > 0 Then
                            If ddlAccountData.SelectedValue = 0 Then
                                vendorShopID = ddlInv.SelectedValue
                            Else
                                vendorShopID = ddlAccountData.SelectedValue
                            End If
                        Else
                            vendorShopID = ddlInv.SelectedValue
                        End If

                        ' shopID from the query string is saved as the inventory ID, and note and
                        ' invoice get the same ' and = stripping as above.
                        If SaveDocument(shopID, newDocumentDate, ddlVendor.SelectedValue, ddlVendorGroup.SelectedValue, vendorShopID, txtNote.Text.Replace("'", "").Replace("=", ""), txtInvoice.Text.Replace("'", "").Replace("=", ""), ddlTermOfPayment.SelectedValue, creditDay, newDueDate, resultText) = False Then
                            msgResponse.Text = resultText
                            Dim showDoc As Boolean
                            CheckDocument(staffID, resultText, showDoc, docData)
                            DisableButton(docData)
                            ShowReport(docData, FocusControl.Initail)
                        Else
                            Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Protected Sub ddlVendorGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlVendorGroup.SelectedIndexChanged
        ' Reloads the vendor list for the chosen group within inventory InvId.
        ShowVendor(ddlVendorGroup.SelectedValue, InvId)
    End Sub

    Protected Sub ddlVendor_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlVendor.SelectedIndexChanged
        ShowVendorInfo(ddlVendor.SelectedValue)
    End Sub

    ''' <summary>
    ''' Opens the document search page in a new browser window through a startup script, passing the
    ''' current IDs and pms_url. DocumentTypeID is fixed at 1.
    ''' </summary>
    Protected Sub btnSeachDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSeachDocument.ServerClick
        If checkConHQ = True Then
            Dim WinOpen As String = ""
            WinOpen = "window.open('SearchDocument.aspx?RequestFormID=PurchaseDocument_New&DocumentTypeID=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','width=800,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1')"
            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", WinOpen, True)
        End If
    End Sub

    Protected Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCode.TextChanged
        ' A code change goes to InitailMaterialInControl. The other field handlers go to
        ' SetMaterialInControl.
        InitailMaterialInControl(FocusControl.Code)
    End Sub

    Protected Sub txtAmount_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAmount.TextChanged
        ' updateRows is False, so SetMaterialInControl reads txtCode itself; the code argument has
        ' no effect here.
        SetMaterialInControl(FocusControl.Amount, txtCode.Text, False)
    End Sub

    Protected Sub txtPricePerUnit_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtPricePerUnit.TextChanged
        SetMaterialInControl(FocusControl.Price, txtCode.Text, False)
    End Sub

    Protected Sub txtDiscount_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDiscount.TextChanged
        SetMaterialInControl(FocusControl.Discount, txtCode.Text, False)
    End Sub

    Protected Sub ddlDiscount_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlDiscount.SelectedIndexChanged
        SetMaterialInControl(FocusControl.isDiscount, txtCode.Text, False)
    End Sub

    Protected Sub ddlVAT_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlVAT.SelectedIndexChanged
        SetMaterialInControl(FocusControl.VAT, txtCode.Text, False)
    End Sub

    Protected Sub ddlUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlUnit.SelectedIndexChanged
        ' A unit change recalculates the row like the other fields, and focus then moves to the
        ' discount box.
        SetMaterialInControl(FocusControl.Unit, txtCode.Text, False)
    End Sub
End Class
