' Drives the receive-from-PO entry form: it fills the date, inventory, vendor-group, vendor and
' unit drop-downs, sets which buttons show and work for the current document status, and adds,
' updates or deletes material detail rows. Each material method first calls LoadNewDocument with
' the DocumentShopID, DocumentID, OldDocumentShopID and OldDocumentID query-string values. It then
' picks the working document: docROCompareData.MainDocument when docTypeProperty.IsUseCompareForm
' is true, otherwise docROData, and hands it to objInv. A material lookup by code runs through
' UnitName, which rebuilds the unit list and price, and then through CalculateMaterialTotalPrice
' for the total label. Hidden fields carry the chosen material, unit and detail row across
' postbacks.
Imports System.Web.UI.WebControls
Imports POSMySQL
Imports POSMySQL.Utils
Imports ClsWebInventory
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage.Languages

Partial Class Inventory_ReceiveFromPO
    Inherits System.Web.UI.Page
#Region "UI Method"

#Region "Parts Of RadioDocs"

    ''' <summary>
    ''' Rebuilds the year list from Shops.DropDownListDate.Year for the range
    ''' startYearInCombo..endYearInCombo. With selYear 0 every year is listed. Any other value adds
    ''' only the matching entry, so the list ends with one item, or none if nothing matches.
    ''' </summary>
    Sub ShowYear(ByVal selYear As Integer)
        'sYear
        RdoDocs_DdlYear.Items.Clear()
        Dim lDateTime As List(Of DropDownListDate_Data)

        lDateTime = Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)

        If lDateTime.Count > 0 Then
            Dim oDateTime As ListItem
            ' Zero is the "show all" signal; a real selection narrows the list to that single
            ' entry.
            If selYear = 0 Then
                For i As Integer = 0 To lDateTime.Count - 1
                    oDateTime = New ListItem
                    oDateTime.Text = lDateTime(i).Text
                    oDateTime.Value = lDateTime(i).Value
                    RdoDocs_DdlYear.Items.Add(oDateTime)
                Next
            Else
                For i As Integer = 0 To lDateTime.Count - 1
                    If selYear = lDateTime(i).Value Then
                        oDateTime = New ListItem
                        oDateTime.Text = lDateTime(i).Text
                        oDateTime.Value = lDateTime(i).Value
                        RdoDocs_DdlYear.Items.Add(oDateTime)
                        ' Stops at the first match, so a duplicate value in the source list is
                        ' added only once.
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as ShowYear for the month list in langID. selMonth 0 lists all months; a
    ''' nonzero value leaves only the matching month.
    ''' </summary>
    Sub ShowMonth(ByVal selMonth As Integer)
        'sMonth
        RdoDocs_DdlMonth.Items.Clear()
        Dim lDateTime As List(Of DropDownListDate_Data)

        lDateTime = Shops.DropDownListDate.Month(langID)

        If lDateTime.Count > 0 Then
            Dim oDateTime As ListItem
            If selMonth = 0 Then
                For i As Integer = 0 To lDateTime.Count - 1
                    oDateTime = New ListItem
                    oDateTime.Text = lDateTime(i).Text
                    oDateTime.Value = lDateTime(i).Value
                    RdoDocs_DdlMonth.Items.Add(oDateTime)
                Next
            Else
                For i As Integer = 0 To lDateTime.Count - 1
                    If selMonth = lDateTime(i).Value Then
                        oDateTime = New ListItem
                        oDateTime.Text = lDateTime(i).Text
                        oDateTime.Value = lDateTime(i).Value
                        RdoDocs_DdlMonth.Items.Add(oDateTime)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for days. The list comes from DropDownListDate.Day for langID alone, so it is
    ''' not narrowed by the selected month or year.
    ''' </summary>
    Sub ShowDay(ByVal selDay As Integer)
        'sDay
        RdoDocs_DdlDay.Items.Clear()
        Dim lDateTime As List(Of DropDownListDate_Data)

        lDateTime = Shops.DropDownListDate.Day(langID)

        If lDateTime.Count > 0 Then
            Dim oDateTime As ListItem
            If selDay = 0 Then
                For i As Integer = 0 To lDateTime.Count - 1
                    oDateTime = New ListItem
                    oDateTime.Text = lDateTime(i).Text
                    oDateTime.Value = lDateTime(i).Value
                    RdoDocs_DdlDay.Items.Add(oDateTime)
                Next
            Else
                For i As Integer = 0 To lDateTime.Count - 1
                    If selDay = lDateTime(i).Value Then
                        oDateTime = New ListItem
                        oDateTime.Text = lDateTime(i).Text
                        oDateTime.Value = lDateTime(i).Value
                        RdoDocs_DdlDay.Items.Add(oDateTime)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
#End Region

#Region "  Shop Info - Staff "

    ''' <summary>
    ''' Fills ddlInv with the inventories that objInv.ListInventoryName returns for staffRoleID and
    ''' DocumentTypeID. When that list is empty, it falls back to Shops.GetInventoryView for InvId
    ''' and staffRoleID, which uses ProductLevelName and ProductLevelID as text and value. Either
    ''' way it then selects InvId.
    ''' </summary>
    Sub ShopInfo(ByVal selShop As Integer)
        Dim ListShops As New List(Of Shop_Data)
        Dim lstInv As New List(Of ListInventory_Data)
        Dim errMsg As String = ""
        objInv.ListInventoryName(staffRoleID, DocumentTypeID, lstInv, errMsg)
        If lstInv.Count > 0 Then
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To lstInv.Count - 1
                    ' Insert at index i matches the loop index because the list was just cleared,
                    ' so the Value set on the next line lands on the same item.
                    ddlInv.Items.Insert(i, lstInv(i).InventoryName)
                    ddlInv.Items(i).Value = lstInv(i).InventoryID
                Next
            End If
        Else
            ' The fallback path runs only when the role has no inventory rows for this document
            ' type.
            ListShops = ClsWebInventory.Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To ListShops.Count - 1
                    ddlInv.Items.Insert(i, ListShops(i).ProductLevelName)
                    ddlInv.Items(i).Value = ListShops(i).ProductLevelID
                Next
            End If
        End If
        ' Setting SelectedValue to a value absent from a non-empty DropDownList throws, so InvId
        ' must be one of the listed values here.
        If ddlInv.Items.Count > 0 Then
            ddlInv.SelectedValue = InvId
        End If
    End Sub

#End Region

#Region "  Show drop down list Vendorgroup vendor"
    ''' <summary>
    ''' Appends the groups from objInv.Vendor_ListVendorGroup without clearing ddlVendorGroup first,
    ''' so it relies on the list starting empty.
    ''' </summary>
    Public Sub ShowVendorGroup()
        Dim lstVendorGroup As New List(Of ListVendorGroup_Data)
        Dim errMsg As String = ""

        ' If the lookup returns False, no groups are added, but the placeholder below still is.
        If objInv.Vendor_ListVendorGroup(lstVendorGroup, errMsg) Then
            If lstVendorGroup.Count > 0 Then
                For i As Integer = 0 To lstVendorGroup.Count - 1
                    Dim itemVendorGroup As New ListItem
                    itemVendorGroup.Text = lstVendorGroup(i).VendorGroupName
                    itemVendorGroup.Value = lstVendorGroup(i).VendorGroupID

                    ddlVendorGroup.Items.Add(itemVendorGroup)
                Next
            End If
        End If

        ' The "-- Select --" entry with value -1 always goes to the top, so the list has at least
        ' this one item even when the lookup fails.
        ddlVendorGroup.Items.Insert(0, "-- Select --")
        ddlVendorGroup.Items(0).Value = "-1"

    End Sub

    ''' <summary>
    ''' Rebuilds ddlVendor for a vendor group. The passed vendorShop is replaced by the shop ID read
    ''' from the group's own vendorgroup row, and that shop is passed with the group ID to
    ''' objInv.Vendor_ListVendor.
    ''' </summary>
    Public Sub ShowVendor(ByVal vendorGroupID As Integer, ByVal vendorShop As Integer)
        Dim lstVendor As New List(Of ListVendorDetail_Data)
        Dim errMsg As String = ""


        ddlVendor.Items.Clear()
        Dim tbShop As New DataTable
        ' The group's row supplies the shopid that the vendor lookup is scoped to.
        tbShop = objDB.List("select * from vendorgroup where vendorgroupid=" & vendorGroupID, objCnn)

        If tbShop.Rows.Count > 0 Then
            vendorShop = tbShop.Rows(0).Item("shopid")
        Else
            ' When no vendorgroup row matches the ID, shop 1 is used instead.
            vendorShop = 1
        End If

        If objInv.Vendor_ListVendor(vendorGroupID, vendorShop, lstVendor, errMsg) Then
            If lstVendor.Count > 0 Then
                For i As Integer = 0 To lstVendor.Count - 1
                    Dim itemVendor As New ListItem
                    itemVendor.Text = lstVendor(i).VendorName

                    itemVendor.Value = lstVendor(i).VendorID

                    ddlVendor.Items.Add(itemVendor)
                Next
            End If
        End If

        ' As with the group list, the -1 placeholder is placed first after the vendors are loaded,
        ' so a failed or empty lookup leaves only the placeholder.
        ddlVendor.Items.Insert(0, "-- Select --")
        ddlVendor.Items(0).Value = "-1"

    End Sub

#End Region

#Region "Enable(or Disable) some control "
    ''' <summary>
    ''' Sets client-side confirms and the enabled and visible state of the form's buttons and inputs
    ''' from DocumentStatus of the working document. Statuses other than 0, -1, 1, 2, 3, 4 and 99
    ''' leave those controls unchanged apart from the confirms and the finish-button display.
    ''' </summary>
    Public Sub DisableButton()
        'Disable All Element 
        Dim docRO As Document_Data

        If (docTypeProperty.IsUseCompareForm) = True Then
            docRO = docROCompareData.MainDocument
        Else
            docRO = docROData
        End If

        Dim url As String = ""
        ' Builds a window.open call to SearchDocument.aspx. The IDs are URL-escaped and then
        ' JavaScript-encoded so they stay inside the quoted script string. The script is
        ' registered only in the status -1 branch.
        url = "window.open('SearchDocument.aspx?RequestFormID=" & "ReceiveFromPO" & "&DocumentID=" & System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(hdfDocumentID.Value)) & "&DocumentShopID=" & System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(hdfDocumentShopID.Value)) & "" & System.Web.HttpUtility.JavaScriptStringEncode(pms_url) & "&ROPOAction=1','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"


        ' Each confirm returns false when the user cancels, which stops the button's postback. The
        ' message text is placed between single quotes unencoded, so it must not contain a single
        ' quote.
        btnSave.Attributes("onclick") = "if (! confirm('" & msgSave & "')) return false;"
        btnDelete.Attributes("onclick") = "if (! confirm('" & msgDelete & "')) return false;"
        btnFinishDocument.Attributes("onclick") = "if (! confirm('" & msgCloseDocument & "')) return false;"
        ' The finish button is shown only while the PO is partly received.
        If docRO.DocumentRefStatus = EnumDocumentStatus.MultiplePODocumentWaitCompare Then
            btnFinishDocument.Style.Add("display", "")
        Else
            btnFinishDocument.Style.Add("display", "none")
        End If

        ' When propertyAuthoizeWindows is nonzero, approve and cancel clicks always return false
        ' and never post back from the browser.
        If propertyAuthoizeWindows = 0 Then
            btnAppove.Attributes("onclick") = "if (! confirm('" & msgApprove & "')) return false;"
            btnCancelDocment.Attributes("onclick") = "if (! confirm('" & msgCancel & "')) return false;"
        Else
            btnAppove.Attributes("onclick") = "return false;"
            btnCancelDocment.Attributes("onclick") = "return false;"
        End If

        Select Case docRO.DocumentStatus
            ' Status 0: only save and cancel stay usable; create, search, approve and print are
            ' disabled and hidden.
            Case 0
                btnCreateDocument.Disabled = True
                btnSeachDocument.Disabled = True
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True

                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnCreateDocument.Style.Add("display", "none")
                btnSeachDocument.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")

            Case -1
                ' Creating a document depends on the staff's PO permission; searching is always
                ' allowed in this state.
                If objInv.StaffCanPODocument = True Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If

                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True

                ' All header inputs are locked in this state, so only create and search remain as
                ' actions.
                ddlInv.Enabled = False
                RdoDocs_DdlDay.Enabled = False
                RdoDocs_DdlMonth.Enabled = False
                RdoDocs_DdlYear.Enabled = False
                ddlVendorGroup.Enabled = False
                ddlVendor.Enabled = False
                txtInvoice.ReadOnly = True
                txtInvoice.ReadOnly = True
                txtNote.ReadOnly = True

                ' button
                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")

                ' Opens the search window on page load. The fixed key "KEY" means a second
                ' registration of the same key in one request is ignored.
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", url, True)

            Case 1
                ' Status 1: the document is editable. Approve and cancel follow the staff's
                ' permissions, and only the inventory choice is locked.
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = False

                If objInv.StaffCanApproveDocument = True Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If
                If objInv.StaffCanCancelDocument = True Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If

                btnPrint.Disabled = False
                btnPrint.Style.Add("display", "")


                ddlInv.Enabled = False

            ' Statuses 2, 3, 4 and 99 share one branch: inventory and vendors are locked, save and
            ' approve are hidden, print stays usable, and cancel follows the staff permission.
            Case 2, 3, 4, 99
                ddlInv.Enabled = False
                ddlVendor.Enabled = False
                ddlVendorGroup.Enabled = False

                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnPrint.Disabled = False


                'button 
                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                If objInv.StaffCanCancelDocument = True Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If

        End Select
    End Sub
#End Region

#End Region

#Region "Material in document detail"

#Region "Show Unit when change material"

    ''' <summary>
    ''' Rebuilds ddlUnit from objInv.GetMaterialUnitNameForAddUpdateDocDetail for the material. It
    ''' picks the unit whose ID equals selUnitID, or the IsDefault unit when selUnitID is -1, and
    ''' shows that unit's DefaultPrice. For example, with units 3 (price 10, default) and 5 (price
    ''' 12): selUnitID 5 selects 5 and shows 12, selUnitID -1 selects 3 and shows 10, and selUnitID
    ''' 7 matches nothing, so no unit is chosen and the price text is left as it was.
    ''' </summary>
    Public Sub UnitName(ByVal actionby As FocusControl, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer)
        Dim docRO As Document_Data
        Dim lstMaterialUnit As New List(Of MaterialUnitForDocDetail_Data)
        Dim errMsg As String = ""

        ddlUnit.Items.Clear()

        Dim UnitIDDefault As Integer = 0
        Dim priceUnitDefault As Decimal = 0

        If (docTypeProperty.IsUseCompareForm) = True Then
            docRO = docROCompareData.MainDocument
        Else
            docRO = docROData
        End If

        lstMaterialUnit = objInv.GetMaterialUnitNameForAddUpdateDocDetail(docRO, editDocDetailID, materialID, False, ShopID)


        Dim unitItem As ListItem
        If lstMaterialUnit.Count > 0 Then
            For i As Integer = 0 To lstMaterialUnit.Count - 1
                unitItem = New ListItem
                unitItem.Text = lstMaterialUnit(i).UnitLargeName
                unitItem.Value = lstMaterialUnit(i).UnitLargeID
                ddlUnit.Items.Add(unitItem)

                ' Inside the loop a later match overwrites an earlier one, so with several
                ' IsDefault units the last one wins.
                If selUnitID > -1 Then
                    If lstMaterialUnit(i).UnitLargeID = selUnitID Then
                        UnitIDDefault = lstMaterialUnit(i).UnitLargeID
                        priceUnitDefault = lstMaterialUnit(i).DefaultPrice
                    End If
                Else
                    If lstMaterialUnit(i).IsDefault Then
                        UnitIDDefault = lstMaterialUnit(i).UnitLargeID
                        priceUnitDefault = lstMaterialUnit(i).DefaultPrice
                    End If
                End If

            Next
        Else
            ' No units yields one "--" item with value -1, so the list is never empty.
            ddlUnit.Items.Insert(0, "--")
            ddlUnit.Items(0).Value = -1
        End If

        ' Selection and price are applied only when a unit with a positive ID was matched;
        ' otherwise UnitIDDefault stays 0.
        If UnitIDDefault > 0 Then
            ddlUnit.SelectedValue = UnitIDDefault
            txtPricePerUnit.Text = priceUnitDefault.ToString(formatObject.CurrencyFormat, InvC)
        End If

        If actionby = FocusControl.Unit Then
            If priceUnitDefault > 0 Then
                txtPricePerUnit.Text = priceUnitDefault.ToString(formatObject.CurrencyFormat, InvC)
            End If
        End If

        ' The hidden fields keep the material, the chosen unit (0 when none matched) and the
        ' detail row being edited (-1 for a new row) across postbacks.
        hdfMaterialID.Value = materialID
        hdfMaterialUnitID.Value = UnitIDDefault
        hdfDocDetailID.Value = editDocDetailID
    End Sub

#End Region

    ''' <summary>
    ''' Prepares the material entry row on the first load. It reloads the document and sets the
    ''' buttons. In ModeEdit it shows the report. Otherwise it looks up txtCode and fills the name,
    ''' the material's AddAmount, a zero discount, the default unit and the total. When the document
    ''' cannot be loaded, it shows the message and calls CheckForWorkingDocument.
    ''' </summary>
    Public Sub InitailMaterialInControl(ByVal actionBy As FocusControl)
        Dim resultText As String = ""
        Dim lstMaterial As List(Of ListMaterialDetail_Data)
        Dim totalPrice As Decimal = 0
        Dim amount As Decimal = 0
        Dim price As Decimal = 0
        Dim discount As Decimal = 0
        Dim isDiscountPercent As Boolean = False
        ' A ddlDiscount value of Percent means the discount is a percentage; any other value means
        ' an amount.
        If ddlDiscount.SelectedValue = EnumDiscountType.Percent Then
            isDiscountPercent = True
        End If
        ' resultText receives the loader's message, which is shown on failure and passed on to the
        ' material search.
        Dim bLoadNewDoc As Boolean = LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText)
        If bLoadNewDoc = True Then
            DisableButton()
            ' The report path is taken only on the initial call with ModeEdit present in the query
            ' string; every other case goes to the code lookup.
            If Not Request.QueryString("ModeEdit") Is Nothing And actionBy = FocusControl.Initail Then
                ShowReport(FocusControl.Initail)
            Else
                lstMaterial = SearchMaterialByCodeAndName(txtCode.Text, resultText)
                If lstMaterial.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = lstMaterial(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    txtAmount.Text = lstMaterial(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ' selUnitID -1 makes UnitName choose the material's default unit and price,
                    ' scoped to the DocumentShopID in the query string.
                    Call UnitName(FocusControl.Code, -1, lstMaterial(0).MaterialID, -1, Request.QueryString("DocumentShopID"))

                    ' The values are read back from the text boxes after formatting, so the total
                    ' is computed from exactly what is displayed; text that is not numeric stays
                    ' 0.
                    If IsNumeric(txtAmount.Text) Then amount = txtAmount.Text
                    If IsNumeric(txtPricePerUnit.Text) Then price = txtPricePerUnit.Text
                    If IsNumeric(txtDiscount.Text) Then discount = txtDiscount.Text

                    ' The VAT drop-down is set to the material's tax type, and the same type is
                    ' passed to the total calculation.
                    ddlVAT.SelectedValue = lstMaterial(0).MaterialTaxType
                    totalPrice = objInv.CalculateMaterialTotalPrice(amount, price, discount, isDiscountPercent, lstMaterial(0).MaterialTaxType)
                    lbTotal.Text = totalPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    ' Without a match, saving the row is disabled, the inputs are reset to zero,
                    ' and focus returns to the code box.
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ' Material ID 0 rebuilds the unit list for no material, so no real unit stays
                    ' selected.
                    Call UnitName(FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            End If
        Else
            msgResponse.Text = resultText
            CheckForWorkingDocument(staffID, resultText)
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as InitailMaterialInControl, but driven by the field just edited. The code comes
    ''' from materialCode when updateRows is true, otherwise from txtCode. The typed amount is kept,
    ''' and the current unit selection is passed to UnitName. In ModeEdit the report is shown for
    ''' any focusControls value.
    ''' </summary>
    Public Sub SetMaterialInControl(ByVal focusControls As FocusControl, ByVal materialCode As String, ByVal updateRows As Boolean)
        Dim resultText As String = ""
        Dim code As String = ""
        Dim amount As Decimal = 0
        Dim discount As Decimal = 0
        Dim price As Decimal = 0
        Dim totalPrice As Decimal = 0
        Dim isDiscountPercent As Boolean = False
        Dim lstMaterial As List(Of ListMaterialDetail_Data)


        If ddlDiscount.SelectedValue = EnumDiscountType.Percent Then
            isDiscountPercent = True
        End If

        ' updateRows lets a caller look up a row's code without touching txtCode.
        If updateRows = False Then
            code = txtCode.Text
        Else
            code = materialCode
        End If

        ' Text that cannot be read as a number counts as 0.
        If IsNumeric(txtAmount.Text) Then amount = txtAmount.Text
        If IsNumeric(txtDiscount.Text) Then discount = txtDiscount.Text

        Dim bLoadNewDoc As Boolean = LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText)
        If bLoadNewDoc = True Then
            DisableButton()
            If Not Request.QueryString("ModeEdit") Is Nothing Then
                ShowReport(focusControls)
            Else
                lstMaterial = SearchMaterialByCodeAndName(code, resultText)
                If lstMaterial.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = lstMaterial(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    ' The typed amount is reformatted rather than replaced; for example,
                    ' non-numeric text became 0 above and is shown as a formatted zero.
                    txtAmount.Text = amount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ' ddlUnit.SelectedValue is evaluated as an argument before UnitName clears the
                    ' list, so the user's previous unit choice is the one it tries to reselect.
                    Call UnitName(focusControls, -1, lstMaterial(0).MaterialID, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))

                    If IsNumeric(txtAmount.Text) Then amount = txtAmount.Text
                    If IsNumeric(txtPricePerUnit.Text) Then price = txtPricePerUnit.Text
                    If IsNumeric(txtDiscount.Text) Then discount = txtDiscount.Text

                    ddlVAT.SelectedValue = lstMaterial(0).MaterialTaxType
                    ' The total uses the price UnitName just set for that unit, the kept amount
                    ' and the discount read back from the box.
                    totalPrice = objInv.CalculateMaterialTotalPrice(amount, price, discount, isDiscountPercent, lstMaterial(0).MaterialTaxType)
                    lbTotal.Text = totalPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    Call UnitName(focusControls, -1, 0, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If

                ' After each field, focus moves to the next one in entry order; after VAT, it
                ' moves to save only when Action is Add or Edit.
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
                        If Not Request.QueryString("Action") Is Nothing Then
                            If Request.QueryString("Action") = EnumReceiveStockDocumentStatus.Add Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = EnumReceiveStockDocumentStatus.Edit Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    ' Changing the unit skips the price box and moves straight to the discount.
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select
            End If
        Else
            msgResponse.Text = resultText
            CheckForWorkingDocument(staffID, resultText)
        End If
    End Sub

    ''' <summary>
    ''' Adds one detail row to the working document through objInv.AddDocDetailForRODocument and
    ''' returns whether it succeeded, with resultText carrying the message. If either the document
    ''' load or the add fails, it queues an alert and redirects to the default page with the
    ''' language, staff, role and inventory IDs.
    ''' </summary>
    Public Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
        Dim bLoadMaterialDoc As Boolean = LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText)
        If bLoadMaterialDoc Then

            Dim docRO As Document_Data

            If (docTypeProperty.IsUseCompareForm) = True Then
                docRO = docROCompareData.MainDocument
            Else
                docRO = docROData
            End If

            If (objInv.AddDocDetailForRODocument(docRO, materialId, Amount, UnitId, price, discountAmount, discountPercent, vatType, resultText)) = False Then
                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(resultText) & "');", True)
                ' Response.Redirect with a single argument ends the response, so the assignment
                ' after it in this branch does not run.
                Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & System.Web.HttpUtility.UrlEncode(Request.QueryString("InvenID")) & "")
                AddMaterialInDocDetial = False

            Else
                AddMaterialInDocDetial = True
            End If
        Else
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(resultText) & "');", True)
            Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & System.Web.HttpUtility.UrlEncode(Request.QueryString("InvenID")) & "")
            AddMaterialInDocDetial = False
        End If

    End Function

    ''' <summary>
    ''' Replaces the detail row at indexList with the given values through
    ''' objInv.UpdateDocDetailForRODocument. Unlike the add path, a failure only returns False with
    ''' resultText and does not redirect.
    ''' </summary>
    Public Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean

        Dim bLoadMaterialDoc As Boolean = LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText)
        If bLoadMaterialDoc Then
            Dim docRO As Document_Data

            If (docTypeProperty.IsUseCompareForm) = True Then
                docRO = docROCompareData.MainDocument
            Else
                docRO = docROData
            End If


            If (objInv.UpdateDocDetailForRODocument(docRO, indexList, materialId, Amount, UnitId, price, discountAmount, discountPercent, vatType, resultText)) = False Then
                UpdateMaterialInDocDetial = False
            Else
                UpdateMaterialInDocDetial = True
            End If
        Else
            UpdateMaterialInDocDetial = False
        End If

    End Function

    ''' <summary>
    ''' Removes the detail rows whose IDs are in docDetailId from the working document. It returns
    ''' False when either the document load or the delete fails.
    ''' </summary>
    Public Function DeleteMaterialInDocDetail(ByVal docDetailId() As Integer, ByRef resultText As String) As Boolean
        Dim bLoad As Boolean = LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText)
        If bLoad = True Then
            Dim docRO As Document_Data
            If (docTypeProperty.IsUseCompareForm) = True Then
                docRO = docROCompareData.MainDocument
            Else
                docRO = docROData
            End If

            If (objInv.DeleteDocDetail(docDetailId, docRO, resultText)) Then
                DeleteMaterialInDocDetail = True
            Else
                DeleteMaterialInDocDetail = False
            End If
        Else
            DeleteMaterialInDocDetail = False
        End If

    End Function

    ''' <summary>
    ''' Looks up materials matching searchCode for the working document through
    ''' objInv.Material_GetMaterialByCode. The list starts empty, so callers test Count, and they
    ''' use only the first entry.
    ''' </summary>
    Public Function SearchMaterialByCodeAndName(ByVal searchCode As String, ByRef resultText As String) As List(Of ListMaterialDetail_Data)
        Dim lstMaterial As New List(Of ListMaterialDetail_Data)
        Dim docRO As Document_Data

        If (docTypeProperty.IsUseCompareForm) = True Then
            docRO = docROCompareData.MainDocument
        Else
            docRO = docROData
        End If

        objInv.Material_GetMaterialByCode(searchCode, docRO, lstMaterial, resultText)
        Return lstMaterial
    End Function

    ''' <summary>
    ''' Joins the staff's first and last name with two spaces between them, or returns an empty
    ''' string when Staffs.StaffInfo reports failure.
    ''' </summary>
    Public Function StaffInfo(ByVal staffId As Integer) As String
        Dim oStaff As New Staff_Data
        Dim errMessage As String = ""
        Dim nameStaff As String = ""
        If Staffs.StaffInfo(objDB, objCnn, staffId, oStaff, errMessage) Then
            nameStaff = oStaff.StaffFirstName & "  " & oStaff.StaffLastName
        Else
            nameStaff = ""
        End If
        Return nameStaff
    End Function


#End Region

End Class
