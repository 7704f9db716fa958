Imports System
Imports System.Globalization
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI

Imports ProMiseLanguage
Imports POSInventoryPOROModule
Imports POSMySQL.POSControl
Imports ClsWebInventory

Partial Class Inventory_ReceiveFromPO
    Inherits System.Web.UI.Page

#Region "Display Document Detail"

    ''' <summary>
    ''' Renders the detail table of a normal document. The line being edited is taken out of the
    ''' list and loaded into the edit controls. Lines before it go to tr1 and lines after it to tr2,
    ''' so the edit row sits in its place between them.
    ''' </summary>
    Private Sub ShowReport_NormalDocument(ByVal actionBy As FocusControl)
        ' cls is appended into every tr tag and is always empty in this method.
        Dim cls As String = "" 'format style row
        Dim DocDetailID As Integer = 0
        Dim isDocDetailIDreference As Integer = 0
        Dim isMaterialDataExist As Boolean = False
        Dim MaterialSearch As String = ""   'Show search material found in list
        Dim MaterialCode As String = ""
        Dim UnitID As Integer = 0
        Dim MaterialAmount As Decimal = 0.0, _
            MaterialDiscount As Decimal = 0.0, _
            PricePerUnit As Decimal = 0.0, _
            MaterialNetPrice As Decimal = 0.0
        Dim MaterialVATType As Integer = 0
        Dim isDiscount As Boolean = False

        Dim i As Integer
        Dim cnt As Integer = 0

        ' isDiscount starts from the discount type currently selected and is only ever set, never
        ' cleared, below. A posted Percent selection therefore still counts when the matched line
        ' has no percent discount.
        If ddlDiscount.SelectedValue = EnumDiscountType.Percent Then
            isDiscount = True
        End If

        DisplayDocumentHeaderAndSummary(docROData)

        Dim sTmp1 As New Text.StringBuilder
        Dim sTmp2 As New Text.StringBuilder

        ' Delete is enabled only when the document has at least one line.
        If (docROData.DocDetailList.Count > 0) Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If

        If docROData.DocDetailList.Count > 0 Then
            ' Choosing the line to edit: with selMaterial on the initial load the ID is -1, so no
            ' line is pulled out and the chosen material fills the edit row instead. Otherwise
            ' ModeEdit supplies DocDetailID from the query string; with neither, it stays 0.
            If Not Request.QueryString("selMaterial") Is Nothing Then
                Select Case actionBy
                    Case FocusControl.Initail
                        DocDetailID = -1
                    Case Else
                        If Not Request.QueryString("ModeEdit") Is Nothing Then
                            DocDetailID = Request.QueryString("DocDetailID") ' MODE == 1 this case.
                        End If
                End Select
            Else
                If Not Request.QueryString("ModeEdit") Is Nothing Then
                    DocDetailID = Request.QueryString("DocDetailID") ' MODE == 1 this case.
                End If
            End If

            ' The discount type is reset to amount before scanning. A matched line with zero
            ' discount, or no match at all, therefore leaves the amount type selected.
            ddlDiscount.SelectedValue = EnumDiscountType.Daft
            For i = 0 To docROData.DocDetailList.Count - 1
                ' isDocDetailIDreference becomes -1 at the match and never goes back, which routes
                ' all later rows into sTmp2. Example: five lines, editing index 2. Indexes 0 and 1
                ' go to tr1, index 2 fills the edit controls with hdfIndexList set to 2, and
                ' indexes 3 and 4 go to tr2.
                If DocDetailID = docROData.DocDetailList(i).DocDetailID Then
                    isMaterialDataExist = True
                    MaterialCode = docROData.DocDetailList(i).MaterialCode
                    UnitID = docROData.DocDetailList(i).UnitID
                    MaterialVATType = docROData.DocDetailList(i).MaterialVATType
                    MaterialAmount = docROData.DocDetailList(i).Amount
                    PricePerUnit = docROData.DocDetailList(i).PricePerUnit
                    ' When both discounts are set, the amount discount wins. The percent is used
                    ' only when the amount discount is zero.
                    If docROData.DocDetailList(i).DiscountAmount > 0 Then
                        MaterialDiscount = docROData.DocDetailList(i).DiscountAmount
                        ddlDiscount.SelectedValue = EnumDiscountType.Daft
                    ElseIf docROData.DocDetailList(i).DiscountPercent > 0 Then
                        MaterialDiscount = docROData.DocDetailList(i).DiscountPercent
                        ddlDiscount.SelectedValue = EnumDiscountType.Percent
                        isDiscount = True
                    End If
                    MaterialNetPrice = docROData.DocDetailList(i).MaterialNetPrice
                    isDocDetailIDreference = -1
                    hdfIndexList.Value = i
                Else
                    If docROData.DocumentStatus = EnumDocumentStatus.Draft Then
                        'No  Checkbox  MaterilCode   ItemName    Amount  Unit    PricePerUnit    Discount    VAT %   VAT
                    End If
                    If isDocDetailIDreference > -1 Then
                        ' cnt alternates the row1 and row0 classes across both builders and skips
                        ' the edited line, so the stripes continue unbroken around the edit row.
                        If cnt = 0 Then
                            sTmp1.Append("<tr class=""row1""" & cls & ">")
                            cnt = 1
                        Else
                            sTmp1.Append("<tr class=""row0""" & cls & ">")
                            cnt = 0
                        End If
                        ' The number column shows i + 1, the position in the full list. With index
                        ' 2 edited, the rows read 1, 2, then 4, 5.
                        sTmp1.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")
                        ' Each checkbox carries its line's DocDetailID as value under the shared
                        ' name chk.
                        sTmp1.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docROData.DocDetailList(i).DocDetailID & """></td>")

                        ' Only draft documents link the material code back here with Action=3 and
                        ' ModeEdit=1, which reloads the page with that line in the edit row. Other
                        ' statuses show plain text.
                        If docROData.DocumentStatus = EnumDocumentStatus.Draft Then
                            sTmp1.Append("<td style=""text-align:left;""><a href=""ReceiveFromPO.aspx?Action=3&ModeEdit=1&DocDetailID=" & docROData.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & docROData.DocDetailList(i).MaterialCode & "</a></td>")
                        Else
                            sTmp1.Append("<td style=""text-align:left;"">" & docROData.DocDetailList(i).MaterialCode & "</td>")
                        End If
                        sTmp1.Append(" <td style=""text-align:left;"">" & docROData.DocDetailList(i).MaterialName & "</td>")
                        sTmp1.Append("<td style=""text-align:center;"">" & docROData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        sTmp1.Append("<td style=""text-align:left;"">" & docROData.DocDetailList(i).UnitName & "</td>")
                        sTmp1.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        sTmp1.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        ' The VAT type is shown as a letter: N for none, E for exclude, V for
                        ' include.
                        Select Case docROData.DocDetailList(i).MaterialVATType
                            Case EnumVatType.None
                                sTmp1.Append("<td style=""text-align:center;"">N</td>")
                            Case EnumVatType.Exclude
                                sTmp1.Append("<td style=""text-align:center;"">E</td>")
                            Case EnumVatType.Include
                                sTmp1.Append("<td style=""text-align:center;"">V</td>")
                        End Select
                        ' For VAT-included lines the shown total adds MaterialVAT to
                        ' MaterialNetPrice, so 100.00 net with 7.00 VAT shows 107.00. Other lines
                        ' show the net price alone.
                        If docROData.DocDetailList(i).MaterialVATType = EnumVatType.Include Then
                            sTmp1.Append("<td style=""text-align:right;"">" & (docROData.DocDetailList(i).MaterialVAT + docROData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            sTmp1.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        sTmp1.Append("<td>")
                        sTmp1.Append("</td>")
                        sTmp1.Append("</tr>")
                    Else
                        'No  Checkbox  MaterilCode   ItemName    Amount  Unit    PricePerUnit    Discount    VAT %   VAT
                        If cnt = 0 Then
                            sTmp2.Append("<tr class=""row1""" & cls & ">")
                            cnt = 1
                        Else
                            sTmp2.Append("<tr class=""row0""" & cls & ">")
                            cnt = 0
                        End If
                        ' Same markup as the first builder, for lines after the edited one.
                        sTmp2.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")
                        sTmp2.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docROData.DocDetailList(i).DocDetailID & """></td>")

                        If docROData.DocumentStatus = EnumDocumentStatus.Draft Then
                            sTmp2.Append("<td style=""text-align:left;""><a href=""ReceiveFromPO.aspx?Action=3&ModeEdit=1&DocDetailID=" & docROData.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & docROData.DocDetailList(i).MaterialCode & "</a></td>")
                        Else
                            sTmp2.Append("<td style=""text-align:left;"">" & docROData.DocDetailList(i).MaterialCode & "</td>")
                        End If
                        sTmp2.Append(" <td style=""text-align:left;"">" & docROData.DocDetailList(i).MaterialName & "</td>")
                        sTmp2.Append("<td style=""text-align:center;"">" & docROData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        sTmp2.Append("<td style=""text-align:left;"">" & docROData.DocDetailList(i).UnitName & "</td>")
                        sTmp2.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        sTmp2.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Select Case docROData.DocDetailList(i).MaterialVATType
                            Case EnumVatType.None
                                sTmp2.Append("<td style=""text-align:center;"">N</td>")
                            Case EnumVatType.Exclude
                                sTmp2.Append("<td style=""text-align:center;"">E</td>")
                            Case EnumVatType.Include
                                sTmp2.Append("<td style=""text-align:center;"">V</td>")
                        End Select
                        If docROData.DocDetailList(i).MaterialVATType = EnumVatType.Include Then
                            sTmp2.Append("<td style=""text-align:right;"">" & (docROData.DocDetailList(i).MaterialVAT + docROData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            sTmp2.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        sTmp2.Append("<td>")
                        sTmp2.Append("</td>")
                        sTmp2.Append("</tr>")
                    End If
                End If
            Next
        End If
        'End Of for next loop document detail
        If docROData.DocumentStatus <> EnumDocumentStatus.Draft Then
            trEdit.Style.Add("display", "none")
        End If

        '======================================
        '   Clear Text
        '======================================     
        tr1.Text = sTmp1.ToString
        ' Both fragments are always assigned, even when empty, so rows from an earlier render are
        ' replaced.
        tr2.Text = sTmp2.ToString
        ' When an edited line was found, its material is looked up by code for the name and ID,
        ' and the edit controls are filled from the stored line.
        If isMaterialDataExist Then

            Dim MaterialData As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(MaterialCode, MaterialSearch)
            If MaterialData.Count > 0 Then
                btnSaveMaterial.Disabled = False
                txtCode.Text = MaterialCode
                txtAmount.Text = MaterialAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = MaterialData(0).MaterialName
                lbMaterialName.ForeColor = Drawing.Color.Black
                txtDiscount.Text = MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC)
                ' UnitName gets FocusControl.Price and the line's UnitID, with the shop ID taken
                ' straight from the query string.
                UnitName(FocusControl.Price, DocDetailID, MaterialData(0).MaterialID, UnitID, Request.QueryString("DocumentShopID"))
                txtDiscount.Text = MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC)
                ddlVAT.SelectedValue = MaterialVATType
                ' After a change to amount, price, discount or VAT, a numeric price typed in the
                ' box replaces the stored price in the total. Otherwise the stored price is
                ' written back into the box. Either way the total is recomputed, not copied from
                ' the stored line.
                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.VAT
                        If IsNumeric(txtPricePerUnit.Text) Then PricePerUnit = txtPricePerUnit.Text
                        MaterialNetPrice = objInv.CalculateMaterialTotalPrice(MaterialAmount, PricePerUnit, MaterialDiscount, isDiscount, MaterialVATType)
                    Case Else
                        txtPricePerUnit.Text = PricePerUnit
                        MaterialNetPrice = objInv.CalculateMaterialTotalPrice(MaterialAmount, PricePerUnit, MaterialDiscount, isDiscount, MaterialVATType)
                End Select

                ' lbTotal is set only when the material lookup finds a match; otherwise it keeps
                ' its previous text.
                lbTotal.Text = MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC)
            End If

            '======================================
            '   Set Focus
            '======================================  

            Select Case actionBy
                ' Focus moves to the control after the one just changed. Amount goes to price,
                ' price to discount, discount to discount type, discount type to VAT, and unit to
                ' discount. VAT goes to the save button, but only when Action equals Add or Edit.
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    If Not Request.QueryString("Action") Is Nothing Then
                        If Request.QueryString("Action") = EnumReceiveStockDocumentStatus.Add Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = EnumReceiveStockDocumentStatus.Edit Then
                            btnSaveMaterial.Focus()
                        End If
                    End If
                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select
        Else
            ' No line is being edited. When returning from the material search with selMaterial,
            ' the material named by MaterialCode fills the edit row as a new line, with its
            ' AddAmount as quantity, zero discount and its own tax type.
            If Not Request.QueryString("selMaterial") Is Nothing And actionBy = FocusControl.Initail Then
                Dim MaterialData As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(Request.QueryString("MaterialCode"), MaterialSearch)
                If MaterialData.Count > 0 Then
                    btnSaveMaterial.Disabled = False

                    txtCode.Text = Request.QueryString("MaterialCode")
                    lbMaterialName.Text = MaterialData(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    txtAmount.Text = MaterialData(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ddlVAT.SelectedValue = MaterialData(0).MaterialTaxType
                    ' A new line passes unit -1 and FocusControl.Code. The price is read from
                    ' txtPricePerUnit only after this call, so the total uses whatever price the
                    ' unit lookup left in the box.
                    UnitName(FocusControl.Code, DocDetailID, MaterialData(0).MaterialID, -1, Request.QueryString("DocumentShopID"))
                    ' The text boxes are parsed back to decimals, and a non-numeric box leaves its
                    ' variable at 0. An empty price box, for example, gives a total computed with
                    ' price 0.
                    If IsNumeric(txtAmount.Text) Then MaterialAmount = CDec(txtAmount.Text)
                    If IsNumeric(txtPricePerUnit.Text) Then PricePerUnit = CDec(txtPricePerUnit.Text)
                    If IsNumeric(txtDiscount.Text) Then MaterialDiscount = CDec(txtDiscount.Text)
                    ddlVAT.SelectedValue = MaterialData(0).MaterialTaxType
                    MaterialNetPrice = objInv.CalculateMaterialTotalPrice(MaterialAmount, PricePerUnit, MaterialDiscount, isDiscount, MaterialData(0).MaterialTaxType)

                    lbTotal.Text = MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    ' For an unknown code, saving is disabled, the name shows "No Data" in red,
                    ' and quantity, discount and price are reset to zero with the total cleared.
                    btnSaveMaterial.Disabled = True

                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    UnitName(FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If

            Else
                ' With neither an edited line nor a newly selected material, only the focus chain
                ' runs.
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
                        If Not Request.QueryString("Action") Is Nothing Then
                            If Request.QueryString("Action") = EnumReceiveStockDocumentStatus.Add Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = EnumReceiveStockDocumentStatus.Edit Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fills the header fields, status text, detail buttons, summary totals and audit footer from
    ''' one document record.
    ''' </summary>
    Private Sub DisplayDocumentHeaderAndSummary(ByVal dData As Document_Data)
        Dim k As Integer


        ' Status -1 shows a dash. Any other status is looked up by value in the language-specific
        ' status list; if no entry matches, the label keeps its previous text.
        If dData.DocumentStatus = -1 Then
            lbDocumentStatus.Text = "-"
        Else
            Dim liData As List(Of ListItem_Data) = Documents.Status(langID)
            If liData.Count > 0 Then
                For k = 0 To liData.Count - 1
                    If liData(k).Value = dData.DocumentStatus Then
                        lbDocumentStatus.Text = liData(k).Text
                        Exit For
                    End If
                Next
            End If
        End If

        ' For statuses above 0, the shop info and date lists are rebuilt around the document's
        ' date. For other statuses, only the shop and vendor selections are set.
        If dData.DocumentStatus > 0 Then
            ShopInfo(dData.DocumentShopID)

            ShowYear(dData.DocumentDate.Year)
            ShowMonth(dData.DocumentDate.Month)
            ShowDay(dData.DocumentDate.Day)

            ddlVendorGroup.SelectedValue = dData.VendorGroupID
            ' The vendor list is rebuilt for the document's group and group shop before VendorID
            ' is selected, so that value can be present in the list.
            ShowVendor(dData.VendorGroupID, dData.VendorGroupShopID)
            ddlVendor.SelectedValue = dData.VendorID
            ddlInv.SelectedValue = dData.DocumentShopID
        Else
            ddlInv.SelectedValue = dData.DocumentShopID
            ddlVendorGroup.SelectedValue = dData.VendorGroupID
            ShowVendor(dData.VendorGroupID, dData.VendorGroupShopID)
            ddlVendor.SelectedValue = dData.VendorID
        End If

        lbDocumentName.Text = dData.DocumentTypeName
        lbDocumentNumber.Text = dData.DocumentNumber
        lbDocumentRef.Text = dData.DocumentRefNumber

        ' DocumentDate = Nothing compares against the default DateTime, so a document without a
        ' date shows today.
        If dData.DocumentDate = Nothing Then
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = dData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = dData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = dData.DocumentDate.Year
        End If
        txtInvoice.Text = dData.DocumentRefNumber
        txtNote.Text = dData.DocumentNote

        ' Action in the query string chooses the detail buttons. Edit shows cancel and hides
        ' delete; Add and any other value show delete and hide cancel. With no Action, visibility
        ' is left as it was.
        If Not Request.QueryString("Action") Is Nothing Then
            Select Case Request.QueryString("Action")
                Case EnumReceiveStockDocumentStatus.Add
                    btnSaveMaterial.Visible = True
                    btnDelete.Visible = True
                    btnCancelMaterial.Visible = False
                Case EnumReceiveStockDocumentStatus.Edit
                    btnSaveMaterial.Visible = True
                    btnDelete.Visible = False
                    btnCancelMaterial.Visible = True
                Case Else
                    btnSaveMaterial.Visible = True
                    btnDelete.Visible = True
                    btnCancelMaterial.Visible = False
            End Select
        End If

        '======================================
        '   Check box in document detail header
        '====================================== 
        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"

        '======================================
        '   Material button in document add material
        '====================================== 

        bts.InnerHtml = "<button id=""btnSearchMaterial"" type=""button"" runat=""server"" style=""width: 100%;"" onclick=""JavaScript: newWindow = window.open( '../Inventory/SearchMaterials.aspx?Action=" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("Action")))) & "&RequestFormID=ReceiveFromPO&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "', '', 'width=800,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">...</button>"

        '======================================
        '   Summary of invoice 
        '====================================== 
        If dData.DocumentStatus >= 1 Then
            ' Totals are written only for status 1 or higher. For lower statuses the summary
            ' labels keep whatever they held.
            lbSubTotal.Text = dData.DocSummary.SubTotal.ToString(formatObject.CurrencyFormat, InvC)
            lbDiscount.Text = dData.DocSummary.Discount.ToString(formatObject.CurrencyFormat, InvC)
            lbNetPrice.Text = dData.DocSummary.NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            lbTotalVAT.Text = dData.DocSummary.TotalVAT.ToString(formatObject.CurrencyFormat, InvC)
            lbGrandTotal.Text = dData.DocSummary.GrandTotal.ToString(formatObject.CurrencyFormat, InvC)
        End If

        ' The footer cell spans 15 columns for the compare form and 11 for the normal form,
        ' matching each table's width.
        Dim colspan As Integer
        If docTypeProperty.IsUseCompareForm Then
            colspan = 15
        Else
            colspan = 11
        End If

        Dim tmp As New Text.StringBuilder

        tmp.Append("<tfoot>")
        tmp.Append("<tr style=""height:25px;"">")
        tmp.Append("<td colspan=""" & colspan & """>")
        tmp.Append("<div class=""pagination"">")

        ' Each audit entry (created, updated, approved, cancelled) appears only when its staff ID
        ' is positive, with the display text from StaffInfo.
        If dData.InsertStaffID > 0 Then
            tmp.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(dData.InsertStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If dData.UpdateStaffID > 0 Then
            tmp.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(dData.UpdateStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If dData.ApproveDocStaffID > 0 Then
            tmp.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(dData.ApproveDocStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If dData.CancelStaffID > 0 Then
            tmp.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(dData.CancelStaffID) & "</span> &nbsp;&nbsp;")
        End If

        tmp.Append("</div>")
        tmp.Append("</td>")
        tmp.Append("</tr>")
        tmp.Append("</tfoot>")

        ' ft receives the whole tfoot markup as one string, replacing any earlier footer.
        ft.Text = tmp.ToString
    End Sub


End Class
