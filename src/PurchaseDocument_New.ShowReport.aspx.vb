' Renders a purchase document onto the page: header fields such as status, shop, dates, vendor and
' payment terms, the detail lines as HTML table rows, the totals, an audit footer, and a one-line
' editor for adding or changing a detail line. Query-string values (vendorGroupID, vendorID,
' creditterm, creditday) take precedence over the document's stored values. Action, ModeEdit,
' DocDetailID and selMaterial decide which buttons show and which line, if any, is loaded into the
' editor. Lines before the edited one are written to tr1 and lines after it to tr2, while the
' edited line fills the editor controls instead. actionBy names the control that caused the
' postback: it decides whether the editor's figures come from the stored line or from posted
' input, and which control gets focus next.
Imports System.Text
Imports Constants
Imports pms_supportFunction
Imports pPurchaseModel
Imports PurchaseModel
Imports POSMasterModule
Imports POSSaleModule
Imports POSInventoryModule
Imports POSInventoryPOROModule

#Region "Pages"

Partial Class Inventory_PurchaseDocument_New
    Inherits System.Web.UI.Page

#Region "ShowReport"
    ''' <summary>
    ''' Fills every display control from objDocData. The supplier-code lookups, the edit-row
    ''' visibility and the material searches read the page field docData rather than the argument.
    ''' Output goes to tr1, tr2 and ft as raw HTML strings, and to the editor controls.
    ''' </summary>
    Public Sub ShowReport(ByVal objDocData As Document_Data, ByVal actionBy As FocusControl)
        ' Stays 0 until the edited line is met and then becomes -1. From that point every later
        ' line is written to strMaterial1 instead of strMaterial.
        Dim CountRows As Integer = 0
        ' DocDetailID of the line to load into the editor. It stays 0 unless the query string sets
        ' it, and it is -1 on the first load after a new material was picked.
        Dim key As Integer = 0
        Dim isEdit As Boolean = False
        ' Stripe toggle shared by both row builders, so the row1/row0 alternation continues across
        ' the edited line, which does not flip it.
        Dim idx As Integer = 0
        Dim resultText As String = ""
        Dim MaterialCode As String = ""
        Dim UnitData As Integer = 0
        Dim Amount As Decimal = 0
        Dim Discount As Decimal = 0
        Dim Price As Decimal = 0
        Dim Total As Decimal = 0
        Dim VAT As Integer = 0
        ' Passed to CalculateMaterialTotalPrice as the discount-type flag for the editor total.
        Dim DiscountType As Boolean = False

        Dim CanEditOnlyAmount As Integer

        ' Discount type value 2 is a percent discount and 1 is an amount discount. This reads the
        ' posted choice before ddlDiscount is reset to 1 further down, so the editor total below
        ' uses what the user selected; the first load of an edited line takes its stored type.
        If ddlDiscount.SelectedValue = 2 Then
            DiscountType = True
        End If

        ' Both flags stay 0 for a negative status, so template restrictions apply only to a
        ' document with status 0 or above.
        Dim canAddDocDetailOnlyFromTemplate As Integer = 0
        Dim isLockAddDocDetail As Integer = 0

        If objDocData.DocumentStatus >= 0 Then
            canAddDocDetailOnlyFromTemplate = objDocData.DocumentTypeProperty.NewDocumentOnlyFromTemplate
            isLockAddDocDetail = objDocData.TemplateLockProperty.LockAddNewDocDetail
        End If

        ' A status of -1 shows a dash. Any other status is matched against the list for langID,
        ' and when nothing matches, the label keeps its previous text.
        If objDocData.DocumentStatus = -1 Then
            lbDocumentStatus.Text = "-"
        Else
            Dim strstatus As List(Of ClsWebInventory.ListItem_Data)
            strstatus = ClsWebInventory.Documents.Status(langID)
            If strstatus.Count > 0 Then
                For tmp As Integer = 0 To strstatus.Count - 1
                    If strstatus(tmp).Value = objDocData.DocumentStatus Then
                        lbDocumentStatus.Text = strstatus(tmp).Text
                        Exit For
                    End If
                Next
            End If
        End If

        If objDocData.DocumentStatus > 0 Then 'if not new Document ( show shop and day name)
            '''shop info'''
            ShopInfo(objDocData.DocumentShopID)
            ''' date '''
            ShowYear(objDocData.DocumentDate.Year)
            ShowMonth(objDocData.DocumentDate.Month)
            ShowDay(objDocData.DocumentDate.Day)

            ' Only a status above 0 shows shop and date details and sets the account list. For 0
            ' or -1, the Else branch selects the shop alone.
            ddlInv.SelectedValue = objDocData.DocumentShopID

            ' A vendorGroupID in the query string overrides the document's VendorGroupShopID as
            ' the account selection.
            If Request.QueryString("vendorGroupID") IsNot Nothing Then
                ddlAccountData.SelectedValue = Request.QueryString("vendorGroupID")
            Else
                ddlAccountData.SelectedValue = objDocData.VendorGroupShopID
            End If

        Else
            ddlInv.SelectedValue = objDocData.DocumentShopID
        End If

        ' Query-string vendor values win over the stored ones. Here creditterm is applied as a
        ' list index, and credit day is copied as text.
        If Request.QueryString("vendorGroupID") IsNot Nothing Then
            ddlVendorGroup.SelectedValue = Request.QueryString("vendorGroupID")
            ShowVendor(Request.QueryString("vendorGroupID"), InvId)
            ddlVendor.SelectedValue = Request.QueryString("vendorID")
            ShowVendorInfo(Request.QueryString("vendorID"))

            ddlTermOfPayment.SelectedIndex = Request.QueryString("creditterm")
            txtDay.Text = Request.QueryString("creditday")
        Else
            ' Without query values, group and vendor are set only when the stored group ID is
            ' positive, while payment term and credit day are always copied from the document.
            If objDocData.VendorGroupID > 0 Then
                ddlVendorGroup.SelectedValue = objDocData.VendorGroupID
                ShowVendor(objDocData.VendorGroupID, InvId)
                ddlVendor.SelectedValue = objDocData.VendorID
            End If

            ddlTermOfPayment.SelectedIndex = objDocData.TermOfPayment
            txtDay.Text = objDocData.CreditDay
        End If


        lbDocumentName.Text = objDocData.DocumentTypeName
        lbDocumentNumber.Text = objDocData.DocumentNumber

        ' New Date is DateTime.MinValue, so an unset document date shows today's day, month and
        ' year.
        If objDocData.DocumentDate = New Date Then
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = objDocData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = objDocData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = objDocData.DocumentDate.Year
        End If

        txtInvoice.Text = objDocData.DocumentRefNumber
        txtNote.Text = objDocData.DocumentNote

        ' An unset due date selects -1 in the day, month and year lists and 00:00 for the time.
        If objDocData.DueDate = New Date Then
            RdoDues_DdlDay.SelectedValue = -1
            RdoDues_DdlMonth.SelectedValue = -1
            RdoDues_DdlYear.SelectedValue = -1
            ddlHourFromTime.SelectedValue = 0
            ddlMinuteFromTime.SelectedValue = 0
        Else
            RdoDues_DdlDay.SelectedValue = objDocData.DueDate.Day
            RdoDues_DdlMonth.SelectedValue = objDocData.DueDate.Month
            RdoDues_DdlYear.SelectedValue = objDocData.DueDate.Year
            ddlHourFromTime.SelectedValue = objDocData.DueDate.Hour
            ddlMinuteFromTime.SelectedValue = objDocData.DueDate.Minute
        End If

        ' Action 3, which the line links below use, hides Delete and shows Cancel. Action 2 and
        ' any other value show Delete and hide Cancel. Save is visible in all cases, and without
        ' Action no visibility is touched.
        If Request.QueryString("Action") IsNot Nothing Then
            If Request.QueryString("Action") = 2 Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            ElseIf Request.QueryString("Action") = 3 Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = False
                btnCancelMaterial.Visible = True
            Else
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            End If
        End If

        ' ***** start ,Set textbox only amount ***** '
        If objDocData.DocumentStatus >= 0 Then
            CanEditOnlyAmount = objDocData.DocumentTypeProperty.CanEditDocDetailOnlyAmount
        Else
            CanEditOnlyAmount = 0
        End If
        ' A value of 1 locks price, discount and discount type so only the quantity can change.
        ' The controls are not re-enabled here for other values.
        If CanEditOnlyAmount = 1 Then
            txtPricePerUnit.Enabled = False
            txtDiscount.Enabled = False
            ddlDiscount.Enabled = False
        End If
        ' ***** end ***** '

        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"
        ''' material '''
        Dim strMaterial As New StringBuilder
        Dim strMaterial1 As New StringBuilder
        Dim strMaterialFooter As New StringBuilder

        ' Added to rows whose Amount is zero or below. Those rows stay in the markup, keep their
        ' number and stripe, but are not displayed.
        Dim strHidden As String = "style=""display:none;"""

        ' Delete is usable only when the document has at least one line.
        If objDocData.DocDetailList.Count > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If

        If objDocData.DocDetailList.Count > 0 Then

            Dim MaterialData As New DataTable

            Dim filter As String = ""
            Try
                ' If the query throws, the error is ignored and MaterialData remains the empty
                ' table created above.
                MaterialData = objDB.List("SELECT * FROM mappingsuppliermaterialcode", objCnn)
            Catch ex As Exception

            End Try

            ' With selMaterial, the first load sets key to -1 so no stored line is loaded, and
            ' later postbacks reload the edited line only when ModeEdit is present. Without
            ' selMaterial, ModeEdit alone decides. DocDetailID is converted to Integer implicitly.
            If Request.QueryString("selMaterial") IsNot Nothing Then
                Select Case actionBy
                    Case FocusControl.Initail
                        key = -1
                    Case Else
                        If (Request.QueryString("ModeEdit") IsNot Nothing) Then
                            key = Request.QueryString("DocDetailID")
                        End If
                End Select
            ElseIf (Request.QueryString("ModeEdit") IsNot Nothing) Then
                key = Request.QueryString("DocDetailID")
            End If

            ' One-based position shown in the first column. It also increments for the edited
            ' line, which is not rendered, so with three lines and the second being edited the
            ' table shows 1 and 3.
            Dim num As Integer = 1

            ' Defaults the editor to an amount discount. It changes below only if the edited line
            ' carries a percent discount.
            ddlDiscount.SelectedValue = 1

            For i As Integer = 0 To objDocData.DocDetailList.Count - 1

                ' The matching line fills the editor variables instead of producing a table row.
                If key = objDocData.DocDetailList.Item(i).DocDetailID Then
                    isEdit = True
                    MaterialCode = objDocData.DocDetailList.Item(i).MaterialCode
                    UnitData = objDocData.DocDetailList.Item(i).UnitID
                    VAT = objDocData.DocDetailList.Item(i).MaterialVATType
                    Amount = objDocData.DocDetailList.Item(i).Amount
                    Price = objDocData.DocDetailList.Item(i).PricePerUnit
                    ' An amount discount takes precedence: a line with both DiscountAmount and
                    ' DiscountPercent above 0 is shown as an amount discount. With neither above
                    ' 0, Discount stays 0 and the type stays 1.
                    If objDocData.DocDetailList.Item(i).DiscountAmount > 0 Then
                        Discount = objDocData.DocDetailList.Item(i).DiscountAmount
                        ddlDiscount.SelectedValue = 1
                    ElseIf objDocData.DocDetailList.Item(i).DiscountPercent > 0 Then
                        Discount = objDocData.DocDetailList.Item(i).DiscountPercent
                        ddlDiscount.SelectedValue = 2
                    End If

                    Total = objDocData.DocDetailList.Item(i).MaterialNetPrice

                    ' From here on, every remaining line is sent to strMaterial1, which becomes
                    ' tr2.
                    CountRows = -1

                    ' Stores the list position of the edited line, not its DocDetailID.
                    hdfIndexList.Value = i

                    ' The material code is quoted into a DataTable.Select expression. The first
                    ' matching row's SupplierMaterialCode is shown, or an empty label when no row
                    ' matches.
                    filter = "materialcode='" + docData.DocDetailList.Item(i).MaterialCode + "'"
                    Dim foundRows As DataRow() = MaterialData.Select(filter)

                    If foundRows.GetUpperBound(0) >= 0 Then
                        lbMaterialSupplier.Text = Server.HtmlEncode(Convert.ToString(foundRows(0)("SupplierMaterialCode")))
                    Else
                        lbMaterialSupplier.Text = ""
                    End If


                Else
                    If CountRows > -1 Then

                        ' idx 0 writes row1 and sets 1, and idx 1 writes row0 and resets to 0, so
                        ' the first rendered line is always row1.
                        If idx = 0 Then
                            If objDocData.DocDetailList.Item(i).Amount <= 0 Then
                                strMaterial.Append("<tr class=""row1"" " & strHidden & ">")
                            Else
                                strMaterial.Append("<tr class=""row1"">")
                            End If
                            idx = 1
                        Else
                            If objDocData.DocDetailList.Item(i).Amount <= 0 Then
                                strMaterial.Append("<tr class=""row0"" " & strHidden & ">")
                            Else
                                strMaterial.Append("<tr class=""row0"">")
                            End If
                            idx = 0
                        End If

                        strMaterial.Append("<td style=""text-align:center;"">" & num & "</td>")

                        ' Checkboxes carrying DocDetailIDs under the form name chk, and edit
                        ' links, appear only when status is 1 and lines may be added outside
                        ' templates. Otherwise an empty cell keeps the column count.
                        If objDocData.DocumentStatus = 1 And canAddDocDetailOnlyFromTemplate = 0 Then
                            strMaterial.Append("<td style=""text-align:center;"">" _
                            & "<input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & objDocData.DocDetailList.Item(i).DocDetailID & """>" _
                            & "</td>")
                            ' The link reloads this page with Action=3, ModeEdit=1 and the line's
                            ' DocDetailID, which is how key gets set on the next request.
                            strMaterial.Append("<td style=""text-align:left;""><a href=""PurchaseDocument_New.aspx?Action=3&ModeEdit=1&DocDetailID=" & objDocData.DocDetailList.Item(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & Server.HtmlEncode(objDocData.DocDetailList.Item(i).MaterialCode) & "</a></td>")
                        Else
                            strMaterial.Append("<td style=""text-align:center;""></td>")
                            strMaterial.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(objDocData.DocDetailList.Item(i).MaterialCode) & "</td>")

                        End If

                        ' This optional column is the reason the summary cells span 10 instead of
                        ' 9 further down.
                        If bolDisplaySupplierMaterialCode Then 'Show Supplier Material Code
                            filter = "materialcode='" + docData.DocDetailList.Item(i).MaterialCode + "'"
                            Dim foundRows As DataRow() = MaterialData.Select(filter)

                            If foundRows.GetUpperBound(0) >= 0 Then
                                strMaterial.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(Convert.ToString(foundRows(0)("SupplierMaterialCode"))) & "</td>")
                            Else
                                strMaterial.Append("<td style=""text-align:left;""></td>")

                            End If
                        End If

                        strMaterial.Append(" <td style=""text-align:left;"">" & Server.HtmlEncode(objDocData.DocDetailList.Item(i).MaterialName) & "</td>")
                        strMaterial.Append("<td style=""text-align:center;"">" & objDocData.DocDetailList.Item(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        strMaterial.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(objDocData.DocDetailList.Item(i).UnitName) & "</td>")
                        strMaterial.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList.Item(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        strMaterial.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList.Item(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")

                        ' VAT type 0 shows N, 1 shows E and 2 shows V. Any other value writes no
                        ' cell, leaving that row one column short.
                        Select Case objDocData.DocDetailList.Item(i).MaterialVATType
                            Case 0
                                strMaterial.Append("<td style=""text-align:center;"">N</td>")
                            Case 1
                                strMaterial.Append("<td style=""text-align:center;"">E</td>")

                            Case 2
                                strMaterial.Append("<td style=""text-align:center;"">V</td>")
                        End Select

                        ' Only type 2 adds MaterialVAT to the shown total, so net 100.00 with VAT
                        ' 7.00 shows 107.00, while types 0 and 1 show the net price alone.
                        If objDocData.DocDetailList.Item(i).MaterialVATType = 2 Then
                            strMaterial.Append("<td style=""text-align:right;"">" & (objDocData.DocDetailList.Item(i).MaterialVAT + objDocData.DocDetailList.Item(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            strMaterial.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList.Item(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If

                        ' Empty last cell completes the row's column set.
                        strMaterial.Append("<td>")
                        strMaterial.Append("</td>")
                        strMaterial.Append("</tr>")

                    Else
                        ' Same row markup as above, written to strMaterial1 so these lines land in
                        ' tr2.
                        If idx = 0 Then
                            If objDocData.DocDetailList.Item(i).Amount <= 0 Then
                                strMaterial1.Append("<tr class=""row1"" " & strHidden & ">")
                            Else
                                strMaterial1.Append("<tr class=""row1"">")
                            End If
                            idx = 1
                        Else
                            If objDocData.DocDetailList.Item(i).Amount <= 0 Then
                                strMaterial1.Append("<tr class=""row0"" " & strHidden & ">")
                            Else
                                strMaterial1.Append("<tr class=""row0"">")
                            End If
                            idx = 0
                        End If

                        strMaterial1.Append("<td style=""text-align:center;"">" & num & "</td>")
                        ' Rows after the edited line follow the same rule as the rows before it.
                        If objDocData.DocumentStatus = 1 And canAddDocDetailOnlyFromTemplate = 0 Then
                            strMaterial1.Append("<td style=""text-align:center;"">" _
                            & "<input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & objDocData.DocDetailList.Item(i).DocDetailID & """>" _
                            & "</td>")
                            strMaterial1.Append("<td style=""text-align:left;""><a href=""PurchaseDocument_New.aspx?Action=3&ModeEdit=1&DocDetailID=" & objDocData.DocDetailList.Item(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & Server.HtmlEncode(objDocData.DocDetailList.Item(i).MaterialCode) & "</a></td>")
                        Else
                            strMaterial1.Append("<td style=""text-align:center;""></td>")
                            strMaterial1.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(objDocData.DocDetailList.Item(i).MaterialCode) & "</td>")
                        End If

                        If bolDisplaySupplierMaterialCode Then 'Show Supplier Material Code
                            filter = "materialcode='" + docData.DocDetailList.Item(i).MaterialCode + "'"
                            Dim foundRows As DataRow() = MaterialData.Select(filter)

                            If foundRows.GetUpperBound(0) >= 0 Then
                                strMaterial1.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(Convert.ToString(foundRows(0)("SupplierMaterialCode"))) & "</td>")
                            Else
                                strMaterial1.Append("<td style=""text-align:left;""></td>")
                            End If
                        End If

                        strMaterial1.Append(" <td style=""text-align:left;"">" & Server.HtmlEncode(objDocData.DocDetailList.Item(i).MaterialName) & "</td>")
                        strMaterial1.Append("<td style=""text-align:center;"">" & objDocData.DocDetailList.Item(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        strMaterial1.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(objDocData.DocDetailList.Item(i).UnitName) & "</td>")
                        strMaterial1.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList.Item(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        strMaterial1.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList.Item(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")

                        ' Same VAT letter mapping as the rows before the edited line.
                        Select Case objDocData.DocDetailList.Item(i).MaterialVATType
                            Case 0
                                strMaterial1.Append("<td style=""text-align:center;"">N</td>")
                            Case 1
                                strMaterial1.Append("<td style=""text-align:center;"">E</td>")

                            Case 2
                                strMaterial1.Append("<td style=""text-align:center;"">V</td>")
                        End Select


                        ' Same VAT-inclusive rule as above: only type 2 adds MaterialVAT to the
                        ' net price.
                        If objDocData.DocDetailList.Item(i).MaterialVATType = 2 Then
                            strMaterial1.Append("<td style=""text-align:right;"">" & (objDocData.DocDetailList.Item(i).MaterialVAT + objDocData.DocDetailList.Item(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            strMaterial1.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList.Item(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If

                        strMaterial1.Append("<td>")
                        strMaterial1.Append("</td>")
                        strMaterial1.Append("</tr>")
                    End If


                End If
                num += 1
            Next

        End If

        ' Totals are filled only for a status of 1 or above. Otherwise the labels keep their
        ' existing text.
        If objDocData.DocumentStatus >= 1 Then
            lbSubTotal.Text = objDocData.DocSummary.SubTotal.ToString(formatObject.CurrencyFormat, InvC)
            lbDiscount.Text = objDocData.DocSummary.Discount.ToString(formatObject.CurrencyFormat, InvC)
            lbNetPrice.Text = objDocData.DocSummary.NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            lbTotalVAT.Text = objDocData.DocSummary.TotalVAT.ToString(formatObject.CurrencyFormat, InvC)

            ' Net price and VAT are converted back from their formatted text, so the grand total
            ' adds the two values as displayed, e.g. 100.00 and 7.00 give 107.00.
            Dim _netPrice As Decimal = objDocData.DocSummary.NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            Dim _totalVAT As Decimal = objDocData.DocSummary.TotalVAT.ToString(formatObject.CurrencyFormat, InvC)

            Dim _grandTotal As Decimal = _netPrice + _totalVAT
            lbGrandTotal.Text = _grandTotal.ToString(formatObject.CurrencyFormat, InvC)

            ' The label cells span one column more when the supplier-code column is present.
            If bolDisplaySupplierMaterialCode Then
                tdSubtotal.ColSpan = 10
                tdDiscount.ColSpan = 10
                tdNetprice.ColSpan = 10
                tdTotalVAT.ColSpan = 10
                tdGrandTotal.ColSpan = 10
            Else
                tdSubtotal.ColSpan = 9
                tdDiscount.ColSpan = 9
                tdNetprice.ColSpan = 9
                tdTotalVAT.ColSpan = 9
                tdGrandTotal.ColSpan = 9
            End If
        End If

        ' The footer always spans 12 columns, whichever optional column is shown.
        strMaterialFooter.Append("<tfoot>")
        strMaterialFooter.Append("<tr style=""height:25px;"">")
        strMaterialFooter.Append("<td colspan=""12"">")
        strMaterialFooter.Append("<div class=""pagination"">")
        ' Each audit entry appears only for a positive staff ID, and the StaffInfo text is
        ' inserted as returned.
        If objDocData.InsertStaffID > 0 Then
            strMaterialFooter.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(objDocData.InsertStaffID) & "</span> &nbsp;&nbsp;")
        End If

        If objDocData.UpdateStaffID > 0 Then
            strMaterialFooter.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(objDocData.UpdateStaffID) & "</span> &nbsp;&nbsp;")
        End If

        If objDocData.ApproveDocStaffID > 0 Then
            strMaterialFooter.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(objDocData.ApproveDocStaffID) & "</span> &nbsp;&nbsp;")
        End If

        If objDocData.CancelStaffID > 0 Then
            strMaterialFooter.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(objDocData.CancelStaffID) & "</span> &nbsp;&nbsp;")
        End If

        strMaterialFooter.Append("</div>")
        strMaterialFooter.Append("</td>")
        strMaterialFooter.Append("</tr>")
        strMaterialFooter.Append("</tfoot>")


        ' The edit row shows under the same condition as the per-line checkboxes and links,
        ' checked here on docData.
        If docData.DocumentStatus = 1 And canAddDocDetailOnlyFromTemplate = 0 Then
            trEdit.Style.Add("display", "")
        Else
            trEdit.Style.Add("display", "none")
        End If

        ' tr1 holds lines before the edited one, tr2 holds lines after it, and ft holds the audit
        ' footer.
        tr1.Text = strMaterial.ToString
        tr2.Text = strMaterial1.ToString
        ft.Text = strMaterialFooter.ToString

        ' The edited line's material is looked up by code. If nothing is found, the editor
        ' controls keep their previous values, but focus still moves below.
        If isEdit Then
            Dim data As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(docData, MaterialCode, resultText)
            If data.Count > 0 Then
                btnSaveMaterial.Disabled = False
                ' A change in the editor keeps what was typed or chosen, a blank or non-numeric box
                ' counting as 0; the first load shows the line's stored figures and discount type.
                If actionBy <> FocusControl.Initail Then
                    Amount = If(IsNumeric(txtAmount.Text), CDec(txtAmount.Text), 0D) : Discount = If(IsNumeric(txtDiscount.Text), CDec(txtDiscount.Text), 0D) : VAT = ddlVAT.SelectedValue : UnitData = ddlUnit.SelectedValue
                    ddlDiscount.SelectedValue = If(DiscountType, 2, 1)
                Else
                    ' On the first load, DiscountType follows the stored line's type chosen in the
                    ' loop, replacing the posted value read at the top.
                    DiscountType = (ddlDiscount.SelectedValue = 2)
                End If
                txtCode.Text = MaterialCode
                txtAmount.Text = Amount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = Server.HtmlEncode(data(0).MaterialName)
                lbMaterialName.ForeColor = Drawing.Color.Black
                txtDiscount.Text = Discount.ToString(formatObject.CurrencyFormat, InvC)
                UnitName(docData, FocusControl.Price, key, data(0).MaterialID, UnitData, Request.QueryString("DocumentShopID"))
                ' txtDiscount is written again after UnitName runs, so its final text uses
                ' MaterialQtyFormat.
                txtDiscount.Text = Discount.ToString(formatObject.MaterialQtyFormat, InvC)
                ddlVAT.SelectedValue = VAT
                ' For Amount, Price, Discount and VAT postbacks, the typed price is used, with a
                ' blank or non-numeric box counting as 0. For the first load, Unit, isDiscount and
                ' any other action, the stored PricePerUnit is written back to the box
                ' unformatted.
                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.VAT
                        Price = If(IsNumeric(txtPricePerUnit.Text), CDec(txtPricePerUnit.Text), 0D)
                        Total = objInv.CalculateMaterialTotalPrice(Amount, Price, Discount, DiscountType, VAT)
                    Case Else
                        txtPricePerUnit.Text = Price
                        Total = objInv.CalculateMaterialTotalPrice(Amount, Price, Discount, DiscountType, VAT)
                End Select
                lbTotal.Text = Total.ToString(formatObject.CurrencyFormat, InvC)
            End If

            ' Focus advances one step along the editor: Amount to price, Price and Unit to
            ' discount, Discount to discount type, isDiscount to VAT, and VAT to Save only when
            ' Action is 2 or 3.
            Select Case actionBy
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    If Request.QueryString("Action") IsNot Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If
                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select

        ElseIf Request.QueryString("selMaterial") IsNot Nothing And actionBy = FocusControl.Initail Then

            ' A material just picked, on the first load: it is looked up by the MaterialCode query
            ' value, and the quantity defaults to its AddAmount, the discount to 0 and the VAT
            ' type to its tax type.
            Dim data As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(docData, Request.QueryString("MaterialCode"), resultText)
            If data.Count > 0 Then
                btnSaveMaterial.Disabled = False
                txtCode.Text = Request.QueryString("MaterialCode")
                lbMaterialName.Text = Server.HtmlEncode(data(0).MaterialName)
                lbMaterialName.ForeColor = Drawing.Color.Black
                txtAmount.Text = data(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                txtAmount.Focus()
                txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                ddlVAT.SelectedValue = data(0).MaterialTaxType
                ' The boxes are read back after UnitName runs, so the total uses the price text
                ' present after that call.
                UnitName(docData, FocusControl.Code, key, data(0).MaterialID, -1, Request.QueryString("DocumentShopID"))

                ' A non-numeric box leaves its variable at 0.
                If IsNumeric(txtAmount.Text) Then
                    Amount = txtAmount.Text
                End If
                If IsNumeric(txtPricePerUnit.Text) Then
                    Price = txtPricePerUnit.Text
                End If
                If IsNumeric(txtDiscount.Text) Then
                    Discount = txtDiscount.Text
                End If

                ' DiscountType here is the posted discount type read at the top of the method.
                Total = objInv.CalculateMaterialTotalPrice(Amount, Price, Discount, DiscountType, ddlVAT.SelectedValue)
                lbTotal.Text = Total.ToString(formatObject.CurrencyFormat, InvC)
            Else
                ' For an unknown code, Save is disabled, the name shows No Data in red, the
                ' figures reset to zero, and UnitName is called with no material and unit -1.
                btnSaveMaterial.Disabled = True
                lbMaterialName.Text = "No Data"
                lbMaterialName.ForeColor = Drawing.Color.Red
                txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                txtCode.Focus()
                txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                UnitName(docData, FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                lbTotal.Text = ""
                txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

            End If

        ElseIf isEdit = False Then

            ' No line is loaded into the editor, so only focus advances, following the same order
            ' as in the edit branch.
            Select Case actionBy
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    If Request.QueryString("Action") IsNot Nothing Then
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

    End Sub

#End Region


End Class
#End Region
