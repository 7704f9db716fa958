Imports System.Data.SqlClient

Imports MySql.Data.MySqlClient

Partial Class Inventory_ReceiveFromPO
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Starts a receive document from a purchase order. With the compare form the working document
    ''' is MainDocument inside docROCompareData; otherwise it is docROData. The reference document's
    ''' shop ID is passed both as the PO's shop and as the new document's shop.
    ''' </summary>
    Public Function CreateNewDocument(ByVal refDocumentID As Integer, ByVal refDocumentShopID As Integer, ByVal refDocumentStatus As Integer, ByRef resultText As String) As Boolean
        Dim retObj As Boolean
        Dim tmpDocData As POSInventoryPOROModule.Document_Data

        If (docTypeProperty.IsUseCompareForm = True) Then
            tmpDocData = docROCompareData.MainDocument
        Else
            tmpDocData = docROData
        End If

        If (objInv.NewRODocumentFromPO(DocumentTypeID, refDocumentID, refDocumentShopID, refDocumentStatus, refDocumentShopID, tmpDocData, resultText) = True) Then
            ' The hidden fields take the IDs from tmpDocData in both branches, so after a failure
            ' the page keeps whatever IDs the call left on it.
            hdfDocumentID.Value = tmpDocData.DocumentID
            hdfDocumentShopID.Value = tmpDocData.DocumentShopID
            retObj = True
        Else
            hdfDocumentID.Value = tmpDocData.DocumentID
            hdfDocumentShopID.Value = tmpDocData.DocumentShopID
            retObj = False
        End If

        Return retObj
    End Function

    Public Function SaveDocument(ByRef resultText As String) As Boolean
        Dim retObj As Boolean
        Dim tmpDocData As POSInventoryPOROModule.Document_Data
        ' The date is built from the year, month and day dropdowns. A day the month does not have,
        ' such as 30 in February, makes the Date constructor throw ArgumentOutOfRangeException.
        Dim DocDate As New Date(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
        Dim DocNote, DocInvoice As String

        ' Single quotes and equals signs are removed from the note and the invoice text before
        ' they are passed on to be saved.
        DocNote = txtNote.Text.Replace("'", "").Replace("=", "")
        DocInvoice = txtInvoice.Text.Replace("'", "").Replace("=", "")

        If (docTypeProperty.IsUseCompareForm = True) Then
            tmpDocData = docROCompareData.MainDocument
        Else
            tmpDocData = docROData
        End If

        ' After the save call, the hidden fields are refreshed from tmpDocData whatever the
        ' result, so later postbacks carry the IDs the save left.
        If (objInv.SaveROFromPODocumentDataIntoDB(tmpDocData, DocDate, DocNote, DocInvoice, resultText) = True) Then
            hdfDocumentID.Value = tmpDocData.DocumentID
            hdfDocumentShopID.Value = tmpDocData.DocumentShopID
            retObj = True
        Else
            hdfDocumentID.Value = tmpDocData.DocumentID
            hdfDocumentShopID.Value = tmpDocData.DocumentShopID
            retObj = False
        End If

        Return retObj
    End Function

    ''' <summary>
    ''' Passes the working document to the module's cancel call and returns its result. The hidden
    ''' IDs are left as they were.
    ''' </summary>
    Public Function CancelDocment(ByRef resultText As String) As Boolean
        Dim retObj As Boolean
        Dim tmpDocData As POSInventoryPOROModule.Document_Data

        If (docTypeProperty.IsUseCompareForm = True) Then
            tmpDocData = docROCompareData.MainDocument
        Else
            tmpDocData = docROData
        End If

        If (objInv.CancelDocument(tmpDocData, resultText) = True) Then
            retObj = True
        Else
            retObj = False
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Passes the working document to FinishPODocumentDataFromRO. The button handler then reads the
    ''' document's status to decide where to redirect.
    ''' </summary>
    Public Function FinishDocument(ByRef resultText As String) As Boolean
        Dim retObj As Boolean
        Dim tmpDocData As POSInventoryPOROModule.Document_Data

        If (docTypeProperty.IsUseCompareForm = True) Then
            tmpDocData = docROCompareData.MainDocument
        Else
            tmpDocData = docROData
        End If
        If (objInv.FinishPODocumentDataFromRO(tmpDocData, resultText) = True) Then
            retObj = True
        Else
            retObj = False
        End If
        Return retObj
    End Function

    Public Function ApproveDocument(ByRef resultText As String) As Boolean
        Dim retObj As Boolean
        Dim tmpDocData As POSInventoryPOROModule.Document_Data
        Dim NewDocumentDate As DateTime

        If (docTypeProperty.IsUseCompareForm = True) Then
            tmpDocData = docROCompareData.MainDocument
        Else
            tmpDocData = docROData
        End If

        ' The date check runs first; approval goes ahead only when it succeeds, and it uses the
        ' date the check produced rather than the date stored on the document.
        If (CheckApproveDateDocument(tmpDocData, NewDocumentDate, resultText) = True) Then

            If (objInv.ApproveROFromPODocumentData(tmpDocData, NewDocumentDate, resultText) = True) Then
                retObj = True
            Else
                retObj = False
            End If

        Else
            retObj = False
        End If

        Return retObj
    End Function

    Public Function CheckApproveDateDocument(ByRef dData As POSInventoryPOROModule.Document_Data, ByRef newDocumentDate As DateTime, ByRef resultText As String) As Boolean
        Dim retObj As Boolean

        ' When the check fails, newDocumentDate is reset to the document's own date and the result
        ' is False. When it succeeds, the date the check returned is kept, and that equals the
        ' document date when the check left it unchanged.
        If (objInv.Document_CheckValidDateForApproveDocument(dData, newDocumentDate, resultText) = False) Then
            newDocumentDate = dData.DocumentDate
            retObj = False
        Else
            If (dData.DocumentDate = newDocumentDate) Then
                newDocumentDate = dData.DocumentDate
            Else
                newDocumentDate = newDocumentDate
            End If

            retObj = True
        End If

        Return retObj
    End Function

    ''' <summary>
    ''' Looks up the staff's working document of this type. A found document still in status 0 (new)
    ''' is cancelled and replaced by an empty one with status -1; when nothing is found, an empty
    ''' one with status -1 is used too. The hidden IDs, the buttons and the report are then
    ''' refreshed from that result.
    ''' </summary>
    Private Sub CheckForWorkingDocument(ByVal StaffID As Integer, ByRef resultText As String)
        Dim isFound As Boolean

        If (docTypeProperty.IsUseCompareForm = True) Then
            If (objInv.CompareDocument_SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, isFound, docROCompareData, resultText) = True) Then
                ' Only a found document in status 0 is cancelled; a found document in any other
                ' status stays loaded as the working document.
                If (docROCompareData.MainDocument.DocumentStatus = 0) Then
                    objInv.CancelDocument(docROCompareData.MainDocument, resultText)
                    docROCompareData = New POSInventoryPOROModule.DocumentWithCompareMaterial_Data
                    docROCompareData.MainDocument.DocumentStatus = -1
                End If
            Else
                docROCompareData = New POSInventoryPOROModule.DocumentWithCompareMaterial_Data
                docROCompareData.MainDocument.DocumentStatus = -1
            End If

            hdfDocumentID.Value = docROCompareData.MainDocument.DocumentID
            hdfDocumentShopID.Value = docROCompareData.MainDocument.DocumentShopID
        Else
            If (objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, isFound, docROData, resultText) = True) Then
                If (docROData.DocumentStatus = 0) Then
                    objInv.CancelDocument(docROData, resultText)
                    docROData = New POSInventoryPOROModule.Document_Data
                    docROData.DocumentStatus = -1
                End If
            Else
                docROData = New POSInventoryPOROModule.Document_Data
                docROData.DocumentStatus = -1
            End If

            hdfDocumentID.Value = docROData.DocumentID
            hdfDocumentShopID.Value = docROData.DocumentShopID
        End If

        DisableButton()

        ShowReport(FocusControl.Initail)
    End Sub

    ''' <summary>
    ''' Loads the document given by DocID and ShopID into the page's working object, the compare
    ''' form or the plain one. On success the hidden fields take those IDs; on failure they are set
    ''' to 0 and an alert shows resultText.
    ''' </summary>
    Public Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        Dim retObj As Boolean
        If (docTypeProperty.IsUseCompareForm = True) Then
            retObj = objInv.CompareDocument_LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docROCompareData, resultText)
        Else
            retObj = objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docROData, resultText)
        End If
        If (retObj = True) Then

            hdfDocumentID.Value = DocID
            hdfDocumentShopID.Value = ShopID

            Return True
        Else
            hdfDocumentID.Value = 0
            hdfDocumentShopID.Value = 0

            ' JavaScriptStringEncode escapes quotes and line breaks, so the message cannot end the
            ' alert's string literal early.
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(resultText) & "');", True)
            Return False
        End If
    End Function

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Closes the page's connection after every request, so each request has to open its own.
        Me.objCnn.Close()
    End Sub

    Protected Sub btnSave_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.ServerClick
        Dim curDocumentID, curDocumentShopID As Integer
        Dim resultText As String = ""

        curDocumentID = 0
        curDocumentShopID = 0

        ' With no Action, or Action 1, the document IDs come from the hidden fields; for any other
        ' Action they come from the query string, and each ID stays 0 when its key is absent. The
        ' same choice is repeated in the cancel, approve, finish and unit handlers.
        If ((Request.QueryString("Action") Is Nothing) Or (Request.QueryString("Action") = 1)) Then
            curDocumentID = hdfDocumentID.Value
            curDocumentShopID = hdfDocumentShopID.Value
        Else

            If (Request.QueryString("DocumentID") IsNot Nothing) Then
                curDocumentID = Request.QueryString("DocumentID")
            End If
            If (Request.QueryString("DocumentShopID") IsNot Nothing) Then
                curDocumentShopID = Request.QueryString("DocumentShopID")
            End If
        End If

        ' The document is reloaded from the database before saving, so the save works on the
        ' stored lines and not on state kept from an earlier request.
        If (LoadNewDocument(curDocumentShopID, curDocumentID, 0, 0, resultText) = True) Then

            If (SaveDocument(resultText) = False) Then

                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText.Replace("'", "") & "');", True)
                Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID"))
            Else

                ' After a successful save the page reopens with Action=2 and the IDs in the query
                ' string, so later postbacks take the IDs from there.
                Response.Redirect("ReceiveFromPO.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If
    End Sub

    Protected Sub ddlVendorGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlVendorGroup.SelectedIndexChanged
        ShowVendor(ddlVendorGroup.SelectedValue, InvId)
    End Sub

    ''' <summary>
    ''' Reloads the document and cancels it. The page goes back to the default page whether or not
    ''' the cancel succeeds.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelDocment.ServerClick
        Dim curDocumentID, curDocumentShopID As Integer
        Dim resultText As String = ""

        curDocumentID = 0
        curDocumentShopID = 0

        If ((Request.QueryString("Action") Is Nothing) Or (Request.QueryString("Action") = 1)) Then
            curDocumentID = hdfDocumentID.Value
            curDocumentShopID = hdfDocumentShopID.Value
        Else

            If (Request.QueryString("DocumentID") IsNot Nothing) Then
                curDocumentID = Request.QueryString("DocumentID")
            End If
            If (Request.QueryString("DocumentShopID") IsNot Nothing) Then
                curDocumentShopID = Request.QueryString("DocumentShopID")
            End If
        End If

        If (LoadNewDocument(curDocumentShopID, curDocumentID, 0, 0, resultText) = True) Then

            If (CancelDocment(resultText) = False) Then

                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText & "');", True)
                Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID"))
            Else

                Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID"))

            End If

        End If
    End Sub

    Protected Sub btnSeachDocument_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeachDocument.ServerClick
        Dim s As String = ""
        ' Opens the document search in a new window with ROPOAction=2, passing the current IDs and
        ' pms_url along.
        s = "window.open('SearchDocument.aspx?RequestFormID=ReceiveFromPO&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "&ROPOAction=2','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", s, True)
    End Sub

    Protected Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.TextChanged
        InitailMaterialInControl(FocusControl.Code)
    End Sub

    ''' <summary>
    ''' Saves the material being edited. Amount, price and discount that are not numeric stay 0, and
    ''' the discount goes into either the percent value or the fixed value, depending on the
    ''' discount dropdown.
    ''' </summary>
    Protected Sub btnSaveMaterial_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveMaterial.ServerClick
        Dim resultText As String = ""
        Dim AmountValue As Decimal = 0
        Dim PricePerUnitValue As Decimal = 0
        Dim DiscountValue As Decimal = 0
        Dim DiscountPercentValue As Decimal = 0

        Try
            If (IsNumeric(txtAmount.Text) = True) Then
                AmountValue = CDec(txtAmount.Text)
            End If

            If (IsNumeric(txtPricePerUnit.Text) = True) Then
                PricePerUnitValue = CDec(txtPricePerUnit.Text)
            End If


            If (ddlDiscount.SelectedValue = POSInventoryPOROModule.EnumDiscountType.Percent) Then ' Discount as %
                If (IsNumeric(txtDiscount.Text) = True) Then
                    DiscountPercentValue = CDec(txtDiscount.Text)
                End If
            Else  ' Discount as Value
                If (IsNumeric(txtDiscount.Text) = True) Then
                    DiscountValue = CDec(txtDiscount.Text)
                End If
            End If

            ' The Action query value picks the path: Add inserts a new line, and Edit updates the
            ' line whose index is held in hdfIndexList.
            If (Request.QueryString("Action") = POSInventoryPOROModule.EnumReceiveStockDocumentStatus.Add) Then
                If (AddMaterialInDocDetial(hdfMaterialID.Value, AmountValue, ddlUnit.SelectedValue, PricePerUnitValue, DiscountValue, DiscountPercentValue, ddlVAT.SelectedValue, resultText) = True) Then
                    Response.Redirect("ReceiveFromPO.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else

                    ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText & "');", True)
                    Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID"))
                End If
            ElseIf (Request.QueryString("Action") = POSInventoryPOROModule.EnumReceiveStockDocumentStatus.Edit) Then

                ' Validation for compare amount when using the compare form (received amount must not exceed compare amount plus the allowed %)
                If (docTypeProperty.IsUseCompareForm = True) Then
                    If (docTypeProperty.CanReceiveAmountUpToPercent > 0) Then ' > 0, Can over receive
                        ' Worked example: a compare PO amount of 100 with
                        ' CanReceiveAmountUpToPercent 10 gives a maximum of 100 * 110 / 100 = 110,
                        ' so an amount of 111 is refused while 110 passes. At 0 percent this check
                        ' does not run, so the amount is not limited here.
                        Dim compareMaxAmount As Decimal = (CDbl(hdfComparePOAmount.Value) * CDbl(100 + docTypeProperty.CanReceiveAmountUpToPercent)) / 100
                        If (AmountValue > compareMaxAmount) Then
                            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & msgReceiveUpToAmount & "');", True)
                            txtAmount.Focus()
                            ' Returning without a redirect keeps the entered values on the page,
                            ' with the focus on the amount box.
                            Return
                        End If
                    End If
                End If


                If (UpdateMaterialInDocDetial(hdfIndexList.Value, hdfMaterialID.Value, AmountValue, ddlUnit.SelectedValue, PricePerUnitValue, DiscountValue, DiscountPercentValue, ddlVAT.SelectedValue, resultText) = True) Then
                    Response.Redirect("ReceiveFromPO.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    ' On failure the message is shown and the working document is searched for
                    ' again, which can cancel a document that is still new.
                    msgResponse.Text = resultText
                    CheckForWorkingDocument(staffID, resultText)
                End If
            End If

        Catch ex As Exception
            ' Any exception in this handler, such as a hidden field that cannot be converted, ends
            ' up as the message text instead of an error page.
            msgResponse.Text = ex.Message
        End Try
    End Sub

    Protected Sub btnCancelMaterial_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelMaterial.ServerClick
        Response.Redirect("ReceiveFromPO.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
    End Sub

    ''' <summary>
    ''' Approval first saves the document, then approves it only when the reloaded working document
    ''' has at least one line. With no lines it shows msgCheckMaterial; after a successful approval
    ''' the page reopens with Action=2.
    ''' </summary>
    Protected Sub btnAppove_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAppove.ServerClick
        Dim curDocumentID, curDocumentShopID As Integer
        Dim resultText As String = ""

        curDocumentID = 0
        curDocumentShopID = 0

        If ((Request.QueryString("Action") Is Nothing) Or (Request.QueryString("Action") = 1)) Then
            curDocumentID = hdfDocumentID.Value
            curDocumentShopID = hdfDocumentShopID.Value
        Else

            If (Request.QueryString("DocumentID") IsNot Nothing) Then
                curDocumentID = Request.QueryString("DocumentID")
            End If
            If (Request.QueryString("DocumentShopID") IsNot Nothing) Then
                curDocumentShopID = Request.QueryString("DocumentShopID")
            End If
        End If

        If (LoadNewDocument(curDocumentShopID, curDocumentID, 0, 0, resultText) = True) Then

            If (SaveDocument(resultText) = False) Then

                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText.Replace("'", "") & "');", True)
                Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID"))
            Else

                Dim tmpDocData As POSInventoryPOROModule.Document_Data
                If (docTypeProperty.IsUseCompareForm = True) Then
                    tmpDocData = docROCompareData.MainDocument
                Else
                    tmpDocData = docROData
                End If

                If (tmpDocData.DocDetailList.Count > 0) Then
                    If (ApproveDocument(resultText) = False) Then

                        ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText & "');", True)
                    Else
                        Response.Redirect("ReceiveFromPO.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                    End If
                Else
                    ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & msgCheckMaterial & "');", True)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Deletes the lines whose checkboxes named chk were ticked. The browser posts all ticked
    ''' values as one comma-joined field, so "12,15" becomes the array {12, 15}, and a single value
    ''' becomes a one-item array. Each item is converted implicitly to Integer, so a value that is
    ''' not numeric throws.
    ''' </summary>
    Protected Sub btnDelete_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.ServerClick
        Dim chkList As String = ""
        Dim DocDetailID() As Integer, resultText As String = ""
        chkList = Request.Form("chk")
        Dim CheckBoxIDlist As String = ""
        Dim IDList() As String
        Dim i As Integer
        ReDim DocDetailID(-1)

        If chkList <> "" Then
            CheckBoxIDlist = chkList
            If CheckBoxIDlist.IndexOf(",") >= 0 Then
                IDList = CheckBoxIDlist.Split(",")
                ReDim DocDetailID(-1)
                For i = 0 To IDList.Length - 1
                    ' ReDim Preserve grows the array by one slot each time, and the new last slot
                    ' takes the next ID.
                    ReDim Preserve DocDetailID(DocDetailID.Length)
                    DocDetailID(DocDetailID.Length - 1) = IDList(i)
                Next
            Else
                ReDim DocDetailID(-1)
                ReDim Preserve DocDetailID(DocDetailID.Length)
                DocDetailID(DocDetailID.Length - 1) = CheckBoxIDlist
            End If
        End If

        ' Nothing happens when no box was ticked. The Add and Edit paths make the same delete call
        ' and differ only in the Action that selects them.
        If (DocDetailID.Count > 0) Then
            If (Request.QueryString("Action") = POSInventoryPOROModule.EnumReceiveStockDocumentStatus.Add) Then
                If (DeleteMaterialInDocDetail(DocDetailID, resultText) = True) Then
                    Response.Redirect("ReceiveFromPO.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    CheckForWorkingDocument(staffID, resultText)
                End If
            ElseIf (Request.QueryString("Action") = POSInventoryPOROModule.EnumReceiveStockDocumentStatus.Edit) Then
                If (DeleteMaterialInDocDetail(DocDetailID, resultText) = True) Then
                    Response.Redirect("ReceiveFromPO.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    CheckForWorkingDocument(staffID, resultText)
                End If
            End If
        End If
    End Sub

    Protected Sub btnCreateDocument_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateDocument.ServerClick
        Dim s As String = ""
        ' Opens the same search window as the search button, but with ROPOAction=1; that window is
        ' where a purchase order is chosen to receive from.
        s = "window.open('SearchDocument.aspx?RequestFormID=ReceiveFromPO&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "&ROPOAction=1','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", s, True)
    End Sub

    Protected Sub btnPrint_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.ServerClick
        Dim s As String = ""
        Dim UseCompareFormInt As Integer

        ' Converts the compare-form flag to 1 or 0 so it can go into the report URL as
        ' UseCompareForm.
        If (docTypeProperty.IsUseCompareForm = True) Then
            UseCompareFormInt = 1
        Else
            UseCompareFormInt = 0
        End If

        s = "window.open('Report/CRReportReceivePurchase.aspx?DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "&UseCompareForm=" & UseCompareFormInt & "&ROPOAction=1','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", s, True)
    End Sub

    ''' <summary>
    ''' Reloads and finishes the document. Afterwards a working document with status -1 sends the
    ''' user back to an empty receive page, and any other status goes to the default page; when
    ''' finishing fails, no redirect happens.
    ''' </summary>
    Protected Sub btnFinishDocument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinishDocument.Click
        Dim curDocumentID, curDocumentShopID As Integer
        Dim resultText As String = ""

        curDocumentID = 0
        curDocumentShopID = 0

        If ((Request.QueryString("Action") Is Nothing) Or (Request.QueryString("Action") = 1)) Then
            curDocumentID = hdfDocumentID.Value
            curDocumentShopID = hdfDocumentShopID.Value
        Else

            If (Request.QueryString("DocumentID") IsNot Nothing) Then
                curDocumentID = Request.QueryString("DocumentID")
            End If
            If (Request.QueryString("DocumentShopID") IsNot Nothing) Then
                curDocumentShopID = Request.QueryString("DocumentShopID")
            End If
        End If

        If (LoadNewDocument(curDocumentShopID, curDocumentID, 0, 0, resultText) = True) Then

            If (FinishDocument(resultText) = True) Then

                Dim tmpDocData As POSInventoryPOROModule.Document_Data

                If (docTypeProperty.IsUseCompareForm = True) Then
                    tmpDocData = docROCompareData.MainDocument
                Else
                    tmpDocData = docROData
                End If

                If (tmpDocData.DocumentStatus = -1) Then ' Working document
                    Response.Redirect("ReceiveFromPO.aspx?0=0" & pms_url)
                Else
                    Response.Redirect("../default.aspx?a=1" & pms_url)
                End If
            End If
        End If
    End Sub

    Protected Sub ddlUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlUnit.SelectedIndexChanged
        Dim curDocumentID, curDocumentShopID As Integer
        Dim resultText As String = ""

        curDocumentID = 0
        curDocumentShopID = 0

        If ((Request.QueryString("Action") Is Nothing) Or (Request.QueryString("Action") = 1)) Then
            curDocumentID = hdfDocumentID.Value
            curDocumentShopID = hdfDocumentShopID.Value
        Else

            If (Request.QueryString("DocumentID") IsNot Nothing) Then
                curDocumentID = Request.QueryString("DocumentID")
            End If
            If (Request.QueryString("DocumentShopID") IsNot Nothing) Then
                curDocumentShopID = Request.QueryString("DocumentShopID")
            End If
        End If

        If (LoadNewDocument(curDocumentShopID, curDocumentID, 0, 0, resultText) = True) Then
            ' After the reload, UnitName refreshes the line for the chosen unit and moves the
            ' focus to the price. The shop ID is read straight from the query string, even when
            ' the IDs above came from the hidden fields.
            UnitName(FocusControl.Price, hdfDocDetailID.Value, hdfMaterialID.Value, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))
        End If
    End Sub

    Protected Sub cmdEditMultipleDocDetail_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditMultipleDocDetail.ServerClick
        Dim s As String = ""
        ' Opens the editor for several lines at once with Action=6 and DisplayPrice=1, passing the
        ' current document IDs.
        s = "window.open('DocumentTemplate_EditMultiMaterials.aspx?Action=6&requestFormID=ReceiveFromPO&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&DisplayPrice=1" & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", s, True)
    End Sub

#Region "Focus Control Indicator"
    ''' <summary>
    ''' Initail is -1 and the other members follow it one by one: Code 0, Amount 1, Price 2, Unit 3,
    ''' Discount 4, isDiscount 5, VAT 6.
    ''' </summary>
    Public Enum FocusControl
        Initail = -1
        Code
        Amount
        Price
        Unit
        Discount
        isDiscount
        VAT
    End Enum
#End Region
End Class
