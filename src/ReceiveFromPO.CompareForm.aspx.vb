' Builds the comparison screen for receiving goods against purchase orders. Each line of
' docROCompareData is rendered as an HTML table row that sets the received amount and prices
' beside the PO quantities. A line named in the query string is left out of the tables and loaded
' into the edit panel trEdit instead. Rows before that line go to tr1 and rows after it go to tr2,
' so the panel sits between them. The actionBy argument says which control caused the refresh. It
' decides whether a typed price is kept and which control gets focus next.
Imports POSMySQL.Data
Imports pRoMiSeLanguage.Web
Imports System.Drawing
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports ClsWebInventory
Imports POSInventoryPOROModule
Imports System.Text

Partial Class Inventory_ReceiveFromPO
    Inherits System.Web.UI.Page

#Region "Function Document Compare Amount"
    ''' <summary>
    ''' Renders the document's lines into the literals tr1 and tr2 and prepares trEdit.
    ''' CompareWithMaterialList and MainDocument.DocDetailList are read with the same index i, so
    ''' each index of CompareWithMaterialList needs a matching entry in DocDetailList.
    ''' DisplayDocumentHeaderAndSummary and SetDisplayLastPOAmountColumn are called before any row
    ''' is built, so header, summary and column visibility are set even when the document has no
    ''' lines.
    ''' </summary>
    Public Sub ShowReport_CompareDocument(ByVal actionBy As FocusControl)

        ' Extra style attribute for the current row. It is empty, or it is red text when the
        ' received amount differs from the compared quantity.
        Dim CStyleColor As String = ""
        ' Toggles between 0 and 1 to alternate the row1 and row0 classes. One counter serves both
        ' buffers, so the striping carries on from tr1 into tr2 without restarting.
        Dim rowIndex As Integer = 0
        ' Stays 0 until the selected line has been passed, then becomes -1. Rows met while it is 0
        ' go to sbStrMainBuffer, and rows after the selected line go to sbStrCompareBuffer.
        Dim selectedIndex As Integer = 0
        ' DocDetailID of the line to open in the edit panel. It is -1 when a material was just
        ' picked, and it stays 0 when the query string has no ModeEdit.
        Dim selectedDetailID As Integer = 0

        ' Appended into every tr tag; nothing in this method changes it from empty.
        Dim strStyleMaterialName As String = ""
        Dim strMaterialCode As String = ""
        ' Becomes True only when a line's DocDetailID equals selectedDetailID. It picks between
        ' filling the panel from that line and the new-material path further down.
        Dim isMaterialDataExist As Boolean = False
        Dim strMsg As String = ""
        ' SmallUnitID through NetMaterialTotaltPrice hold the selected line's figures. The loop
        ' copies them in and the code after the loop writes them to the edit panel, so they keep
        ' their zero defaults when no line is selected.
        Dim SmallUnitID As Integer = 0
        Dim mAmount As Decimal = 0
        Dim SmallUnitRatio As Decimal = 0
        Dim mVatType As Integer = 0
        Dim ComparedMaterialTotaltPrice As Decimal = 0
        Dim MaterialTotaltPrice As Decimal = 0
        Dim DiscountAmount As Decimal = 0
        Dim POQty As Decimal = 0
        Dim TotalPO As Decimal = 0
        Dim PricePerUnit As Decimal = 0
        Dim NetMaterialTotaltPrice As Decimal = 0
        ' True when DiscountAmount is a percent rather than an amount; it is passed as such to
        ' CalculateMaterialTotalPrice.
        Dim isDiscount As Boolean = False
        ' Read before the loop; a selected line whose discount is a percent sets it again below.
        If ddlDiscount.SelectedValue = EnumDiscountType.Percent Then
            isDiscount = True
        End If

        'Load Document Header and Summary
        DisplayDocumentHeaderAndSummary(docROCompareData.MainDocument)

        'Load Main Detail
        Dim sbStrMainBuffer As StringBuilder = New StringBuilder()
        ' sbStrMainBuffer ends up in tr1 and sbStrCompareBuffer in tr2. With no selected line
        ' every row lands in sbStrMainBuffer and tr2 is empty.
        Dim sbStrCompareBuffer As StringBuilder = New StringBuilder()

        ' Delete is only enabled while the document has at least one line.
        If docROCompareData.MainDocument.DocDetailList.Count > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If
        If docROCompareData.MainDocument.DocDetailList.Count > 0 Then
            ' With selMaterial on the first load (Initail) a material was just picked, and -1
            ' keeps any existing line from being selected. On any other refresh, or without
            ' selMaterial, the line named by DocDetailID stays selected as long as ModeEdit is
            ' present.
            If Not (Request.QueryString("selMaterial") Is Nothing) Then
                Select Case actionBy
                    Case FocusControl.Initail
                        selectedDetailID = -1
                    Case Else
                        If Not (Request.QueryString("ModeEdit") Is Nothing) Then
                            ' The query text is converted to Integer implicitly: an absent
                            ' DocDetailID gives 0 and a non-numeric one throws.
                            selectedDetailID = Request.QueryString("DocDetailID")
                        End If
                End Select
            Else
                If Not (Request.QueryString("ModeEdit") Is Nothing) Then
                    selectedDetailID = Request.QueryString("DocDetailID")
                End If
            End If


            ' The extra PO quantity column shows only for multiple-PO documents whose
            ' CountNoForCompare is 0 or more than 1. Each row below repeats this same test so its
            ' cells line up with the header.
            Select Case docROCompareData.MainDocument.DocumentRefStatus
                Case EnumDocumentStatus.MultiplePODocumentWaitCompare, EnumDocumentStatus.MultiplePODocumentCompareSuccess
                    Select Case docROCompareData.MainDocument.CountNoForCompare
                        Case 0, Is > 1
                            SetDisplayLastPOAmountColumn(True)
                        Case Else
                            SetDisplayLastPOAmountColumn(False)
                    End Select
                Case Else
                    SetDisplayLastPOAmountColumn(False)
            End Select
            ' Walks every compared material once. Each index either becomes the selected line or
            ' is written as a row into one of the two buffers.
            For i As Integer = 0 To docROCompareData.CompareWithMaterialList.Count - 1

                'Calculate Smal Ratio Unit
                SmallUnitRatio = docROCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio
                ' The quantity the received amount is checked against. For multiple-PO documents
                ' it is UnitSmallAmount times UnitRatio; otherwise it is OriginalDisplayAmount.
                ' Both are rounded by formatting with MaterialQtyFormat and parsing back, so the
                ' check compares what is displayed. For example, UnitSmallAmount 2.5 with
                ' UnitRatio 12 gives 30.
                Dim chkAmountSmall As Decimal

                'Set current compare small amount
                If docROCompareData.MainDocument.DocumentRefStatus = EnumDocumentStatus.MultiplePODocumentWaitCompare Or docROCompareData.MainDocument.DocumentRefStatus = EnumDocumentStatus.MultiplePODocumentCompareSuccess Then
                    chkAmountSmall = CDec((docROCompareData.CompareWithMaterialList(i).MainMaterialData.UnitSmallAmount * SmallUnitRatio).ToString(formatObject.MaterialQtyFormat, InvC))
                Else
                    chkAmountSmall = CDec(docROCompareData.CompareWithMaterialList(i).OriginalDisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC))
                End If


                ' The selected line gets no table row. Its values are captured for the edit panel
                ' instead.
                If selectedDetailID = docROCompareData.MainDocument.DocDetailList(i).DocDetailID Then

                    isMaterialDataExist = True
                    strMaterialCode = docROCompareData.MainDocument.DocDetailList(i).MaterialCode
                    SmallUnitID = docROCompareData.MainDocument.DocDetailList(i).UnitID
                    mVatType = docROCompareData.MainDocument.DocDetailList(i).MaterialVATType

                    ' Both products are formatted to strings and then subtracted, which relies on
                    ' implicit conversion back to numbers. For example, OriginalSmallAmount 10,
                    ' RequestSmallAmount 4 and UnitRatio 2 give 20 - 8 = 12. With chkAmountSmall
                    ' at 8, POQty then becomes 20.
                    TotalPO = (docROCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) - (docROCompareData.CompareWithMaterialList(i).RequestSmallAmount * docROCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC)
                    POQty = chkAmountSmall + TotalPO
                    ' Stores the selected line's compare quantity in a hidden field so it travels
                    ' with the next postback.
                    hdfComparePOAmount.Value = chkAmountSmall

                    mAmount = docROCompareData.MainDocument.DocDetailList(i).Amount

                    PricePerUnit = docROCompareData.MainDocument.DocDetailList(i).PricePerUnit
                    ' A fixed discount amount wins over a percent. When both are zero,
                    ' DiscountAmount stays 0, isDiscount keeps its value from before the loop, and
                    ' the dropdown keeps whatever earlier rows or the postback left.
                    If docROCompareData.MainDocument.DocDetailList(i).DiscountAmount > 0 Then
                        DiscountAmount = docROCompareData.MainDocument.DocDetailList(i).DiscountAmount
                        ddlDiscount.SelectedValue = EnumDiscountType.Daft
                    ElseIf docROCompareData.MainDocument.DocDetailList(i).DiscountPercent > 0 Then
                        DiscountAmount = docROCompareData.MainDocument.DocDetailList(i).DiscountPercent
                        ddlDiscount.SelectedValue = EnumDiscountType.Percent
                        isDiscount = True
                    End If

                    'Check Vat Typr
                    If docROCompareData.MainDocument.DocDetailList(i).MaterialVATType = EnumVatType.Include Then
                        ' VAT-inclusive lines compare gross totals (tax plus net), while the other
                        ' types compare net prices only. The same rule fills the PO and Receipt
                        ' cells of every row.
                        ComparedMaterialTotaltPrice = CDec((docROCompareData.MainDocument.DocDetailList(i).ReferenceProductTax + docROCompareData.MainDocument.DocDetailList(i).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC))
                        MaterialTotaltPrice = CDec((docROCompareData.MainDocument.DocDetailList(i).MaterialVAT + docROCompareData.MainDocument.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC))
                    Else
                        ComparedMaterialTotaltPrice = CDec(docROCompareData.MainDocument.DocDetailList(i).ReferenceNetPrice.ToString(formatObject.CurrencyFormat, InvC))
                        MaterialTotaltPrice = CDec(docROCompareData.MainDocument.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC))
                    End If

                    ' From here on selectedIndex is -1, so the remaining rows go to
                    ' sbStrCompareBuffer. hdfIndexList keeps i, the line's position in both lists.
                    selectedIndex = -1
                    hdfIndexList.Value = i
                Else
                    ' Rows before the selected line set the dropdown to Daft, so the selected line
                    ' shows Percent only if its own percent discount sets it. With no selected
                    ' line, every row does this and leaves Daft. isDiscount is not updated here.
                    If selectedIndex > -1 Then ddlDiscount.SelectedValue = EnumDiscountType.Daft
                    CStyleColor = ""
                    If selectedIndex > -1 Then
                        ' Red text flags a row whose received Amount differs from chkAmountSmall;
                        ' the same test chooses the cross or check image.
                        If chkAmountSmall <> docROCompareData.MainDocument.DocDetailList(i).Amount Then
                            CStyleColor = " style=""color:red;"""
                        End If

                        If rowIndex = 0 Then
                            sbStrMainBuffer.Append("<tr class=""row1""" & strStyleMaterialName & CStyleColor & ">")
                            rowIndex = 1
                        Else
                            sbStrMainBuffer.Append("<tr class=""row0""" & strStyleMaterialName & CStyleColor & ">")
                            rowIndex = 0
                        End If
                        'Row index
                        sbStrMainBuffer.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")
                        If chkAmountSmall <> docROCompareData.MainDocument.DocDetailList(i).Amount Then
                            sbStrMainBuffer.Append("<td style=""text-align:center;""><img src=""../Images/crossbl.gif"" /></td>")
                        Else
                            sbStrMainBuffer.Append("<td style=""text-align:center;""><img src=""../Images/checkbl.gif"" /></td>")
                        End If
                        ' Only draft documents link the code back to this page with ModeEdit=1 and
                        ' the row's DocDetailID, which makes that row the selected line on the
                        ' next load. The document IDs are URL-encoded and pms_url is appended as
                        ' it stands.
                        If docROCompareData.MainDocument.DocumentStatus = EnumDocumentStatus.Draft Then
                            'Material Code
                            sbStrMainBuffer.Append("<td style=""text-align:left;""><a href=""ReceiveFromPO.aspx?Action=" & EnumReceiveStockDocumentStatus.Edit & "&ModeEdit=1&DocDetailID=" & docROCompareData.MainDocument.DocDetailList(i).DocDetailID & "&DocumentID=" & HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & HttpUtility.UrlEncode(hdfDocumentShopID.Value) & pms_url & """>" & HttpUtility.HtmlEncode(docROCompareData.MainDocument.DocDetailList(i).MaterialCode) & "</a></td>")
                        Else
                            'Material Code
                            sbStrMainBuffer.Append(" <td style=""text-align:left;"">" & HttpUtility.HtmlEncode(docROCompareData.MainDocument.DocDetailList(i).MaterialCode) & "</td>")
                        End If

                        'Material Name
                        sbStrMainBuffer.Append(" <td style=""text-align:left;"">" & HttpUtility.HtmlEncode(docROCompareData.MainDocument.DocDetailList(i).MaterialName) & "</td>")

                        ' For multiple-PO documents with 0 or more than 1 comparisons this adds
                        ' two cells. The first is OriginalSmallAmount times UnitRatio, and the
                        ' second is that product minus RequestSmallAmount times UnitRatio,
                        ' subtracted as formatted strings. Every other case adds a single cell
                        ' holding chkAmountSmall.
                        Select Case docROCompareData.MainDocument.DocumentRefStatus
                            Case EnumDocumentStatus.MultiplePODocumentWaitCompare, EnumDocumentStatus.MultiplePODocumentCompareSuccess
                                Select Case docROCompareData.MainDocument.CountNoForCompare
                                    Case 0, Is > 1
                                        'PO.Qty
                                        sbStrMainBuffer.Append(" <td style=""text-align:center;"">" & (docROCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")

                                        'Total PO
                                        sbStrMainBuffer.Append(" <td style=""text-align:center;"">" & (docROCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) - (docROCompareData.CompareWithMaterialList(i).RequestSmallAmount * docROCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                    Case Else
                                        sbStrMainBuffer.Append(" <td style=""text-align:center;"">" & chkAmountSmall.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                End Select
                            Case Else
                                'Remain
                                sbStrMainBuffer.Append(" <td style=""text-align:center;"">" & chkAmountSmall.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")

                        End Select

                        'Amount and Unit
                        sbStrMainBuffer.Append("<td style=""text-align:center;"">" & docROCompareData.MainDocument.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "<input name=""hdf_m_" & i & """ type=""hidden"" id=""hdf_m_" & i & """ value=""" & docROCompareData.MainDocument.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & """></td>")
                        ' The amount cell above and the price and discount cells below each carry
                        ' hidden inputs named by the list index i (hdf_m_, hdf_p_, hdf_d_b_,
                        ' hdf_d_p_). The discount cell shows MaterialDiscount, but its hidden
                        ' inputs hold DiscountAmount and DiscountPercent.
                        sbStrMainBuffer.Append("<td style=""text-align:left;"">" & HttpUtility.HtmlEncode(docROCompareData.MainDocument.DocDetailList(i).UnitName) & "</td>")

                        'Price per Unit
                        sbStrMainBuffer.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_p_" & i & """ type=""hidden"" id=""hdf_p_" & i & """ value=""" & docROCompareData.MainDocument.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        'Discount
                        sbStrMainBuffer.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_d_b_" & i & """ type=""hidden"" id=""hdf_d_b_" & i & """ value=""" & docROCompareData.MainDocument.DocDetailList(i).DiscountAmount.ToString(formatObject.CurrencyFormat, InvC) & """><input name=""hdf_d_p_" & i & """ type=""hidden"" id=""hdf_d_p_" & i & """ value=""" & docROCompareData.MainDocument.DocDetailList(i).DiscountPercent.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        'Vat Type
                        Select Case docROCompareData.MainDocument.DocDetailList(i).MaterialVATType
                            ' N, E and V stand for the None, Exclude and Include VAT types; any
                            ' other value adds no cell.
                            Case EnumVatType.None
                                sbStrMainBuffer.Append("<td style=""text-align:center;"">N</td>")
                            Case EnumVatType.Exclude
                                sbStrMainBuffer.Append("<td style=""text-align:center;"">E</td>")
                            Case EnumVatType.Include
                                sbStrMainBuffer.Append("<td style=""text-align:center;"">V</td>")
                        End Select
                        ' Include lines show reference tax plus reference net price against
                        ' material VAT plus material net price; the other types show only the two
                        ' net prices.
                        If docROCompareData.MainDocument.DocDetailList(i).MaterialVATType = EnumVatType.Include Then
                            'PO
                            sbStrMainBuffer.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(i).ReferenceProductTax + docROCompareData.MainDocument.DocDetailList(i).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                            'Receipt
                            sbStrMainBuffer.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(i).MaterialVAT + docROCompareData.MainDocument.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            'PO
                            sbStrMainBuffer.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(i).ReferenceNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                            'Receipt
                            sbStrMainBuffer.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If

                        sbStrMainBuffer.Append("<td>")
                        sbStrMainBuffer.Append("</td>")
                        sbStrMainBuffer.Append("</tr>")
                    Else
                        ' Rows after the selected line use the same colouring, numbering, linking,
                        ' hidden inputs and price cells as the rows before it, but they go to
                        ' sbStrCompareBuffer for tr2.
                        CStyleColor = ""
                        If chkAmountSmall <> docROCompareData.MainDocument.DocDetailList(i).Amount Then
                            CStyleColor = " style=""color:red;"""
                        End If
                        If rowIndex = 0 Then
                            sbStrCompareBuffer.Append("<tr class=""row1""" & strStyleMaterialName & CStyleColor & ">")
                            rowIndex = 1
                        Else
                            sbStrCompareBuffer.Append("<tr class=""row0""" & strStyleMaterialName & CStyleColor & ">")
                            rowIndex = 0
                        End If
                        'Row index
                        sbStrCompareBuffer.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")
                        If chkAmountSmall <> docROCompareData.MainDocument.DocDetailList(i).Amount Then
                            sbStrCompareBuffer.Append("<td style=""text-align:center;""><img src=""../Images/crossbl.gif"" /></td>")
                        Else
                            sbStrCompareBuffer.Append("<td style=""text-align:center;""><img src=""../Images/checkbl.gif"" /></td>")
                        End If
                        If docROCompareData.MainDocument.DocumentStatus = EnumDocumentStatus.Draft Then

                            'Material Code
                            sbStrCompareBuffer.Append("<td style=""text-align:left;""><a href=""ReceiveFromPO.aspx?Action=" & EnumReceiveStockDocumentStatus.Edit & "&ModeEdit=1&DocDetailID=" & docROCompareData.MainDocument.DocDetailList(i).DocDetailID & "&DocumentID=" & HttpUtility.UrlEncode(hdfDocumentID.Value) & "&DocumentShopID=" & HttpUtility.UrlEncode(hdfDocumentShopID.Value) & pms_url & """>" & HttpUtility.HtmlEncode(docROCompareData.MainDocument.DocDetailList(i).MaterialCode) & "</a></td>")
                        Else
                            'Material Code
                            sbStrCompareBuffer.Append(" <td style=""text-align:left;"">" & HttpUtility.HtmlEncode(docROCompareData.MainDocument.DocDetailList(i).MaterialCode) & "</td>")

                        End If
                        'Material Name
                        sbStrCompareBuffer.Append(" <td style=""text-align:left;"">" & HttpUtility.HtmlEncode(docROCompareData.MainDocument.DocDetailList(i).MaterialName) & "</td>")

                        ' The original quantity cell appears only for multiple-PO documents with 0
                        ' or more than 1 comparisons. Unlike the rows before the selected line,
                        ' the chkAmountSmall cell always follows it here.
                        Select Case docROCompareData.MainDocument.DocumentRefStatus
                            Case EnumDocumentStatus.MultiplePODocumentWaitCompare, EnumDocumentStatus.MultiplePODocumentCompareSuccess
                                Select Case docROCompareData.MainDocument.CountNoForCompare
                                    Case 0, Is > 1
                                        'Original Quantity
                                        sbStrCompareBuffer.Append(" <td style=""text-align:center;"">" & (docROCompareData.CompareWithMaterialList(i).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(i).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                End Select
                        End Select

                        'Request Quantity
                        sbStrCompareBuffer.Append(" <td style=""text-align:center;"">" & chkAmountSmall.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        'Stock Quantity
                        sbStrCompareBuffer.Append("<td style=""text-align:center;"">" & docROCompareData.MainDocument.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "<input name=""hdf_m_" & i & """ type=""hidden"" id=""hdf_m_" & i & """ value=""" & docROCompareData.MainDocument.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & """></td>")

                        'Unit
                        sbStrCompareBuffer.Append("<td style=""text-align:left;"">" & HttpUtility.HtmlEncode(docROCompareData.MainDocument.DocDetailList(i).UnitName) & "</td>")

                        'Price per unit
                        sbStrCompareBuffer.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_p_" & i & """ type=""hidden"" id=""hdf_p_" & i & """ value=""" & docROCompareData.MainDocument.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        'Discount
                        sbStrCompareBuffer.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_d_b_" & i & """ type=""hidden"" id=""hdf_d_b_" & i & """ value=""" & docROCompareData.MainDocument.DocDetailList(i).DiscountAmount.ToString(formatObject.CurrencyFormat, InvC) & """><input name=""hdf_d_p_" & i & """ type=""hidden"" id=""hdf_d_p_" & i & """ value=""" & docROCompareData.MainDocument.DocDetailList(i).DiscountPercent.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        'Vat Type
                        Select Case docROCompareData.MainDocument.DocDetailList(i).MaterialVATType
                            Case EnumVatType.None
                                sbStrCompareBuffer.Append("<td style=""text-align:center;"">N</td>")
                            Case EnumVatType.Exclude
                                sbStrCompareBuffer.Append("<td style=""text-align:center;"">E</td>")
                            Case EnumVatType.Include
                                sbStrCompareBuffer.Append("<td style=""text-align:center;"">V</td>")
                        End Select
                        If docROCompareData.MainDocument.DocDetailList(i).MaterialVATType = EnumVatType.Include Then
                            'PO
                            sbStrCompareBuffer.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(i).ReferenceProductTax + docROCompareData.MainDocument.DocDetailList(i).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                            'Receipt
                            sbStrCompareBuffer.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(i).MaterialVAT + docROCompareData.MainDocument.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            'PO
                            sbStrCompareBuffer.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(i).ReferenceNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                            'Receipt
                            sbStrCompareBuffer.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If

                        sbStrCompareBuffer.Append("<td>")
                        sbStrCompareBuffer.Append("</td>")
                        sbStrCompareBuffer.Append("</tr>")
                    End If
                End If

            Next
        End If

        If Request.QueryString("action") = EnumReceiveStockDocumentStatus.Edit Then
        End If
        ' Non-draft documents hide the edit panel. A selected line shows it again below, because
        ' the later display setting replaces this one.
        If docROCompareData.MainDocument.DocumentStatus <> EnumDocumentStatus.Draft Then
            trEdit.Style.Add("display", "none")
        End If
        ' Both literals get their rows even when empty, which clears the rows of the previous
        ' render.
        tr1.Text = sbStrMainBuffer.ToString
        tr2.Text = sbStrCompareBuffer.ToString
        If isMaterialDataExist = True Then
            trEdit.Style.Add("display", "")

            Dim mDataList As List(Of ListMaterialDetail_Data)
            ' The panel fields are filled only when the lookup by code returns at least one
            ' material; otherwise they keep their earlier values while the panel is visible. The
            ' name shown comes from the first match.
            mDataList = SearchMaterialByCodeAndName(strMaterialCode, strMsg)


            If mDataList.Count > 0 Then
                btnSaveMaterial.Disabled = False
                txtCode.Text = strMaterialCode
                txtAmount.Text = mAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = HttpUtility.HtmlEncode(mDataList(0).MaterialName)
                lbMaterialName.ForeColor = Color.Black
                txtDiscount.Text = DiscountAmount.ToString(formatObject.CurrencyFormat, InvC)
                UnitName(FocusControl.Price, selectedDetailID, mDataList(0).MaterialID, SmallUnitID, Request.QueryString("DocumentShopID"))

                txtDiscount.Text = DiscountAmount.ToString(formatObject.CurrencyFormat, InvC)
                ddlVAT.SelectedValue = mVatType
                lblOriginalPOAmount.Text = POQty.ToString(formatObject.CurrencyFormat, InvC)
                lbPOAmount.Text = TotalPO.ToString(formatObject.CurrencyFormat, InvC)
                txtDiscount.Text = DiscountAmount.ToString(formatObject.CurrencyFormat, InvC)
                ' The compared PO total is written with MaterialQtyFormat, while POQty, TotalPO
                ' and the line total use CurrencyFormat.
                lblTotalPO.Text = ComparedMaterialTotaltPrice.ToString(formatObject.MaterialQtyFormat, InvC)

                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.VAT
                        ' When amount, price, discount or VAT triggered the refresh, the typed
                        ' price is kept; a price that is no number leaves the line's stored price.
                        If IsNumeric(txtPricePerUnit.Text) Then PricePerUnit = CDec(txtPricePerUnit.Text)
                        ' mAmount and DiscountAmount still come from the stored line, not from the
                        ' text boxes; only the price can be the typed one.
                        NetMaterialTotaltPrice = objInv.CalculateMaterialTotalPrice(mAmount, PricePerUnit, DiscountAmount, isDiscount, mVatType)
                    Case Else
                        ' Any other trigger, such as the first load, writes the line's stored
                        ' PricePerUnit into the price box before the total is worked out.
                        txtPricePerUnit.Text = PricePerUnit
                        NetMaterialTotaltPrice = objInv.CalculateMaterialTotalPrice(mAmount, PricePerUnit, DiscountAmount, isDiscount, mVatType)
                End Select

                lbTotal.Text = NetMaterialTotaltPrice.ToString(formatObject.CurrencyFormat, InvC)
            End If
            'Set current focus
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
                    ' The save button gets focus only when Action is Add or Edit; with any other
                    ' Action, or none, no control is focused.
                    If Not (Request.QueryString("Action") Is Nothing) Then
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
            ' No line matched selectedDetailID, so the panel is hidden and the rows above stay as
            ' rendered.
            trEdit.Style.Add("display", "none")
            ' With selMaterial on the first load, the material named by MaterialCode prefills a
            ' new entry. It takes the material's AddAmount, a zero discount and the material's own
            ' tax type, and focus goes to the amount box.
            If Not (Request.QueryString("selMaterial") Is Nothing) And actionBy = FocusControl.Initail Then
                Dim mDataList As List(Of ListMaterialDetail_Data)
                mDataList = SearchMaterialByCodeAndName(Request.QueryString("MaterialCode"), strMsg)
                If mDataList.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    txtCode.Text = Request.QueryString("MaterialCode")
                    lbMaterialName.Text = HttpUtility.HtmlEncode(mDataList(0).MaterialName)
                    lbMaterialName.ForeColor = Color.Black
                    txtAmount.Text = mDataList(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtAmount.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ddlVAT.SelectedValue = mDataList(0).MaterialTaxType
                    ' UnitName runs before the boxes are read back, so the total uses
                    ' txtPricePerUnit as it stands after that call. A box that is not numeric
                    ' leaves its value at 0, since no line was selected to set it.
                    UnitName(FocusControl.Code, selectedDetailID, mDataList(0).MaterialID, -1, Request.QueryString("DocumentShopID"))
                    If IsNumeric(txtAmount.Text) <> False Then
                        mAmount = txtAmount.Text
                    End If
                    If IsNumeric(txtPricePerUnit.Text) <> False Then
                        PricePerUnit = txtPricePerUnit.Text
                    End If
                    If IsNumeric(txtDiscount.Text) <> False Then
                        DiscountAmount = txtDiscount.Text
                    End If
                    ' isDiscount here still holds the dropdown value read before the loop, because
                    ' it changes only for a selected line.
                    NetMaterialTotaltPrice = objInv.CalculateMaterialTotalPrice(mAmount, PricePerUnit, DiscountAmount, isDiscount, ddlVAT.SelectedValue)
                    lbTotal.Text = NetMaterialTotaltPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    ' For an unknown code, save is disabled, the name shows No Data in red, the
                    ' amounts are zeroed, the total is cleared and focus returns to the code box.
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ' The units are reloaded with no line, no material and no unit.
                    UnitName(FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            Else
                'Set current focus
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
                        If Not (Request.QueryString("Action") Is Nothing) Then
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

End Class
