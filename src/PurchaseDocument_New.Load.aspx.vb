Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports POSMySQL.POSControl
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage
Imports pRoMiSeLanguage.pRoMiSeLanguage
Imports pRoMiSeProgramProperty
Imports pRoMiSeProgramProperty.ProgramPropertyFunction
Imports ClsWebInventory
Imports ClsWebInventory.InventoryUtil

Partial Class Inventory_PurchaseDocument_New
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, first load and postback alike. Users who are not signed in are sent
    ''' to logout. Otherwise it reads the session values from the query string and loads the
    ''' settings that decide which buttons show. It then picks the database that objInv works
    ''' against: the HQ server when POConnection is 99 and the host answers, the local connection
    ''' otherwise. Only on a first request with HQ reachable does it fill the lists and dispatch on
    ''' Action.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        If (User.Identity.IsAuthenticated = True) Then
            '' To avoid the double click on button will post the duplicate record insert
            Documents.ClickOnceButton(Me.Page, btnSaveMaterial)

            ' Open the local connection first, because every later settings query, shop call and
            ' fallback objInv uses objCnn.
            objCnn = objDB.EstablishConnection
            'Check Session
            If (IsNumeric(Request.QueryString("LangID"))) Then
                ' Response.Redirect with only a URL ends the response, so a missing or non-numeric
                ' LangID stops the page here. StaffID and StaffRoleID below follow the same rule.
                langID = CInt(Request.QueryString("LangID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If (IsNumeric(Request.QueryString("StaffID"))) Then
                staffID = CInt(Request.QueryString("StaffID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If (IsNumeric(Request.QueryString("StaffRoleID"))) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            ' pms_url carries the session values onto the redirects made by Actions 4, 5 and 6.
            ' For example, LangID=1, StaffID=5, StaffRoleID=2 and InvenID=3 give
            ' "&LangID=1&StaffID=5&StaffRoleID=2&InvenID=3". InvenID is copied as it came, without
            ' a numeric check.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID")

            ' Unlike the three values above, InvenID is converted with CInt without an IsNumeric
            ' check first.
            InvId = CInt(Request.QueryString("InvenID"))

            Dim ResultText As String

            ' ResultText is shared by the shop, load and create calls below. When a document
            ' action fails, its text is what msgResponse shows.
            ResultText = ""

            Dim lstShop As New List(Of Shop_Data)

            ' Runs on every load, postbacks included, before the inventory defaults and the
            ' property reads.
            ClsWebInventory.Shops.ClearCurrentStaffAccessDocument(objDB, objCnn, 0, 1)
            ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, lstShop, ResultText)

            ' ReceiveSetting supplies the two flags read next: the template feature and the PO
            ' connection mode.
            ReceiveSetting = ClsWebInventory.Shops.GetPropertyValue(objDB, objCnn)

            If (ReceiveSetting.HasTemplateFeature = 0) Then
                ' The display:none style hides the button in the browser, but the control is still
                ' rendered and can still be disabled or relabelled later on this request.
                btnCreateDocumentfromTemplate.Style.Add("display", "none")
            End If

            ' POConnection 0 hides the reload button, and 99 sends the page through the HQ branch
            ' below. Any other value goes straight to the local objInv.
            POConnection = ReceiveSetting.CreateConnectionDatabasePODocument
            If (POConnection = 0) Then
                btnReload.Style.Add("display", "none")
            End If

            'Initialize Document_Data
            docData = New Document_Data()

            ' Language
            SetLanguage()
            ' SetLanguage has already run at this point. The msg fields it fills, msgCheckHQ among
            ' them, are therefore set before the HQ check can show one.
            xUtilsFunc.FormatParam(formatObject, langID, objCnn)

            ' Set Format
            InvC = New System.Globalization.CultureInfo("en-US")


            Dim dttGet As DataTable
            Dim IntPrint As Integer = 0

            ' When there is no matching row, IntPrint stays 0 and ddlAccountData is hidden. Any
            ' non-zero value shows it.
            dttGet = objDB.List(("SELECT PropertyValue FROM ProgramPropertyValue WHERE ProgramTypeID=3 AND PropertyID=16 AND KeyID=1"), objCnn)
            If (dttGet.Rows.Count > 0) Then
                IntPrint = CInt(dttGet.Rows(0).Item("PropertyValue"))
            End If
            If IntPrint = 0 Then
                ' Visible = False keeps the list out of the rendered page entirely, unlike the
                ' display:none style used for the buttons above.
                ddlAccountData.Visible = False
            Else
                ddlAccountData.Visible = True
            End If

            Dim dttDocumentTypeProperty As DataTable

            dttDocumentTypeProperty = objDB.List("SELECT * FROM documenttypeproperty WHERE documenttypeid=1", objCnn)

            ' Only the first row is read. Each property is copied only when its column exists, so
            ' a table without that column leaves the field as it was.
            If dttDocumentTypeProperty.Rows.Count > 0 Then

                If (dttDocumentTypeProperty.Columns.Contains("CanEditOnlyAmount") = True) Then
                    propertyCanEditOnlyAmount = dttDocumentTypeProperty.Rows(0).Item("CanEditOnlyAmount")
                End If

                If (dttDocumentTypeProperty.Columns.Contains("NewDocumentOnlyFromTemplate") = True) Then
                    propertyNewDocumentOnlyFromTemplate = dttDocumentTypeProperty.Rows(0).Item("NewDocumentOnlyFromTemplate")
                End If

                If (dttDocumentTypeProperty.Columns.Contains("DisplayLastOrderAmountInDocDetail") = True) Then
                    propertyDisplayLastOrderAmountInDocDetail = dttDocumentTypeProperty.Rows(0).Item("DisplayLastOrderAmountInDocDetail")
                End If

            End If

            ' Only a stored value of exactly 1 turns the supplier code display on. Any other value
            ' turns it off.
            If (GetProgramPropertyValueInDB(objDB, objCnn, 3, 1, 24, 0) = 1) Then
                bolDisplaySupplierMaterialCode = True
            Else
                bolDisplaySupplierMaterialCode = False
            End If

            ' Start from False on every load so the flag never carries over. It becomes True when
            ' any of the three property checks returns 1. They are tried in order, and the first
            ' match ends the chain.
            bolDisplaySendPOToFTP = False

            If (GetProgramPropertyValueInDB(objDB, objCnn, 3, 1, 17, 0) = 1) Then
                bolDisplaySendPOToFTP = True
            ElseIf (GetProgramPropertyValueInDB(objDB, objCnn, 3, 1, 1000, 0) = 1) Then
                bolDisplaySendPOToFTP = True
            ElseIf (GetProgramPropertyValueInDB(objDB, objCnn, 3, 1, 1001, 0) = 1) Then
                bolDisplaySendPOToFTP = True
            End If

            '#Check Connection is HQ or not
            If POConnection = 99 Then

                Dim lstIPConnection As List(Of IPConnection_Data)
                ' Action 2 connects by the document's own shop from the query string. Other
                ' requests use the selected shop, or shop 1 when nothing is selected.
                If (IsNumeric(Request.QueryString("Action"))) AndAlso CDbl(Request.QueryString("Action")) = 2 Then
                    lstIPConnection = Shops.GetIPConnection(objDB, objCnn, Request.QueryString("DocumentShopID"), ResultText)
                ElseIf (ddlInv.SelectedValue = "") Then
                    lstIPConnection = Shops.GetIPConnection(objDB, objCnn, 1, ResultText)
                Else
                    lstIPConnection = Shops.GetIPConnection(objDB, objCnn, ddlInv.SelectedValue, ResultText)
                End If

                ' Only the first returned connection is used, so the list must hold at least one
                ' entry.
                DBName = lstIPConnection.Item(0).DatabaseName
                IPServer = lstIPConnection.Item(0).IPConnection

                ' Both the database name and the server address must be present. If either is
                ' empty, nothing in this block runs, and objInv is not assigned on this request.
                If (DBName <> "" And IPServer <> "") Then
                    Try
                        ' The host must answer a ping before a connection is tried. On success,
                        ' objInv works against the HQ database, and checkConHQ opens the main
                        ' block below.
                        If (ClsWebInventory.Shops.PingHost(IPServer) = True) Then
                            objCnnHQ = objDBHQ.EstablishConnection(IPServer, DBName)
                            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDBHQ, objCnnHQ, Me.staffID, InvId, langID)
                            checkConHQ = True
                        Else
                            ' Change connection to branch
                            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, Me.staffID, InvId, langID)
                            ' On a first request the date, shop and vendor lists are still filled,
                            ' so the locked page renders with values.
                            If (Me.Page.IsPostBack = False) Then
                                ' Initial Value 
                                ShowYear(0)
                                Me.RdoDocs_DdlYear.SelectedValue = Now.Year
                                ShowDueYear()
                                ' The due date lists start at -1, while the document date lists
                                ' start at today's year, month and day.
                                Me.RdoDues_DdlYear.SelectedValue = -1

                                ShowMonth(0)
                                Me.RdoDocs_DdlMonth.SelectedValue = Now.Month
                                ShowDueMonth()
                                Me.RdoDues_DdlMonth.SelectedValue = -1

                                ShowDay(0)
                                Me.RdoDocs_DdlDay.SelectedValue = Now.Day
                                ShowDueDay()
                                Me.RdoDues_DdlDay.SelectedValue = -1

                                ShopInfo(0)
                                ' This fallback selects the shop from DocumentShopID, while the HQ
                                ' path below selects InvId.
                                Me.ddlInv.SelectedValue = Request.QueryString("DocumentShopID")
                                ShowVendorGroup()
                                ' ShowVendor reads the vendor group just chosen, so it must follow
                                ' ShowVendorGroup.
                                ShowVendor(Me.ddlVendorGroup.SelectedValue, InvId)
                                CompanyProfile()
                            End If
                            ' From here on, every action button and input is locked on every
                            ' request that cannot reach HQ. This keeps documents from being
                            ' created or changed against the local database.
                            msgResponse.Text = msgCheckHQ
                            checkConHQ = False
                            btnCreateDocument.Disabled = True
                            btnSeachDocument.Disabled = True
                            btnSave.Disabled = True
                            btnAppove.Disabled = True
                            btnCancelDocment.Disabled = True
                            btnPrint.Disabled = True
                            btnCreateDocumentfromTemplate.Disabled = True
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
                            ' ShowReport still runs, so the current docData is displayed even
                            ' while the page is locked.
                            ShowReport(Me.docData, FocusControl.Initail)
                        End If
                    Catch ex As Exception
                        ' Any exception from the ping, the HQ connection or the module constructor
                        ' gets the same local fallback and lockdown as an unreachable host.
                        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, Me.staffID, InvId, langID)
                        If (Me.Page.IsPostBack = False) Then
                            ' Initial Value 
                            ShowYear(0)
                            Me.RdoDocs_DdlYear.SelectedValue = Now.Year
                            ShowDueYear()
                            Me.RdoDues_DdlYear.SelectedValue = -1

                            ShowMonth(0)
                            Me.RdoDocs_DdlMonth.SelectedValue = Now.Month
                            ShowDueMonth()
                            Me.RdoDues_DdlMonth.SelectedValue = -1

                            ShowDay(0)
                            Me.RdoDocs_DdlDay.SelectedValue = Now.Day
                            ShowDueDay()
                            Me.RdoDues_DdlDay.SelectedValue = -1

                            ShopInfo(0)
                            Me.ddlInv.SelectedValue = Request.QueryString("DocumentShopID")
                            ShowVendorGroup()
                            ShowVendor(Me.ddlVendorGroup.SelectedValue, InvId)
                            CompanyProfile()
                        End If
                        msgResponse.Text = msgCheckHQ
                        checkConHQ = False
                        btnCreateDocument.Disabled = True
                        btnSeachDocument.Disabled = True
                        btnSave.Disabled = True
                        btnAppove.Disabled = True
                        btnCancelDocment.Disabled = True
                        btnPrint.Disabled = True
                        btnCreateDocumentfromTemplate.Disabled = True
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
                        ShowReport(Me.docData, FocusControl.Initail)
                    End Try
                End If
            Else
                ' Change connection to branch
                objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, Me.staffID, InvId, langID)
            End If

            ' Everything below runs only after an HQ connection succeeded on this request. For
            ' POConnection values other than 99, this method does not assign checkConHQ.
            If (checkConHQ = True) Then

                ' Postbacks skip the whole block, so the lists keep whatever view state restored
                ' and no Action is replayed.
                If (Me.Page.IsPostBack = False) Then

                    ' Initial Value 
                    ShowYear(0)
                    Me.RdoDocs_DdlYear.SelectedValue = Now.Year
                    ShowDueYear()
                    Me.RdoDues_DdlYear.SelectedValue = -1

                    ShowMonth(0)
                    Me.RdoDocs_DdlMonth.SelectedValue = Now.Month
                    ShowDueMonth()
                    Me.RdoDues_DdlMonth.SelectedValue = -1

                    ShowDay(0)
                    Me.RdoDocs_DdlDay.SelectedValue = Now.Day
                    ShowDueDay()
                    Me.RdoDues_DdlDay.SelectedValue = -1

                    ShopInfo(0)
                    ' Here the shop list selects InvId from the query string rather than
                    ' DocumentShopID.
                    Me.ddlInv.SelectedValue = InvId
                    ShowVendorGroup()
                    ShowVendor(Me.ddlVendorGroup.SelectedValue, InvId)
                    CompanyProfile()

                    ' Check Action
                    If (Request.QueryString("Action") IsNot Nothing) Then
                        If (IsNumeric(Request.QueryString("Action"))) Then
                            ' Action = 1 View Record from Database
                            If (CDbl(Request.QueryString("Action")) = 1) Then
                                ' Action 1 with a positive DocumentID loads that document together
                                ' with its old shop and document pair. If the load fails,
                                ' CheckDocument runs with the CreateStatus local (False), followed
                                ' by the usual button and report refresh.
                                If CDbl(Request.QueryString("DocumentID")) > 0 Then
                                    Dim CreateStatus As Boolean = False

                                    If (Me.LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), ResultText) = True) Then
                                        Me.DisableButton(Me.docData)
                                        Me.ShowReport(Me.docData, FocusControl.Initail)
                                    Else
                                        Me.CheckDocument(Me.staffID, ResultText, CreateStatus, Me.docData)
                                        Me.DisableButton(Me.docData)
                                        Me.ShowReport(Me.docData, FocusControl.Initail)
                                    End If
                                Else
                                    ' Action 1 with DocumentID of zero or less goes straight to
                                    ' CheckDocument.
                                    Me.CheckDocument(Me.staffID, ResultText, False, Me.docData)
                                    Me.DisableButton(Me.docData)
                                    Me.ShowReport(Me.docData, FocusControl.Initail)
                                End If
                                ' Action = 2 Load to object and display
                            ElseIf (CDbl(Request.QueryString("Action")) = 2) Then
                                ' Action 2 is the landing point after Action 4 creates a document.
                                ' When ModeEdit is present, focus goes to txtAmount; otherwise it
                                ' goes to txtCode.
                                If (Me.LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), ResultText) = True) Then
                                    Me.DisableButton(Me.docData)
                                    Me.ShowReport(Me.docData, FocusControl.Initail)
                                    If (Request.QueryString("ModeEdit") IsNot Nothing) Then
                                        txtAmount.Focus()
                                    Else
                                        txtCode.Focus()
                                    End If
                                Else
                                    ' On a failed load the message is shown first. CheckDocument
                                    ' then runs so that buttons and report still reflect a usable
                                    ' docData.
                                    Me.msgResponse.Text = ResultText
                                    Me.CheckDocument(Me.staffID, ResultText, False, Me.docData)
                                    Me.DisableButton(Me.docData)
                                    Me.ShowReport(Me.docData, FocusControl.Initail)
                                End If
                            ElseIf (CDbl(Request.QueryString("Action")) = 3) Then
                                ' Action 3 does anything only when ModeEdit is present. It loads
                                ' with old shop and old document both 0, and without ModeEdit the
                                ' request renders no report from this branch.
                                If (Request.QueryString("ModeEdit") IsNot Nothing) Then
                                    If (Me.LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), 0, 0, ResultText) = True) Then
                                        Me.DisableButton(Me.docData)
                                        Me.ShowReport(Me.docData, FocusControl.Initail)
                                        txtAmount.Focus()
                                    Else
                                        Me.msgResponse.Text = ResultText
                                        Me.CheckDocument(Me.staffID, ResultText, False, Me.docData)
                                        Me.DisableButton(Me.docData)
                                        Me.ShowReport(Me.docData, FocusControl.Initail)
                                    End If
                                End If
                            ElseIf (CDbl(Request.QueryString("Action")) = 4) Then
                                ' Action 4 creates a new document from the referenced one.
                                ' CreateNewDocument has already copied the new IDs into the hidden
                                ' fields. For example, document 15 in shop 3 redirects to
                                ' "PurchaseDocument_New.aspx?Action=2&DocumentID=15&DocumentShopID=3"
                                ' followed by pms_url.
                                If (Me.CreateNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentStatus")), ResultText) = True) Then
                                    Response.Redirect("PurchaseDocument_New.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                Else
                                    Me.msgResponse.Text = ResultText
                                    Me.CheckDocument(Me.staffID, ResultText, False, Me.docData)
                                    Me.DisableButton(Me.docData)
                                    Me.ShowReport(Me.docData, FocusControl.Initail)
                                End If
                            ElseIf (CDbl(Request.QueryString("Action")) = 5) Then
                                ' Action 5 calls CreateNewDocument without the status argument. On
                                ' success it redirects to Action 1 to view the result, not to
                                ' Action 2.
                                If (Me.CreateNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), ResultText) = True) Then
                                    Response.Redirect("PurchaseDocument_New.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                Else
                                    Me.msgResponse.Text = ResultText
                                    Me.CheckDocument(Me.staffID, ResultText, False, Me.docData)
                                    Me.DisableButton(Me.docData)
                                    Me.ShowReport(Me.docData, FocusControl.Initail)
                                End If
                            ElseIf (CDbl(Request.QueryString("Action")) = 6) Then
                                ' Action 6 copies the document with CopyPODocument and, like
                                ' Action 5, redirects to Action 1 using the IDs in the hidden
                                ' fields.
                                If (Me.CopyPODocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentStatus")), ResultText) = True) Then
                                    Response.Redirect("PurchaseDocument_New.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                Else
                                    Me.msgResponse.Text = ResultText
                                    Me.CheckDocument(Me.staffID, ResultText, False, Me.docData)
                                    Me.DisableButton(Me.docData)
                                    Me.ShowReport(Me.docData, FocusControl.Initail)
                                End If
                            End If
                        End If
                        ' Action is nothing create new document
                    Else
                        ' Without an Action, CheckDocument runs on the fresh docData with
                        ' CreateStatus False, then buttons and report are refreshed.
                        Me.CheckDocument(Me.staffID, ResultText, False, Me.docData)
                        Me.DisableButton(Me.docData)
                        Me.ShowReport(Me.docData, FocusControl.Initail)
                    End If
                End If

            End If
        Else
            ' Unauthenticated requests never open a connection or read the query string.
            Response.Redirect("../logout.aspx")
        End If
    End Sub


    ''' <summary>
    ''' Asks objInv to build a new document of type PO from the referenced document, passing
    ''' refDocumentShopID in two argument positions. The new IDs are copied into hdfDocumentID and
    ''' hdfDocumentShopID whether or not the call succeeds. Page_Load builds its redirect URL from
    ''' these fields, and resultText is filled by the objInv call.
    ''' </summary>
    Public Function CreateNewDocument(ByVal refDocumentID As Integer, ByVal refDocumentShopID As Integer, ByVal refDocumentStatus As Integer, ByRef resultText As String) As Boolean
        If (objInv.NewRODocumentFromPO(DocumentType.PO, refDocumentID, refDocumentShopID, refDocumentStatus, refDocumentShopID, docData, resultText) = True) Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            CreateNewDocument = True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            CreateNewDocument = False
        End If
    End Function

    '#Set Language 
    Sub SetLanguage()
        ' Loads five groups of texts from Language02.xml under the application's Resources folder,
        ' one group per ListLangInfo call with 10001 and group numbers 1 to 5, in the language
        ' given by langID. Any exception is swallowed, so the assignments after the failing one
        ' are skipped and those controls keep their markup text.
        Try
            Dim langFile As String
            Dim xmlPath As String

            langFile = "Language02.xml"
            xmlPath = Request.PhysicalApplicationPath

            xmlPath += "\Resources\"
            xmlPath += langFile

            'Field '#Button
            ListLangData = ListLangInfo(10001, 1, -1, langID, xmlPath)

            btnCreateDocument.InnerText = ListLangData(0).Lang
            btnSeachDocument.InnerText = ListLangData(1).Lang
            btnSave.InnerText = ListLangData(2).Lang
            btnAppove.InnerText = ListLangData(3).Lang
            btnCancelDocment.InnerText = ListLangData(4).Lang
            btnPrint.InnerText = ListLangData(5).Lang
            btnSaveMaterial.InnerText = ListLangData(6).Lang
            btnCancelMaterial.InnerText = ListLangData(7).Lang
            btnDelete.InnerText = ListLangData(8).Lang
            btnCreateDocumentfromTemplate.InnerText = ListLangData(9).Lang
            btnEditDocumentfromTemplate.InnerText = ListLangData(10).Lang
            ' This entry uses index 13 through GetLangText with a fixed Thai default text, instead
            ' of indexing the list directly as the lines above do.
            btnSendPoToSPA.InnerText = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 13, "ส่งเอกสารสั่งซื้อไปผู้จัดจำหน่าย")

            'Field '#Label
            ListLangData = ListLangInfo(10001, 2, -1, langID, xmlPath)
            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            lb8.Text = ListLangData(7).Lang
            lb9.Text = ListLangData(8).Lang
            lb10.Text = ListLangData(9).Lang
            lt.Text = ListLangData(10).Lang

            ListLangData = ListLangInfo(10001, 3, -1, langID, xmlPath)
            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang
            lh3.Text = ListLangData(2).Lang
            lh4.Text = ListLangData(3).Lang
            lh5.Text = ListLangData(4).Lang
            lh6.Text = ListLangData(5).Lang
            lh7.Text = ListLangData(6).Lang
            lh8.Text = ListLangData(7).Lang
            ' As with btnSendPoToSPA, this header goes through GetLangText with index 8 and a
            ' fixed Thai default text.
            lhSupplierCode.Text = InventoryUtil.GetLangText(ListLangData, 8, "รหัสวัตถุดิบจากผู้จัดจำหน่าย")

            ListLangData = ListLangInfo(10001, 4, -1, langID, xmlPath)
            lf1.Text = ListLangData(0).Lang
            lf2.Text = ListLangData(1).Lang
            lf3.Text = ListLangData(2).Lang
            lf4.Text = ListLangData(3).Lang
            lf5.Text = ListLangData(4).Lang
            'msgConfirmDialog
            ListLangData = ListLangInfo(10001, 5, -1, langID, xmlPath)
            ' Group 5 feeds message fields rather than controls. Page_Load shows msgCheckHQ when
            ' HQ cannot be reached.
            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang
            msgCheckHQ = ListLangData(4).Lang
            msgCheckMaterial = ListLangData(5).Lang
        Catch ex As Exception
        End Try
    End Sub

End Class
