' Declares the server controls and per-request fields of an ASP.NET page that edits a purchase
' document. The controls cover a header (inventory, account, vendor group and vendor drop-downs,
' document and due dates each split into day, month and year lists, invoice, payment term, note),
' a single line-item editor (code, amount, unit, price per unit, discount, VAT, total), and
' summary labels for subtotal, discount, net price, VAT and grand total. Instance fields hold
' database helpers, two MySQL connection objects, language data, message text and setting flags.
' ASP.NET builds a new page instance for each request, so these fields start from their
' initializers every time. Only the controls and hidden fields carry values from one postback to
' the next.
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule
Imports System.Globalization
Imports MySql.Data.MySqlClient
Imports pRoMiSeLanguage

Imports ClsWebInventory
Imports pRoMiSeProgramProperty

Partial Public Class Inventory_PurchaseDocument_New
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each control field is declared WithEvents, so a method can attach to its events with a
    ''' Handles clause. ASP.NET assigns each field to the markup control whose ID matches the field
    ''' name when it builds the control tree.
    ''' </summary>
    Protected WithEvents menu As Global.UserControl_Menu
    Protected WithEvents lt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnCreateDocument As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCreateDocumentfromTemplate As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnEditDocumentfromTemplate As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSeachDocument As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSave As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnTemplate As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnAppove As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancelDocment As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnPreview As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnReload As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSendPoToSPA As Global.System.Web.UI.HtmlControls.HtmlButton
    ''' <summary>
    ''' The hidden fields round-trip in the posted form. That makes them the place where document,
    ''' shop and index values survive between requests, because the instance fields below are reset
    ''' on every request.
    ''' </summary>
    Protected WithEvents hdfDocumentID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfDocumentShopID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfIndexList As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lbDocumentName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlInv As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RequiredFieldValidator3 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ddlAccountData As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlVendorGroup As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The document date is entered as three separate drop-downs for day, month and year rather
    ''' than a single date control. The due date at RdoDues_DdlDay is split the same way.
    ''' </summary>
    Protected WithEvents RdoDocs_DdlDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlVendor As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnSearchVendor As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lb5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtInvoice As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lb9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlTermOfPayment As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtDay As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbDay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtNote As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lb10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoDues_DdlDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDues_DdlMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDues_DdlYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlHourFromTime As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlMinuteFromTime As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lh1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lhSupplierCode As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tSupplierCode As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lh2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tr1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnDelete As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancelMaterial As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents txtCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSearchMaterial As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents lbMaterialSupplier As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbMaterialName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlUnit As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPricePerUnit As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDiscount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlDiscount As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlVAT As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lbTotal As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnSaveMaterial As Global.System.Web.UI.HtmlControls.HtmlButton
    ''' <summary>
    ''' hdfMaterialID, hdfMaterialUnitID and hdfDocDetailID sit beside the line-item editor row.
    ''' They keep the identifiers of the line being edited across the postback that saves it.
    ''' </summary>
    Protected WithEvents hdfMaterialID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfMaterialUnitID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfDocDetailID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents trEdit As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdSubtotal As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbSubTotal As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdDiscount As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbDiscount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdNetprice As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbNetPrice As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdTotalVAT As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbTotalVAT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdGrandTotal As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbGrandTotal As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ft As Global.System.Web.UI.WebControls.Label
    Protected WithEvents responseText As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents msgResponse As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hfd_action_button As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Footer1 As Global.UserControl_Footer
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

#Region "Variables"
    ''' <summary>
    ''' objDB and objCnn form the first helper/connection pair. The parameterless MySqlConnection
    ''' constructor only creates the object; it opens nothing and has no connection string until one
    ''' is assigned.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    Dim xUtilsFunc As New UtilityFunction
    Dim formatObject As New FormatClass
    ''' <summary>
    ''' Zero is an ordinary mutable instance field initialized to 0, not a constant.
    ''' </summary>
    Dim Zero As Decimal = 0

    'Create Object CDocument
    Dim docData As Document_Data
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule

    ''' <summary>
    ''' InvC is also Nothing until assigned. Any formatting or parsing that passes it as a culture
    ''' depends on it being set first.
    ''' </summary>
    Dim InvC As CultureInfo
    ''' <summary>
    ''' These IDs start at 1, 1, 2 and 2 on every new page instance. Whatever value a request relies
    ''' on has to be set during that request.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim langID As Integer = 1
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2

    ''' <summary>
    ''' Both year bounds default to 0 because they have no initializer.
    ''' </summary>
    Dim startYearInCombo As Integer
    Dim endYearInCombo As Integer

    'For language
    Dim ListLangData As New List(Of Language_Data)
    Dim pms_url As String = ""
    Dim msgSave As String = ""
    ''' <summary>
    ''' A single Dim line declares three separate strings, each initialized to an empty string.
    ''' </summary>
    Dim msgApprove As String = "", msgCancel As String = "", msgDelete As String = ""
    Dim msgCheckMaterial As String = ""
    ''' <summary>
    ''' ReceiveSetting is created eagerly, unlike docData, so it is never Nothing at the start of a
    ''' request.
    ''' </summary>
    Dim ReceiveSetting As New PropertyValue_Data
    Dim POConnection As Integer = 0

    ''' <summary>
    ''' checkConHQ starts True. Code that reads it gets True unless something in the same request
    ''' sets it to False.
    ''' </summary>
    Dim checkConHQ As Boolean = True
    Dim msgCheckHQ As String = ""

    'Create Object CDBUtil
    Dim objDBHQ As New CDBUtil
    Dim objCnnHQ As New MySqlConnection
    'For connection to IT
    Dim IPServer As String = ""
    Dim DBName As String = ""
    ''' <summary>
    ''' The three property integers default to 0, and the two Boolean flags default to False, when
    ''' nothing assigns them.
    ''' </summary>
    Dim propertyCanEditOnlyAmount As Integer
    Dim propertyNewDocumentOnlyFromTemplate As Integer
    Dim propertyDisplayLastOrderAmountInDocDetail As Integer
    Dim bolDisplaySupplierMaterialCode As Boolean
    Dim bolDisplaySendPOToFTP As Boolean
#End Region

    ''' <summary>
    ''' ASP.NET needs a public parameterless constructor to create the page. VB runs the field
    ''' initializers above inside this constructor, after the base Page constructor and before this
    ''' empty body.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
