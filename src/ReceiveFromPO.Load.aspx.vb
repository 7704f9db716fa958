Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Web
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeLanguage.pRoMiSeLanguage
Imports ClsWebInventory
Imports ClsWebInventory.InventoryUtil
Imports ClsWebInventory.Documents
Imports ClsWebInventory.Shops

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class Inventory_ReceiveFromPO
    Inherits System.Web.UI.Page

    'ประกาศตัวแปรต่างๆ
    '---------------------------- Class Variable ------------------------------

    '---------------------------- End Class Variable ------------------------------

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Every branch needs a signed-in user. Anonymous requests fall through to the logout
        ' redirect at the end, and Response.Redirect ends the response there, so nothing else runs
        ' for them.
        If User.Identity.IsAuthenticated Then

            ClickOnceButton(Me.Page, btnSaveMaterial)

            objCnn = objDB.EstablishConnection()

            ' LangID, StaffID and StaffRoleID must each be present and numeric. A missing or
            ' non-numeric value sends the user to logout, and because Redirect ends the response,
            ' the code below only runs once all three are parsed.
            If Request.QueryString("LangID") IsNot Nothing And IsNumeric(Request.QueryString("LangID")) Then
                langID = CInt(Request.QueryString("LangID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffID") IsNot Nothing And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = CInt(Request.QueryString("StaffID"))
            Else
                Response.Redirect("../logout.aspx")
            End If
            '---------------------------------'

            If Request.QueryString("StaffRoleID") IsNot Nothing And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            ' This query-string suffix is appended to every link and redirect the page builds: the
            ' row links, the Action=4 redirect and the material search popup. It carries the
            ' language, staff, role, document type and inventory context across navigation. It
            ' starts with an ampersand, so it must follow an existing parameter.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")

            Dim responseMsg As String
            Dim shopList As List(Of Shop_Data)

            responseMsg = ""
            shopList = New List(Of Shop_Data)
            ' On every load this is called with a newly created empty shop list and an empty
            ' message. responseMsg is reused below as the out-message for loading or creating a
            ' document.
            InventoryDefault(objDB, objCnn, staffRoleID, shopList, responseMsg)

            ' The inventory ID is needed before the module object below, which receives it in its
            ' constructor.
            InvId = CInt(Request.QueryString("InvenID"))
            docROCompareData = New POSInventoryPOROModule.DocumentWithCompareMaterial_Data
            docROData = New POSInventoryPOROModule.Document_Data

            ' The module object must exist before InitialDocumentFormFromDocumentTypeProperty,
            ' which reads the document type property and the edit and authorise flags from it.
            ' That property must in turn be loaded before SetLanguage, which reads
            ' IsUseCompareForm and CanReceiveAmountUpToPercent from it.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

            '---------------------------- Init Document Form ------------------------------
            InitialDocumentFormFromDocumentTypeProperty()

            '---------------------------- End Init Document Form ------------------------------
            SetLanguage()
            xUtilsFunc.FormatParam(Me.formatObject, langID, objCnn)
            ' A fixed en-US culture is used for every ToString on amounts and prices, so numbers
            ' render with a dot as decimal separator whatever the server culture is.
            InvC = New System.Globalization.CultureInfo("en-US")
            ' Dropdowns are filled and documents loaded only on the first GET. On postbacks the
            ' controls keep their posted state.
            If Not (Page.IsPostBack) Then

                ' Each date list is filled first and then set to today, so a new document defaults
                ' to the current date.
                ShowYear(0)
                Me.RdoDocs_DdlYear.SelectedValue = Now.Year
                ShowMonth(0)
                Me.RdoDocs_DdlMonth.SelectedValue = Now.Month
                ShowDay(0)
                Me.RdoDocs_DdlDay.SelectedValue = Now.Day
                ShopInfo(0)

                Me.ddlInv.SelectedValue = InvId

                ' The vendor list depends on the chosen vendor group, so groups are filled first
                ' and vendors are built for whichever group ends up selected.
                ShowVendorGroup()
                ShowVendor(Me.ddlVendorGroup.SelectedValue, InvId)
                ' This flag stays True whenever no document gets loaded here, so the page can fall
                ' back to CheckForWorkingDocument below. Only a successful load clears it.
                Dim isCheckForWorkingDoc As Boolean = True
                If Not (Request.QueryString("Action") Is Nothing) Then
                    If IsNumeric(Request.QueryString("Action")) Then

                        ' Action 1 loads a document, passing the old document shop and ID, but
                        ' only when DocumentID is positive. Unlike actions 2 and 3, a failed load
                        ' here writes no message.
                        If CDbl(Request.QueryString("Action")) = 1 Then
                            If CDbl(Request.QueryString("DocumentID")) > 0 Then
                                If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), responseMsg) Then
                                    Call DisableButton()
                                    ShowReport(FocusControl.Initail)
                                    isCheckForWorkingDoc = False
                                Else
                                    isCheckForWorkingDoc = True
                                End If
                            Else
                                isCheckForWorkingDoc = True
                            End If
                        Else
                            ' Action 2 is the target of the redirect after a document is created.
                            ' Unless ModeEdit is present, the cursor goes to the material code box
                            ' so the first item can be typed at once.
                            If CDbl(Request.QueryString("Action")) = 2 Then
                                If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), responseMsg) Then
                                    Call DisableButton()
                                    ShowReport(FocusControl.Initail)


                                    If Not (Request.QueryString("ModeEdit") Is Nothing) Then
                                    Else
                                        txtCode.Focus()
                                    End If
                                    isCheckForWorkingDoc = False

                                Else
                                    msgResponse.Text = responseMsg
                                    isCheckForWorkingDoc = True
                                End If
                            Else
                                ' Action 3 is what the material code links in draft rows use. It
                                ' loads the document with 0 for both old-document IDs and only
                                ' acts when ModeEdit is present; otherwise the flag stays True.
                                If CDbl(Request.QueryString("Action")) = 3 Then
                                    If Not (Request.QueryString("ModeEdit") Is Nothing) Then
                                        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), 0, 0, responseMsg) Then
                                            Call DisableButton()
                                            ShowReport(FocusControl.Initail)

                                            isCheckForWorkingDoc = False

                                        Else
                                            msgResponse.Text = responseMsg
                                            isCheckForWorkingDoc = True
                                        End If
                                    End If
                                Else
                                    ' Action 4 creates the document, then redirects to Action 2
                                    ' using the IDs held in the hidden fields, so the detail is
                                    ' shown by a fresh GET. Redirect ends the response, so the
                                    ' flag only matters when creation fails.
                                    If CDbl(Request.QueryString("Action")) = 4 Then 'เพิ่มเพื่อ New Call Enter To Detail
                                        If CreateNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentStatus")), responseMsg) Then
                                            Response.Redirect("ReceiveFromPO.aspx?Action=2&DocumentID=" + hdfDocumentID.Value + "&DocumentShopID=" + hdfDocumentShopID.Value + pms_url)
                                        Else
                                            msgResponse.Text = responseMsg
                                            isCheckForWorkingDoc = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' This is reached when a numeric Action loaded nothing, and also for a
                    ' non-numeric Action, since the flag starts True.
                    If isCheckForWorkingDoc Then
                        CheckForWorkingDocument(staffID, responseMsg)
                    End If
                Else
                    ' With no Action at all, the page looks for a document this staff member is
                    ' working on.
                    CheckForWorkingDocument(staffID, responseMsg)
                End If
            End If
        Else
            Response.Redirect("../logout.aspx")
        End If

    End Sub

#Region "Initial New Document From Document Type Property"

    ''' <summary>
    ''' Sets which controls and columns the form shows from the document type property. It must run
    ''' before SetLanguage and ShowReport, which branch on the same property.
    ''' </summary>
    Private Sub InitialDocumentFormFromDocumentTypeProperty()
        Me.docTypeProperty = Me.objInv.GetDocumentTypePropertyData(Me.DocumentTypeID)
        ' Template-only types hide the create button through CSS, so it stays in the markup but is
        ' not shown.
        If Me.docTypeProperty.NewDocumentOnlyFromTemplate Then
            Me.btnCreateDocument.Style.Add("display", "none")
        End If
        ' When only the amount may be edited, the price and discount inputs are disabled, so the
        ' edit row accepts quantity changes only.
        If Me.docTypeProperty.CanEditDocDetailOnlyAmount = 1 Then
            Me.txtPricePerUnit.Enabled = False
            Me.txtDiscount.Enabled = False
            Me.ddlDiscount.Enabled = False
        End If
        ' Normal form: the PO quantity and total columns are hidden, and the summary cells span
        ' COLSPAN_NORMALFORM columns. Materials can be typed by code or picked with the search
        ' button.
        If Not Me.docTypeProperty.IsUseCompareForm Then
            Me.thPOAmount.Style.Add("display", "none")
            Me.thPOOriginalAmount.Style.Add("display", "none")
            Me.thPOTotalPrice.Style.Add("display", "none")

            Me.tdPOAmount.Style.Add("display", "none")
            Me.tdPOOriginalAmount.Style.Add("display", "none")
            Me.tdTotalPO.Style.Add("display", "none")
            Me.lblOriginalPOAmount.Style.Add("display", "none")
            Me.lblPOAmount.Style.Add("display", "none")
            Me.lblTotalPO.Style.Add("display", "none")

            Me.tdDocumentSubTotal.ColSpan = COLSPAN_NORMALFORM
            Me.tdDocumentDiscount.ColSpan = COLSPAN_NORMALFORM
            Me.tdDocumentNetPrice.ColSpan = COLSPAN_NORMALFORM
            Me.tdDocumentTotalVAT.ColSpan = COLSPAN_NORMALFORM
            Me.tdDocumentGrandTotal.ColSpan = COLSPAN_NORMALFORM
            Me.txtCode.Enabled = True
            Me.bts.Visible = True

        Else
            ' Compare form: the original PO quantity and PO total columns are shown, while the
            ' last-PO quantity column stays hidden. Code entry and the search button are switched
            ' off, so lines cannot be added by code or search.
            Me.thPOOriginalAmount.Style.Add("display", "")
            Me.thPOTotalPrice.Style.Add("display", "")

            Me.tdPOOriginalAmount.Style.Add("display", "")
            Me.tdTotalPO.Style.Add("display", "")
            Me.lblOriginalPOAmount.Style.Add("display", "")
            Me.lblTotalPO.Style.Add("display", "")
            Me.SetDisplayLastPOAmountColumn(False)
            Me.txtCode.Enabled = False
            Me.bts.Visible = False

        End If
        If Not Me.objInv.CanEditMultipleDocDetail Then
            Me.cmdEditMultipleDocDetail.Style.Add("display", "none")
        End If

        ' The flag is copied to a hidden field as 1 or 0, so its value is posted with the form and
        ' readable by page script.
        If Me.objInv.AuthorizeWindowWhenApproveDocument = True Then
            Me.propertyAuthoizeWindows = 1
        Else
            Me.propertyAuthoizeWindows = 0
        End If
        If Me.propertyAuthoizeWindows = 1 Then
            Me.hdfAuthoizeWindows.Value = 1
        Else
            Me.hdfAuthoizeWindows.Value = 0
        End If
    End Sub
    ''' <summary>
    ''' Shows or hides the last-PO quantity column. When shown, the summary cells widen to
    ''' COLSPAN_COMPAREFORM; when hidden, they are set to 11, so the summary rows stay aligned with
    ''' the visible columns.
    ''' </summary>
    Private Sub SetDisplayLastPOAmountColumn(ByVal isDisplayColumn As Boolean)
        If isDisplayColumn Then
            Me.thPOAmount.Style.Add("display", "")
            Me.tdPOAmount.Style.Add("display", "")
            Me.lblPOAmount.Style.Add("display", "")
            Me.tdDocumentSubTotal.ColSpan = COLSPAN_COMPAREFORM
            Me.tdDocumentDiscount.ColSpan = COLSPAN_COMPAREFORM
            Me.tdDocumentNetPrice.ColSpan = COLSPAN_COMPAREFORM
            Me.tdDocumentTotalVAT.ColSpan = COLSPAN_COMPAREFORM
            Me.tdDocumentGrandTotal.ColSpan = COLSPAN_COMPAREFORM
        Else
            Me.thPOAmount.Style.Add("display", "none")

            Me.tdPOAmount.Style.Add("display", "none")
            Me.lblPOAmount.Style.Add("display", "none")
            Me.tdDocumentSubTotal.ColSpan = 11
            Me.tdDocumentDiscount.ColSpan = 11
            Me.tdDocumentNetPrice.ColSpan = 11
            Me.tdDocumentTotalVAT.ColSpan = 11
            Me.tdDocumentGrandTotal.ColSpan = 11
        End If
    End Sub

#End Region

#Region "Set Language"
    ''' <summary>
    ''' Fills button and label texts from Resources\Language02.xml for the current language.
    ''' ListLangInfo is called for section 1 (toolbar), 2 (header), 3 (detail), 4 (footer) and 5
    ''' (messages), and each returned list is read by fixed position.
    ''' </summary>
    Sub SetLanguage()

        ' Any exception, such as a list shorter than an index read below, is swallowed. Every
        ' assignment after the failing one is skipped, and those controls keep their markup text.
        Try
            Dim xmlFile As String
            Dim xmlFolder As String
            Dim lang_counter As Integer = 0

            xmlFile = "Language02.xml"

            '-----Get language
            xmlFolder = Request.PhysicalApplicationPath
            xmlFolder = xmlFolder & "\Resources\"
            xmlFolder = xmlFolder & xmlFile
            'get lang tool
            ListLangData = ListLangInfo(10002, 1, -1, langID, xmlFolder)

            Me.btnCreateDocument.InnerText = ListLangData(0).Lang
            Me.btnSeachDocument.InnerText = ListLangData(1).Lang
            Me.btnSave.InnerText = ListLangData(2).Lang
            Me.btnAppove.InnerText = ListLangData(3).Lang
            Me.btnCancelDocment.InnerText = ListLangData(4).Lang
            Me.btnPrint.InnerText = ListLangData(5).Lang
            Me.btnSaveMaterial.InnerText = ListLangData(6).Lang
            Me.btnCancelMaterial.InnerText = ListLangData(7).Lang
            Me.btnDelete.InnerText = ListLangData(8).Lang
            Me.btnFinishDocument.Text = ListLangData(9).Lang
            ' GetLangText takes a default text for entries that may be missing from the list.
            ' Plain ListLangData(n) indexing has no such fallback.
            Me.cmdEditMultipleDocDetail.InnerText = GetLangText(ListLangData, 10, "Edit Multiple Detail")
            '-----End Set Tool bar
            '----Get Header
            ListLangData = ListLangInfo(10002, 2, -1, langID, xmlFolder)
            Me.lb1.Text = ListLangData(0).Lang
            Me.lb2.Text = ListLangData(1).Lang
            Me.lb3.Text = ListLangData(2).Lang
            Me.lb4.Text = ListLangData(3).Lang
            Me.lb5.Text = ListLangData(4).Lang
            Me.lb6.Text = ListLangData(5).Lang
            Me.lb7.Text = ListLangData(6).Lang
            Me.lb8.Text = ListLangData(7).Lang
            Me.lb11.Text = ListLangData(10).Lang

            Me.lt.Text = ListLangData(11).Lang

            '----End Set LanguageHeader 

            '----Get Detail
            ListLangData = ListLangInfo(10002, 3, -1, langID, xmlFolder)
            Me.lh1.Text = ListLangData(0).Lang
            Me.lh2.Text = ListLangData(1).Lang
            Me.lh4.Text = ListLangData(3).Lang
            Me.lh5.Text = ListLangData(4).Lang
            Me.lh6.Text = ListLangData(5).Lang
            Me.lh7.Text = ListLangData(6).Lang
            ' The compare form labels the quantity and total columns as RO values, because the PO
            ' values get their own columns there.
            If Me.docTypeProperty.IsUseCompareForm Then
                Me.lblAmount.Text = GetLangText(ListLangData, 9, "Qty(RO)")
                Me.lh8.Text = GetLangText(ListLangData, 10, "Total (RO)")
            Else
                Me.lblAmount.Text = ListLangData(2).Lang
                Me.lh8.Text = ListLangData(7).Lang
            End If
            Me.lblPOOriginalAmount.Text = GetLangText(ListLangData, 8, "Qty(PO)")
            ' The trailing # marks the last-PO RO column header apart from the plain RO quantity
            ' header.
            Me.lblPOAmount.Text = GetLangText(ListLangData, 9, "Qty (RO)") + "#"
            Me.lblPOTotalPrice.Text = GetLangText(ListLangData, 11, "Total (PO)")

            '----End Set Language Detail        

            '----Get Footer
            ListLangData = ListLangInfo(10002, 4, -1, langID, xmlFolder)
            Me.lf1.Text = ListLangData(0).Lang
            Me.lf2.Text = ListLangData(1).Lang
            Me.lf3.Text = ListLangData(2).Lang
            Me.lf4.Text = ListLangData(3).Lang
            Me.lf5.Text = ListLangData(4).Lang

            ListLangData = ListLangInfo(10002, 5, -1, langID, xmlFolder)
            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang
            msgCheckMaterial = ListLangData(4).Lang
            msgCloseDocument = ListLangData(5).Lang
            ' The message puts the document type's CanReceiveAmountUpToPercent between two
            ' language texts. For example, a limit of 10 gives the first text, a space, 10, a
            ' space, then the second text.
            Me.msgReceiveUpToAmount = GetLangText(ListLangData, 6, "ระบบไม่อนุญาตให้รับสินค้าเกิน") & " " & Me.docTypeProperty.CanReceiveAmountUpToPercent & " " & GetLangText(ListLangData, 7, "% ของจำนวนสั่งซื้อ")

            '----End Set Language Footer
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Show Report"
    ''' <summary>
    ''' IsUseCompareForm decides which renderer fills the detail table. Both rely on the form state
    ''' already set by InitialDocumentFormFromDocumentTypeProperty.
    ''' </summary>
    Private Sub ShowReport(ByVal actionBy As FocusControl)

        If Me.docTypeProperty.IsUseCompareForm Then
            Me.ShowReport_CompareDocument(actionBy)
        Else
            Me.ShowReport_NormalDocument(actionBy)
        End If

    End Sub

#End Region

End Class
