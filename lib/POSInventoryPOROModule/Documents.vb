Namespace POSInventoryPOROModule

    Partial Public Class POSInventoryPOROModule

#Region "Load"

        ''' <summary>Fills the document, its lines and its summary from the database.</summary>
        Private Function ReadDocument(ByVal docID As Integer, ByVal shopID As Integer, ByVal document As Document_Data) As Boolean
            ' The type is inner-joined, so a document whose type row is gone reads as not found.
            ' The vendor group and the referenced document are left-joined, so VendorGroupShopID
            ' may be null and RefStatus is 0 when there is no referenced document.
            Dim table As DataTable = objDB.List("select d.*, t.DocumentTypeName, g.ShopID as VendorGroupShopID, coalesce(p.DocumentStatus, 0) as RefStatus from document d " &
                "join documenttype t on t.DocumentTypeID = d.DocumentTypeID left join vendorgroup g on g.VendorGroupID = d.VendorGroupID " &
                "left join document p on p.DocumentID = d.RefDocumentID where d.DocumentID = @p0 and d.ShopID = @p1", objCnn, docID, shopID)
            ' The document object is left untouched here; callers treat False as not found.
            If table.Rows.Count = 0 Then Return False
            Dim row As DataRow = table.Rows(0)
            With document
                .DocumentID = row("DocumentID")
                .DocumentShopID = row("ShopID")
                .DocumentTypeID = row("DocumentTypeID")
                .DocumentTypeName = row("DocumentTypeName")
                .DocumentNumber = row("DocumentNumber").ToString
                .DocumentRefNumber = row("DocumentRefNumber")
                .DocumentDate = row("DocumentDate")
                .DocumentNote = row("DocumentNote")
                .DocumentStatus = row("DocumentStatus")
                .RefDocumentID = row("RefDocumentID")
                .RefDocumentShopID = row("RefShopID")
                .DocumentRefStatus = row("RefStatus")
                .VendorGroupID = row("VendorGroupID")
                ' A null from the vendor group left join becomes 0.
                .VendorGroupShopID = If(IsDBNull(row("VendorGroupShopID")), 0, row("VendorGroupShopID"))
                .VendorID = row("VendorID")
                .InsertStaffID = row("InsertStaffID")
                .UpdateStaffID = row("UpdateStaffID")
                .ApproveDocStaffID = row("ApproveStaffID")
                .CancelStaffID = row("CancelStaffID")
                ' Reuses .RefDocumentID and .DocumentID, which were set just above, so this must
                ' stay after those assignments.
                .CountNoForCompare = objDB.List("select count(*) from document where RefDocumentID = @p0 and DocumentTypeID <> @p1 and DocumentStatus = 2 and DocumentID <> @p2",
                    objCnn, .RefDocumentID, PODocumentTypeID, .DocumentID).Rows(0)(0)
                ' The same object is read again after every change. Without this reset, the totals
                ' and lines would add onto those of the previous read.
                .DocSummary = New DocSummary_Data
                .DocDetailList.Clear()
            End With
            ' Ordered by DocDetailID, which fixes the index that UpdateDocDetailForRODocument and
            ' the compare list rely on. Lines whose material or unit row is missing are dropped by
            ' the inner joins. RefNet and RefVAT are 0 when no order line matches.
            Dim lines As DataTable = objDB.List("select d.*, m.MaterialCode, m.MaterialName, u.UnitName, coalesce(p.MaterialNetPrice, 0) as RefNet, coalesce(p.MaterialVAT, 0) as RefVAT " &
                "from docdetail d join materials m on m.MaterialID = d.MaterialID join materialunit u on u.UnitID = d.UnitID " &
                "left join docdetail p on p.DocDetailID = d.RefDocDetailID where d.DocumentID = @p0 order by d.DocDetailID", objCnn, docID)
            For Each r As DataRow In lines.Rows
                Dim line As New DocDetail_Data
                line.DocDetailID = r("DocDetailID")
                line.MaterialID = r("MaterialID")
                line.MaterialCode = r("MaterialCode")
                line.MaterialName = r("MaterialName")
                line.UnitID = r("UnitID")
                line.UnitName = r("UnitName")
                line.Amount = r("Amount")
                line.PricePerUnit = r("PricePerUnit")
                line.DiscountAmount = r("DiscountAmount")
                line.DiscountPercent = r("DiscountPercent")
                line.MaterialDiscount = r("MaterialDiscount")
                line.MaterialNetPrice = r("MaterialNetPrice")
                line.MaterialVAT = r("MaterialVAT")
                line.MaterialVATType = r("MaterialVATType")
                line.RefDocDetailID = r("RefDocDetailID")
                line.ReferenceNetPrice = r("RefNet")
                line.ReferenceProductTax = r("RefVAT")
                document.DocDetailList.Add(line)
                With document.DocSummary
                    ' For Amount 3 and PricePerUnit 4, SubTotal grows by 12. GrandTotal grows by
                    ' that line's net price plus its VAT.
                    .SubTotal += line.Amount * line.PricePerUnit
                    .Discount += line.MaterialDiscount
                    .TotalVAT += line.MaterialVAT
                    .GrandTotal += line.MaterialNetPrice + line.MaterialVAT
                End With
            Next
            ' Derived only after every line is summed.
            document.DocSummary.NetPrice = document.DocSummary.SubTotal - document.DocSummary.Discount
            Return True
        End Function

        ''' <summary>
        ''' Loads a document. An old document that is another new (status 0) receive document of this
        ''' staff is cancelled first.
        ''' </summary>
        Public Function LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal flag As Boolean, ByVal oldDocID As Integer, ByVal oldShopID As Integer, ByVal document As Document_Data, ByRef errMsg As String) As Boolean
            ' An old document is looked at only when its id is positive and it is not the same id
            ' and shop pair being loaded.
            If oldDocID > 0 And Not (oldDocID = docID And oldShopID = shopID) Then
                Dim oldDocument As New Document_Data
                ' It is cancelled only if it is still new (status 0), is not a purchase order and
                ' was inserted by this module's staffID.
                If ReadDocument(oldDocID, oldShopID, oldDocument) AndAlso oldDocument.DocumentStatus = 0 And oldDocument.DocumentTypeID <> PODocumentTypeID And oldDocument.InsertStaffID = staffID Then
                    CancelDocument(oldDocument, errMsg)
                End If
            End If
            ' On success, the document passed in now holds the loaded data.
            If ReadDocument(docID, shopID, document) Then Return True
            errMsg = "Document not found."
            Return False
        End Function

        ''' <summary>Loads a document and sets each line beside its purchase order line.</summary>
        Public Function CompareDocument_LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal flag As Boolean, ByVal oldDocID As Integer, ByVal oldShopID As Integer, ByVal compareDocument As DocumentWithCompareMaterial_Data, ByRef errMsg As String) As Boolean
            ' Loading through LoadDocumentDetail means the old-document cancel also applies here.
            If Not LoadDocumentDetail(docID, shopID, flag, oldDocID, oldShopID, compareDocument.MainDocument, errMsg) Then Return False
            ' Rebuilt with one entry per line in the same order, so entry i belongs to
            ' DocDetailList(i).
            compareDocument.CompareWithMaterialList.Clear()
            For Each line As DocDetail_Data In compareDocument.MainDocument.DocDetailList
                Dim compare As New CompareMaterial_Data
                ' A unit with UnitSmallAmount 6 gives a ratio of 1/6. A zero UnitSmallAmount
                ' throws DivideByZeroException, and a missing unit row makes Rows(0) fail.
                compare.MainMaterialData.UnitRatio = 1 / CDec(objDB.List("select UnitSmallAmount from materialunit where UnitID = @p0", objCnn, line.UnitID).Rows(0)(0))
                ' The order line's amount converted to small units.
                Dim poLine As DataTable = objDB.List("select d.Amount * u.UnitSmallAmount from docdetail d join materialunit u on u.UnitID = d.UnitID where d.DocDetailID = @p0", objCnn, line.RefDocDetailID)
                ' Lines without an order line keep every amount at 0.
                If poLine.Rows.Count > 0 Then
                    compare.OriginalSmallAmount = poLine.Rows(0)(0)
                    compare.RequestSmallAmount = ReceivedSmallAmount(line.RefDocDetailID, compareDocument.MainDocument.DocumentID)
                    ' With 24 ordered and ReceivedSmallAmount at 10, 14 small units are still
                    ' open.
                    compare.MainMaterialData.UnitSmallAmount = compare.OriginalSmallAmount - compare.RequestSmallAmount
                    compare.OriginalDisplayAmount = compare.OriginalSmallAmount * compare.MainMaterialData.UnitRatio
                End If
                compareDocument.CompareWithMaterialList.Add(compare)
            Next
            Return True
        End Function

        ''' <summary>The staff's latest receive document of this inventory in status 0 or 1.</summary>
        Public Function SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal documentTypeID As Integer, ByRef isFound As Boolean, ByVal document As Document_Data, ByRef errMsg As String) As Boolean
            ' The newest document by id wins. The module's invID, not a parameter, picks the
            ' inventory.
            Dim table As DataTable = objDB.List("select DocumentID, ShopID from document where InsertStaffID = @p0 and DocumentTypeID = @p1 and ShopID = @p2 and DocumentStatus in (0, 1) order by DocumentID desc limit 1",
                objCnn, staffID, documentTypeID, invID)
            isFound = table.Rows.Count > 0
            ' Returns False with isFound False and errMsg unchanged, so a caller can tell "none"
            ' apart from a load error.
            If Not isFound Then Return False
            ' oldDocID 0 means no old document is cancelled.
            Return LoadDocumentDetail(table.Rows(0)("DocumentID"), table.Rows(0)("ShopID"), False, 0, 0, document, errMsg)
        End Function

        Public Function CompareDocument_SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal documentTypeID As Integer, ByRef isFound As Boolean, ByVal compareDocument As DocumentWithCompareMaterial_Data, ByRef errMsg As String) As Boolean
            If Not SearchWorkingDocumentForThisStaff(staffID, documentTypeID, isFound, compareDocument.MainDocument, errMsg) Then Return False
            ' Reloads the main document and builds the compare list beside it.
            Return CompareDocument_LoadDocumentDetail(compareDocument.MainDocument.DocumentID, compareDocument.MainDocument.DocumentShopID, False, 0, 0, compareDocument, errMsg)
        End Function

#End Region

#Region "A document's life"

        ''' <summary>
        ''' A new receive document (status 0) from an approved or partly received purchase order, with
        ''' one line for what is still open of each of the order's lines.
        ''' </summary>
        Public Function NewRODocumentFromPO(ByVal documentTypeID As Integer, ByVal poID As Integer, ByVal poShopID As Integer, ByVal poStatus As Integer, ByVal shopID As Integer, ByVal document As Document_Data, ByRef errMsg As String) As Boolean
            Dim po As New Document_Data
            ' The reference must read as a purchase order, not just any document.
            If Not ReadDocument(poID, poShopID, po) OrElse po.DocumentTypeID <> PODocumentTypeID Then
                errMsg = "Purchase order not found."
                Return False
            End If
            If po.DocumentStatus <> 2 And po.DocumentStatus <> 3 Then
                errMsg = "This purchase order cannot be received."
                Return False
            End If
            ' For example, if the highest existing number is 7, the new document gets 8.
            Dim number As Integer = objDB.List("select coalesce(max(DocumentNumber), 0) + 1 from document where DocumentTypeID = @p0 and ShopID = @p1", objCnn, documentTypeID, shopID).Rows(0)(0)
            ' Created in status 0, dated today, with the vendor copied from the order and a
            ' reference back to it.
            Execute("insert into document (ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, VendorGroupID, VendorID, RefDocumentID, RefShopID, InsertStaffID) " &
                "values (@p0, @p1, @p2, curdate(), 0, @p3, @p4, @p5, @p6, @p7)", shopID, documentTypeID, number, po.VendorGroupID, po.VendorID, poID, poShopID, staffID)
            ' Read on the same connection as the insert.
            Dim newID As Integer = objDB.List("select last_insert_id()", objCnn).Rows(0)(0)
            ' The rate is read once and used for every line.
            Dim rate As Decimal = VATRate
            For Each row As DataRow In POLines(poID).Rows
                Dim line As New DocDetail_Data
                line.Amount = OpenAmount(row)
                ' Order lines with nothing above 0 open get no receive line.
                If line.Amount > 0 Then
                    line.MaterialID = row("MaterialID")
                    line.UnitID = row("UnitID")
                    line.PricePerUnit = row("PricePerUnit")
                    line.DiscountAmount = row("DiscountAmount")
                    line.DiscountPercent = row("DiscountPercent")
                    line.MaterialVATType = row("MaterialVATType")
                    line.RefDocDetailID = row("DocDetailID")
                    CalculateLine(line, rate)
                    InsertLine(newID, shopID, line)
                End If
            Next
            ' Reread so the caller's object holds the stored ids, names and totals.
            Return ReadDocument(newID, shopID, document)
        End Function

        ''' <summary>Stores date, note and invoice number; a new document (0) becomes a draft (1).</summary>
        Public Function SaveROFromPODocumentDataIntoDB(ByVal document As Document_Data, ByVal documentDate As Date, ByVal note As String, ByVal invoice As String, ByRef errMsg As String) As Boolean
            If Not IsEditable(document, errMsg) Then Return False
            ' Status becomes 1 whether the document was in 0 or already in 1.
            Execute("update document set DocumentDate = @p0, DocumentNote = @p1, DocumentRefNumber = @p2, UpdateStaffID = @p3, DocumentStatus = 1 where DocumentID = @p4",
                documentDate, note, invoice, staffID, document.DocumentID)
            Return ReadDocument(document.DocumentID, document.DocumentShopID, document)
        End Function

        ''' <summary>Refuses a document dated before its purchase order or after today; else newDate is its date.</summary>
        Public Function Document_CheckValidDateForApproveDocument(ByVal document As Document_Data, ByRef newDate As Date, ByRef errMsg As String) As Boolean
            Dim po As New Document_Data
            ' This check runs only when the order reads. For an order dated the 5th, a document
            ' dated the 3rd is refused.
            If ReadDocument(document.RefDocumentID, document.RefDocumentShopID, po) AndAlso document.DocumentDate < po.DocumentDate Then
                errMsg = "The document date cannot be before the purchase order date (" & po.DocumentDate.ToString("yyyy-MM-dd") & ")."
                Return False
            End If
            ' Compared with Date.Today, so any date later than today is refused.
            If document.DocumentDate > Date.Today Then
                errMsg = "The document date cannot be after today."
                Return False
            End If
            ' This is the date ApproveROFromPODocumentData then stores.
            newDate = document.DocumentDate
            Return True
        End Function

        Public Function ApproveROFromPODocumentData(ByVal document As Document_Data, ByVal newDate As Date, ByRef errMsg As String) As Boolean
            If Not IsEditable(document, errMsg) Then Return False
            ' Stores status 2, the approver and the checked date together.
            Execute("update document set DocumentStatus = 2, ApproveStaffID = @p0, DocumentDate = @p1 where DocumentID = @p2", staffID, newDate, document.DocumentID)
            ' The order's status is refreshed only after this document's new status is stored.
            UpdatePOStatus(document.RefDocumentID)
            Return ReadDocument(document.DocumentID, document.DocumentShopID, document)
        End Function

        Public Function CancelDocument(ByVal document As Document_Data, ByRef errMsg As String) As Boolean
            ' Any other status can be cancelled, approved ones included, since IsEditable is not
            ' consulted here.
            If document.DocumentStatus = 99 Then
                errMsg = "The document is already cancelled."
                Return False
            End If
            Execute("update document set DocumentStatus = 99, CancelStaffID = @p0 where DocumentID = @p1", staffID, document.DocumentID)
            ' Refreshed after the cancel is stored.
            UpdatePOStatus(document.RefDocumentID)
            Return ReadDocument(document.DocumentID, document.DocumentShopID, document)
        End Function

        ''' <summary>Closes a partly received purchase order: it becomes 4.</summary>
        Public Function FinishPODocumentDataFromRO(ByVal document As Document_Data, ByRef errMsg As String) As Boolean
            ' Updates the referenced purchase order, not this document. The where clause limits it
            ' to a purchase order in status 3, and a zero result from Execute is taken as no such
            ' order.
            If Execute("update document set DocumentStatus = 4, UpdateStaffID = @p0 where DocumentID = @p1 and DocumentTypeID = @p2 and DocumentStatus = 3", staffID, document.RefDocumentID, PODocumentTypeID) = 0 Then
                errMsg = "Only a partly received purchase order can be finished."
                Return False
            End If
            ' Rereading this document brings the order's new status into DocumentRefStatus.
            Return ReadDocument(document.DocumentID, document.DocumentShopID, document)
        End Function

#End Region

    End Class

End Namespace
