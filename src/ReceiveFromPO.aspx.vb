' Declares, for one partial ASP.NET page class, the server controls that the framework binds from
' the page markup by matching ID, and the instance fields the page keeps for a single request. The
' control fields are Protected WithEvents, so any Handles clause in the class can attach to their
' events. The framework builds a fresh page object for each request, so every field is reset each
' time. Values that must survive a postback have to travel in controls such as the hidden fields.
' The constructor is empty, so the field initializers are the only setup done at construction.
Imports MySql.Data.MySqlClient

Imports POSMySQL.POSControl
Imports System.Drawing
Imports System.Globalization

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports pRoMiSeLanguage
Imports POSInventoryPOROModule

Partial Class Inventory_ReceiveFromPO
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each control type carries the Global. prefix, so a type name from an imported namespace such
    ''' as POSInventoryPOROModule cannot shadow the framework or user-control types.
    ''' </summary>
    Protected WithEvents menu As Global.UserControl_Menu
    Protected WithEvents lt As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' These toolbar buttons are HtmlButton controls, which raise ServerClick on postback, unlike
    ''' btnFinishDocument below, which is a WebControls Button and raises Click.
    ''' </summary>
    Protected WithEvents btnCreateDocument As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSeachDocument As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSave As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnTemplate As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnAppove As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancelDocment As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnPreview As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlButton
    ''' <summary>
    ''' HiddenField values are posted back with the form, so these carry data between browser and
    ''' server across round trips, unlike the Private fields further down, which start over on every
    ''' request.
    ''' </summary>
    Protected WithEvents hdfDocumentID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfDocumentShopID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfIndexList As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfAuthoizeWindows As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lbDocumentName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentRef As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlInv As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlVendorGroup As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' When its target control is empty, a RequiredFieldValidator sets Page.IsValid to False and,
    ''' with client script enabled, stops the postback in the browser.
    ''' </summary>
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Day, month and year come back as three separate selected values rather than from one date
    ''' control.
    ''' </summary>
    Protected WithEvents RdoDocs_DdlDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlVendor As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lb5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtInvoice As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnFinishDocument As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lb6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtNote As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdEditMultipleDocDetail As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents chk As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lh1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPOOriginalAmount As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Header and data cells are declared as server-side HtmlTableCell objects, so code can set
    ''' their Visible property or change their content per request.
    ''' </summary>
    Protected WithEvents thPOOriginalAmount As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblPOAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents thPOAmount As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPOTotalPrice As Global.System.Web.UI.WebControls.Label
    Protected WithEvents thPOTotalPrice As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lh8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tr1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnDelete As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancelMaterial As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents txtCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents bts As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbMaterialName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblOriginalPOAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdPOOriginalAmount As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbPOAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hdfComparePOAmount As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents tdPOAmount As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlUnit As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPricePerUnit As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDiscount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlDiscount As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlVAT As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTotalPO As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdTotalPO As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbTotal As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnSaveMaterial As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents hdfMaterialID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfMaterialUnitID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfDocDetailID As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Setting Visible to False on a server-side row stops the whole row and all its cells from
    ''' being rendered.
    ''' </summary>
    Protected WithEvents trEdit As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentSubTotal As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbSubTotal As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentDiscount As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbDiscount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentNetPrice As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbNetPrice As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentTotalVAT As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbTotalVAT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lf5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentGrandTotal As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbGrandTotal As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ft As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A generic server element wraps an arbitrary HTML tag, letting code change its attributes,
    ''' style or contents.
    ''' </summary>
    Protected WithEvents responseText As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents msgResponse As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hfd_action_button As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Footer1 As Global.UserControl_Footer
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

#Region "variable"

    ''' <summary>
    ''' A class-level Dim is Private. The connection is created closed and with no connection
    ''' string, so it must be given one and opened before any command uses it.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Declared without New, these three stay Nothing until code assigns them, and reading a member
    ''' before that raises a NullReferenceException.
    ''' </summary>
    Dim docROData As Document_Data
    Dim docROCompareData As DocumentWithCompareMaterial_Data
    Dim docTypeProperty As DocumentTypeProperty_Data
    Dim xUtilsFunc As New UtilityFunction
    Private formatObject As New FormatClass
    ''' <summary>
    ''' Holds 0 as a Decimal, the same value as Decimal.Zero.
    ''' </summary>
    Private Zero As New Decimal(0)

    ''' <summary>
    ''' Also Nothing until something assigns it.
    ''' </summary>
    Private objInv As POSInventoryPOROModule.POSInventoryPOROModule

    ''' <summary>
    ''' InvC is Nothing until assigned, while InvId, langID, staffID and staffRoleID start at 1, 1,
    ''' 2 and 2 on every request until code overwrites them.
    ''' </summary>
    Dim InvC As CultureInfo
    Dim InvId As Integer = 1
    Private langID As Integer = 1
    Private staffID As Integer = 2
    Private staffRoleID As Integer = 2
    ''' <summary>
    ''' Having no initializer, both year bounds start at 0.
    ''' </summary>
    Private startYearInCombo As Integer
    Private endYearInCombo As Integer

    ''' <summary>
    ''' Starts as an empty list, so a loop over it does nothing until items are added.
    ''' </summary>
    Dim ListLangData As New List(Of Language_Data)

    ''' <summary>
    ''' All these strings start empty rather than Nothing, so concatenating them or reading their
    ''' Length before assignment does not throw.
    ''' </summary>
    Private pms_url As String = ""
    Private msgSave As String = ""
    Private msgApprove As String = ""
    Private msgCancel As String = ""
    Private msgDelete As String = ""
    Private msgCloseDocument As String = ""
    Private msgCheckMaterial As String = ""
    Private msgReceiveUpToAmount As String = ""

    ''' <summary>
    ''' Both start at 2 on each request, since the page object is rebuilt per request.
    ''' </summary>
    Private DocumentTypeID As Integer = 2
    Private ROPOAction As Integer = 2

    ''' <summary>
    ''' Starts at 0 on each request, and unlike the hdfAuthoizeWindows hidden field above, this
    ''' field keeps no value across a postback.
    ''' </summary>
    Private propertyAuthoizeWindows As Integer = 0

    ''' <summary>
    ''' Const values are fixed at compile time. A cell spanning COLSPAN_COMPAREFORM covers 12 − 9 =
    ''' 3 more columns than one spanning COLSPAN_NORMALFORM.
    ''' </summary>
    Private Const COLSPAN_NORMALFORM As Integer = 9
    Private Const COLSPAN_COMPAREFORM As Integer = 12

#End Region

    ''' <summary>
    ''' The body is empty. VB runs the base Page constructor and then the field initializers above,
    ''' so objDB, objCnn, xUtilsFunc, formatObject, Zero and ListLangData already exist when it
    ''' returns.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
