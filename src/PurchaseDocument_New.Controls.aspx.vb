' Fills and configures the controls of the purchase document page. These are the document-date and
' due-date dropdowns, the inventory, company, vendor group, vendor and unit lists, and the enabled
' or hidden state of the buttons and inputs. Date lists come from DropDownListDate using the
' page-level langID and year range. Inventory and vendor data come through objInv, or through
' objDB over objCnn, so those must be ready before any of these methods run.
' InitailMaterialInControl ties the rest together: it loads the document from the query string and
' calls DisableButton for its status. It then either shows the report or looks up the material
' code, calls UnitName to pick a unit and price, and computes the line total.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ClsWebInventory
Imports POSInventoryPOROModule
Imports POSMySQL.POSControl
Imports System.Configuration.ConfigurationManager
Imports pRoMiSeLanguage.Language
Imports pRoMiSeProgramProperty.Properties

Partial Class Inventory_PurchaseDocument_New
    Inherits System.Web.UI.Page

#Region "Control"

    ''' <summary>
    ''' Rebuilds the document-year list. With selYear 0 every year from DropDownListDate.Year is
    ''' listed. Any other selYear adds only the entry whose Value equals it and stops, so the list
    ''' holds one fixed choice; if nothing matches, the list ends empty.
    ''' </summary>
    Public Sub ShowYear(ByVal selYear As Integer)
        RdoDocs_DdlYear.Items.Clear()

        Dim yearList As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)

        If yearList.Count > 0 Then
            Dim i As Integer
            Dim listItem As ListItem
            If selYear = 0 Then
                For i = 0 To yearList.Count - 1
                    listItem = New ListItem
                    listItem.Text = yearList.Item(i).Text
                    listItem.Value = yearList.Item(i).Value
                    RdoDocs_DdlYear.Items.Add(listItem)
                Next
            Else
                For i = 0 To yearList.Count - 1
                    If selYear = yearList.Item(i).Value Then
                        listItem = New ListItem
                        listItem.Text = yearList.Item(i).Text
                        listItem.Value = yearList.Item(i).Value
                        RdoDocs_DdlYear.Items.Add(listItem)
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike ShowYear, the due-year list is never narrowed to one entry, and no item is selected
    ''' here.
    ''' </summary>
    Public Sub ShowDueYear()
        RdoDues_DdlYear.Items.Clear()

        Dim yearList As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)

        If yearList.Count > 0 Then
            Dim i As Integer
            Dim listItem As ListItem

            For i = 0 To yearList.Count - 1
                listItem = New ListItem
                listItem.Text = yearList.Item(i).Text
                listItem.Value = yearList.Item(i).Value
                RdoDues_DdlYear.Items.Add(listItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same rule as ShowYear: selMonth 0 lists all months, any other value lists just the matching
    ''' month, or nothing if none matches.
    ''' </summary>
    Public Sub ShowMonth(ByVal selMonth As Integer)
        RdoDocs_DdlMonth.Items.Clear()

        Dim monthList As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Month(langID)

        If monthList.Count > 0 Then
            Dim i As Integer
            Dim listItem As ListItem
            If selMonth = 0 Then
                For i = 0 To monthList.Count - 1
                    listItem = New ListItem
                    listItem.Text = monthList.Item(i).Text
                    listItem.Value = monthList.Item(i).Value
                    RdoDocs_DdlMonth.Items.Add(listItem)
                Next
            Else
                For i = 0 To monthList.Count - 1
                    If selMonth = monthList.Item(i).Value Then
                        listItem = New ListItem
                        listItem.Text = monthList.Item(i).Text
                        listItem.Value = monthList.Item(i).Value
                        RdoDocs_DdlMonth.Items.Add(listItem)
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Always lists every month for the due date; choosing one is left to the caller.
    ''' </summary>
    Public Sub ShowDueMonth()
        RdoDues_DdlMonth.Items.Clear()

        Dim monthList As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Month(langID)

        If monthList.Count > 0 Then
            Dim i As Integer
            Dim listItem As ListItem

            For i = 0 To monthList.Count - 1
                listItem = New ListItem
                listItem.Text = monthList.Item(i).Text
                listItem.Value = monthList.Item(i).Value
                RdoDues_DdlMonth.Items.Add(listItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same rule as ShowYear applied to days: selDay 0 lists all, otherwise only the matching day.
    ''' </summary>
    Public Sub ShowDay(ByVal selDay As Integer)
        RdoDocs_DdlDay.Items.Clear()

        Dim dayList As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Day(langID)

        If dayList.Count > 0 Then
            Dim i As Integer
            Dim listItem As ListItem
            If selDay = 0 Then
                For i = 0 To dayList.Count - 1
                    listItem = New ListItem
                    listItem.Text = dayList.Item(i).Text
                    listItem.Value = dayList.Item(i).Value
                    RdoDocs_DdlDay.Items.Add(listItem)
                Next
            Else
                For i = 0 To dayList.Count - 1
                    If selDay = dayList.Item(i).Value Then
                        listItem = New ListItem
                        listItem.Text = dayList.Item(i).Text
                        listItem.Value = dayList.Item(i).Value
                        RdoDocs_DdlDay.Items.Add(listItem)
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Always lists every day for the due date, with no filtering by a selected value.
    ''' </summary>
    Public Sub ShowDueDay()
        RdoDues_DdlDay.Items.Clear()

        Dim dayList As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Day(langID)

        If dayList.Count > 0 Then
            Dim i As Integer
            Dim listItem As ListItem

            For i = 0 To dayList.Count - 1
                listItem = New ListItem
                listItem.Text = dayList.Item(i).Text
                listItem.Value = dayList.Item(i).Value
                RdoDues_DdlDay.Items.Add(listItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' First asks objInv for the inventories open to staffRoleID and lists them as InventoryName
    ''' with InventoryID as value. Only when that returns nothing does it fall back to
    ''' GetInventoryView for InvId and staffRoleID, listing ProductLevelName with ProductLevelID.
    ''' </summary>
    Public Sub ShopInfo(ByVal selShop As Integer)
        Dim shopData As List(Of ClsWebInventory.Shop_Data)
        Dim InvData As New List(Of POSInventoryPOROModule.ListInventory_Data)
        Dim errmess As String = ""
        objInv.ListInventoryName(staffRoleID, 1, InvData, errmess)
        If InvData.Count > 0 Then
            ddlInv.Items.Clear()
            Dim i As Integer
            ' The list was cleared just above, so this check passes. Each Insert at index i puts
            ' the new item at position i, which is why Items.Item(i) is the item whose value is
            ' set next.
            If ddlInv.Items.Count = 0 Then
                For i = 0 To InvData.Count - 1
                    ddlInv.Items.Insert(i, InvData.Item(i).InventoryName)
                    ddlInv.Items.Item(i).Value = InvData.Item(i).InventoryID
                Next
            End If
        Else
            shopData = ClsWebInventory.Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
            ddlInv.Items.Clear()
            Dim i As Integer
            If ddlInv.Items.Count = 0 Then
                For i = 0 To shopData.Count - 1
                    ddlInv.Items.Insert(i, shopData.Item(i).ProductLevelName)
                    ddlInv.Items.Item(i).Value = shopData.Item(i).ProductLevelID
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lists every companyprofile row in ddlAccountData. A null CompanyName becomes empty text but
    ''' the row still keeps its CompanyID as the value.
    ''' </summary>
    Public Sub CompanyProfile()
        Dim companyInfoDT As System.Data.DataTable
        companyInfoDT = objDB.List("SELECT * FROM companyprofile", objCnn)
        ddlAccountData.Items.Clear()
        If companyInfoDT.Rows.Count > 0 Then
            Dim i As Integer
            For i = 0 To companyInfoDT.Rows.Count - 1
                If Not IsDBNull(companyInfoDT.Rows(i)("CompanyName")) Then
                    ddlAccountData.Items.Insert(i, companyInfoDT.Rows(i)("CompanyName"))
                Else
                    ddlAccountData.Items.Insert(i, "")
                End If
                ' Index i is the item just inserted, so the value pairs with the right company
                ' name.
                ddlAccountData.Items(i).Value = companyInfoDT.Rows(i)("CompanyID")
            Next
        End If
        ' Inserted after the loop, so every company item shifts down one place. Value 0 gives
        ' callers a "nothing chosen" marker even when the table is empty.
        ddlAccountData.Items.Insert(0, "Select:")
        ddlAccountData.Items(0).Value = 0
    End Sub

    ''' <summary>
    ''' Appends vendor groups to whatever ddlVendorGroup already holds. If Vendor_ListVendorGroup
    ''' returns False, no group is added.
    ''' </summary>
    Sub ShowVendorGroup()
        Dim item As ListItem
        Dim vendorGroupList As New List(Of POSInventoryPOROModule.ListVendorGroup_Data)
        Dim err As String = ""
        If objInv.Vendor_ListVendorGroup(vendorGroupList, err) Then
            If vendorGroupList.Count > 0 Then
                For i As Integer = 0 To vendorGroupList.Count - 1
                    item = New ListItem()
                    item.Text = vendorGroupList.Item(i).VendorGroupName
                    item.Value = vendorGroupList.Item(i).VendorGroupID
                    ddlVendorGroup.Items.Add(item)
                Next
            End If
        End If
        ' The placeholder goes in at index 0 with value "0" whether or not the lookup succeeded.
        ddlVendorGroup.Items.Insert(0, "-- Select --")
        ddlVendorGroup.Items(0).Value = "0"
    End Sub

    ''' <summary>
    ''' The vendorShop argument is replaced by the shopid of the vendorgroup row for vendorGroupID,
    ''' or by 1 when no row exists. Because it is ByVal, the caller's variable is unchanged. Vendors
    ''' for that group and shop are then listed under a "-- Select --" entry with value "0".
    ''' </summary>
    Sub ShowVendor(ByVal vendorGroupID As Integer, ByVal vendorShop As Integer)
        Dim item As ListItem
        Dim vendorList As New List(Of POSInventoryPOROModule.ListVendorDetail_Data)
        Dim err As String = ""
        ddlVendor.Items.Clear()
        Dim dt As DataTable
        dt = objDB.List("select * from vendorgroup where vendorgroupid=" & vendorGroupID, objCnn)
        If dt.Rows.Count > 0 Then
            vendorShop = dt.Rows(0).Item("shopid")
        Else
            vendorShop = 1
        End If

        If objInv.Vendor_ListVendor(vendorGroupID, vendorShop, vendorList, err) Then
            If vendorList.Count > 0 Then
                For i As Integer = 0 To vendorList.Count - 1
                    item = New ListItem()
                    item.Text = vendorList.Item(i).VendorName
                    item.Value = vendorList.Item(i).VendorID
                    ddlVendor.Items.Add(item)
                Next
            End If
        End If
        ' Added at index 0 even when Vendor_ListVendor fails, so the list is never empty.
        ddlVendor.Items.Insert(0, "-- Select --")
        ddlVendor.Items(0).Value = "0"
    End Sub

    ''' <summary>
    ''' Copies the vendor's term of payment and credit days into ddlTermOfPayment and txtDay. When
    ''' VendorInfo returns False, both controls keep their earlier values.
    ''' </summary>
    Public Sub ShowVendorInfo(ByVal vendorID As Integer)

        Dim err As String = ""
        Dim vendor As New ClsWebInventory.Vendor_Data
        If ClsWebInventory.Vendors.VendorInfo(objDB, objCnn, vendorID, 2, vendor, err) Then
            ddlTermOfPayment.SelectedValue = vendor.VendorTermOfPayment
            txtDay.Text = vendor.VendorCreditDay
        End If
    End Sub

    Public Sub DisableButton(ByVal docData As POSInventoryPOROModule.Document_Data)
        Dim strOpenPopup As String = ""

        ' Each confirm returns false when the user declines, which stops the button's postback.
        btnSave.Attributes("onclick") = "if (! confirm('" & msgSave & "')) return false;"
        btnDelete.Attributes("onclick") = "if (! confirm('" & msgDelete & "')) return false;"
        ' Built for every status but only registered for statuses 2, 3, 4 and 99 below. There it
        ' opens EDI.aspx in a new window with pms_url appended to the query.
        strOpenPopup = "window.open('EDI.aspx?a=0" & pms_url & "&ROPOAction=1','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"

        ' Sets buttons and inputs per document status. A status not listed here skips straight to
        ' the settings after End Select.
        Select Case docData.DocumentStatus
            ' Status 0: only save and cancel stay usable. The create, search, approve, print and
            ' template buttons are both disabled and hidden.
            Case 0
                btnCreateDocument.Disabled = True
                btnSeachDocument.Disabled = True
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True
                btnCreateDocumentfromTemplate.Disabled = True
                btnEditDocumentfromTemplate.Disabled = True
                'click for complete doc
                btnCreateDocument.Style.Add("display", "none")
                btnSeachDocument.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")
                btnCreateDocumentfromTemplate.Style.Add("display", "none")
                btnEditDocumentfromTemplate.Style.Add("display", "none")
                btnSearchVendor.Style.Add("display", "")
            ' Status -1: only create (when StaffCanPODocument allows it), search and the template
            ' buttons are usable. Every header input is locked so nothing can be edited.
            Case -1
                If objInv.StaffCanPODocument Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True
                btnCreateDocumentfromTemplate.Disabled = False
                btnEditDocumentfromTemplate.Disabled = False
                'click for complete doc
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")
                btnSearchVendor.Style.Add("display", "")

                ddlInv.Enabled = False
                RdoDocs_DdlDay.Enabled = False
                RdoDocs_DdlMonth.Enabled = False
                RdoDocs_DdlYear.Enabled = False
                RdoDues_DdlDay.Enabled = False
                RdoDues_DdlMonth.Enabled = False
                RdoDues_DdlYear.Enabled = False
                ddlVendorGroup.Enabled = False
                ddlVendor.Enabled = False
                ddlTermOfPayment.Enabled = False
                txtDay.ReadOnly = True
                txtInvoice.ReadOnly = True
                txtInvoice.ReadOnly = True
                txtNote.ReadOnly = True
                ddlAccountData.Enabled = False

                btnSearchVendor.Style.Add("display", "none")
                btnEditDocumentfromTemplate.Style.Add("display", "none")
            ' Status 1 opens most actions and shows print, but locks the inventory and company
            ' choice. btnAppove and btnCancelDocment are not touched in this branch.
            Case 1
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = False
                btnCreateDocumentfromTemplate.Disabled = False
                btnEditDocumentfromTemplate.Disabled = False
                btnPrint.Disabled = False
                btnPrint.Style.Add("display", "")
                ddlInv.Enabled = False
                ddlAccountData.Enabled = False
                btnSearchVendor.Style.Add("display", "")

            ' Statuses 2, 3, 4 and 99 lock the inventory, vendor group, vendor and company choice
            ' and hide save and approve. Cancel ends up following StaffCanCancelDocument, which
            ' overrides the False set a few lines earlier. The EDI popup script is registered
            ' under the key "KEY".
            Case 2, 3, 4, 99
                ddlInv.Enabled = False
                ddlVendor.Enabled = False
                ddlVendorGroup.Enabled = False
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = False
                btnCreateDocumentfromTemplate.Disabled = False
                btnEditDocumentfromTemplate.Disabled = True
                ddlAccountData.Enabled = False
                'click for complete doc
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                If objInv.StaffCanCancelDocument Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If
                btnSearchVendor.Style.Add("display", "none")
                btnEditDocumentfromTemplate.Style.Add("display", "none")
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", strOpenPopup, True)
        End Select

        ' Runs after the status switch for every status. A nonzero
        ' propertyNewDocumentOnlyFromTemplate therefore disables ddlVendorGroup and ddlVendor and
        ' hides btnSearchVendor even when the status branch enabled them.
        If propertyNewDocumentOnlyFromTemplate = 0 Then
            btnCreateDocument.Style.Add("display", "")
        Else
            btnCreateDocument.Style.Add("display", "none")
            ddlVendorGroup.Enabled = False
            ddlVendor.Enabled = False
            btnSearchVendor.Visible = False
        End If

        ' The send button is shown only when bolDisplaySendPOToFTP is set.
        If Not bolDisplaySendPOToFTP Then
            btnSendPoToSPA.Style.Add("display", "none")
        Else
            btnSendPoToSPA.Style.Add("display", "")
        End If

        ' When bolDisplaySupplierMaterialCode is off, both the supplier-code column header and its
        ' material label are hidden.
        If Not bolDisplaySupplierMaterialCode Then
            tSupplierCode.Style.Add("display", "none")
            lhSupplierCode.Visible = False
            lbMaterialSupplier.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Lists the units GetMaterialUnitNameForAddUpdateDocDetail returns for this material and
    ''' detail line, and picks one. When selUnitID &gt; -1 it picks the unit with that ID; otherwise
    ''' it picks the IsDefault unit. The loop never stops early, so the last match wins. Example:
    ''' selUnitID -1, with unit 5 not default and unit 7 default at price 10, picks unit 7 at price
    ''' 10. The chosen IDs end up in hidden fields for later postbacks.
    ''' </summary>
    Public Sub UnitName(ByVal docData As POSInventoryPOROModule.Document_Data, ByVal actionby As FocusControl, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer)
        Dim unitList As List(Of POSInventoryPOROModule.MaterialUnitForDocDetail_Data)
        Dim listItem As ListItem

        ddlUnit.Items.Clear()
        Dim currentMaterialUnitID As Integer = 0
        Dim currentMaterialPrice As Decimal = 0D
        unitList = objInv.GetMaterialUnitNameForAddUpdateDocDetail(docData, editDocDetailID, materialID, False, ShopID)
        If unitList.Count > 0 Then
            For i As Integer = 0 To unitList.Count - 1
                listItem = New ListItem
                listItem.Text = unitList.Item(i).UnitLargeName
                listItem.Value = unitList.Item(i).UnitLargeID
                ddlUnit.Items.Add(listItem)
                If selUnitID > -1 Then
                    If unitList.Item(i).UnitLargeID = selUnitID Then
                        currentMaterialUnitID = unitList.Item(i).UnitLargeID
                        currentMaterialPrice = unitList.Item(i).DefaultPrice
                    End If
                Else
                    If unitList.Item(i).IsDefault Then
                        currentMaterialUnitID = unitList.Item(i).UnitLargeID
                        currentMaterialPrice = unitList.Item(i).DefaultPrice
                    End If
                End If
            Next
        Else
            ' With no units the list still gets one "--" entry with value -1, so a later selection
            ' read of this list gives -1.
            ddlUnit.Items.Insert(0, "--")
            ddlUnit.Items(0).Value = -1
        End If
        ' When no unit matched, currentMaterialUnitID stays 0, so the unit selection and the price
        ' box keep whatever they held before. A new material takes the unit's price; the other
        ' changes keep the price in the box.
        If currentMaterialUnitID > 0 Then
            ddlUnit.SelectedValue = currentMaterialUnitID        'Set default unit
            If actionby = FocusControl.Code Then txtPricePerUnit.Text = currentMaterialPrice.ToString(formatObject.CurrencyFormat, InvC)
        End If
        ' On a unit change the price box is overwritten only by a positive price. A unit with
        ' price 0 leaves the user's typed price.
        Select Case actionby
            Case FocusControl.Unit
                If currentMaterialPrice > 0 Then
                    txtPricePerUnit.Text = currentMaterialPrice.ToString(formatObject.CurrencyFormat, InvC)
                End If
        End Select
        hdfMaterialID.Value = materialID
        ' Stores 0 when no unit matched, not the ID still shown in ddlUnit.
        hdfMaterialUnitID.Value = currentMaterialUnitID
        hdfDocDetailID.Value = editDocDetailID
    End Sub

    ''' <summary>
    ''' Refreshes the material-entry row. It reloads the document from the query string and applies
    ''' DisableButton. In edit mode on first load it shows the report; otherwise it looks up txtCode
    ''' and fills name, amount, unit, price, VAT and total. If loading fails, it shows the error and
    ''' still runs CheckDocument, DisableButton and ShowReport.
    ''' </summary>
    Public Sub InitailMaterialInControl(ByVal actionBy As FocusControl)
        Dim errorMessage As String = ""
        Dim amount As Decimal
        Dim price As Decimal = 0D
        Dim isDiscountInPercent As Boolean = False
        Dim discount As Decimal
        Dim total As Decimal = 0D
        Dim showDoc As Boolean

        amount = 0D
        discount = 0D

        ' Discount type value 2 marks a percent discount; any other value leaves it as an amount.
        If CDbl(ddlDiscount.SelectedValue) = 2 Then
            isDiscountInPercent = True
        End If
        ' docData, used from here on, must reflect this load before DisableButton and ShowReport
        ' read it.
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), errorMessage) Then
            DisableButton(docData)
            ' And does not short-circuit, so both tests always run. Edit mode only takes this
            ' branch on the initial call; later actions fall through to the material lookup.
            If Request.QueryString("ModeEdit") IsNot Nothing And actionBy = FocusControl.Initail Then
                ShowReport(docData, FocusControl.Initail)
                txtAmount.Focus()
            Else
                Dim materialFromSearch As List(Of POSInventoryPOROModule.ListMaterialDetail_Data)
                ' Only the first match is used, even if the code matches several materials.
                materialFromSearch = SearchMaterialByCodeAndName(docData, txtCode.Text, errorMessage)

                If materialFromSearch.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = materialFromSearch(0).MaterialName

                    lbMaterialName.ForeColor = Color.Black
                    txtAmount.Text = materialFromSearch(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtAmount.Focus()
                    ' The discount is reset to zero for each newly looked-up material.
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ' We need this unitId for auto detect price
                    Dim materialUnitIdForFetchDefaultPrice As Integer = -1
                    ' Prefers the material's own AddUnitLargeID and falls back to the current
                    ' ddlUnit selection. If converting that selection throws, for instance on an
                    ' empty value, the ID stays -1 and UnitName picks the default unit instead.
                    Try
                        If materialFromSearch(0).AddUnitLargeID > 0 Then
                            materialUnitIdForFetchDefaultPrice = materialFromSearch(0).AddUnitLargeID
                        Else
                            materialUnitIdForFetchDefaultPrice = ddlUnit.SelectedValue
                        End If
                    Catch ex As Exception
                    End Try


                    ' FocusControl.Code makes UnitName write the chosen unit's price into
                    ' txtPricePerUnit before the total is computed. The document shop ID from the
                    ' query string limits the units.
                    UnitName(docData, FocusControl.Code, -1, materialFromSearch(0).MaterialID, materialUnitIdForFetchDefaultPrice, Request.QueryString("DocumentShopID"))
                    'txtAmount.Text => amount
                    'txtPricePerUnit.Text => price
                    'txtDiscount.Text => discount
                    If IsNumeric(txtAmount.Text) = True Then
                        amount = CDec(txtAmount.Text)
                    End If
                    If IsNumeric(txtPricePerUnit.Text) = True Then
                        price = CDec(txtPricePerUnit.Text)
                    End If
                    If IsNumeric(txtDiscount.Text) = True Then
                        discount = CDec(txtDiscount.Text)
                    End If

                    ' The VAT type is taken from the material and passed on as the selected value,
                    ' so the total uses the material's tax type.
                    ddlVAT.SelectedValue = materialFromSearch(0).MaterialTaxType
                    total = objInv.CalculateMaterialTotalPrice(amount, price, discount, isDiscountInPercent, ddlVAT.SelectedValue)
                    lbTotal.Text = total.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    ' No match: saving is disabled and the amount, discount and price are cleared.
                    ' UnitName runs with material 0 so the unit list matches the empty row.
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    UnitName(docData, FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            End If
        Else
            msgResponse.Text = errorMessage
            ' CheckDocument receives showDoc and docData, and DisableButton and ShowReport then
            ' run with that docData so the page still reflects the document's state.
            CheckDocument(staffID, errorMessage, showDoc, docData)
            DisableButton(docData)
            ShowReport(docData, FocusControl.Initail)
        End If
    End Sub
#End Region

End Class
