Namespace POSInventoryPOROModule

    Partial Public Class POSInventoryPOROModule

#Region "Lists"

        ''' <summary>The inventories that the staff role may use.</summary>
        Public Function ListInventoryName(ByVal staffRoleID As Integer, ByVal documentTypeID As Integer, ByVal list As List(Of ListInventory_Data), ByRef errMsg As String) As Boolean
            ' The same query as InventoryUtil.InventoryDefault, but an empty result still returns
            ' True. Rows are appended to the caller's list without clearing it.
            For Each row As DataRow In objDB.List("select s.ShopID, s.ShopName from staffroleinventory r join shop s on s.ShopID = r.ShopID where r.StaffRoleID = @p0 order by s.ShopID", objCnn, staffRoleID).Rows
                list.Add(New ListInventory_Data With {.InventoryID = row("ShopID"), .InventoryName = row("ShopName")})
            Next
            Return True
        End Function

        Public Function Vendor_ListVendorGroup(ByVal list As List(Of ListVendorGroup_Data), ByRef errMsg As String) As Boolean
            ' Appended in name order; the list is not cleared first.
            For Each row As DataRow In objDB.List("select VendorGroupID, VendorGroupName from vendorgroup order by VendorGroupName", objCnn).Rows
                list.Add(New ListVendorGroup_Data With {.VendorGroupID = row("VendorGroupID"), .VendorGroupName = row("VendorGroupName")})
            Next
            Return True
        End Function

        ''' <summary>The vendors of a vendor group.</summary>
        Public Function Vendor_ListVendor(ByVal vendorGroupID As Integer, ByVal shopID As Integer, ByVal list As List(Of ListVendorDetail_Data), ByRef errMsg As String) As Boolean
            ' Only vendors that match both the group and the shop.
            For Each row As DataRow In objDB.List("select VendorID, VendorName from vendors where VendorGroupID = @p0 and ShopID = @p1 order by VendorName", objCnn, vendorGroupID, shopID).Rows
                list.Add(New ListVendorDetail_Data With {.VendorID = row("VendorID"), .VendorName = row("VendorName")})
            Next
            Return True
        End Function

#End Region

#Region "Materials"

        ''' <summary>
        ''' The material with that code. AddAmount is what the document's purchase order still has
        ''' open of it (in the order line's unit), else 1.
        ''' </summary>
        Public Function Material_GetMaterialByCode(ByVal code As String, ByVal document As Document_Data, ByVal list As List(Of ListMaterialDetail_Data), ByRef errMsg As String) As Boolean
            ' If several materials share the code, the first row returned is used.
            Dim table As DataTable = objDB.List("select MaterialID, MaterialName, MaterialTaxType from materials where MaterialCode = @p0", objCnn, code)
            If table.Rows.Count = 0 Then
                errMsg = "No Data"
                Return False
            End If
            Dim material As New ListMaterialDetail_Data With {.MaterialID = table.Rows(0)("MaterialID"), .MaterialName = table.Rows(0)("MaterialName"), .MaterialTaxType = table.Rows(0)("MaterialTaxType"), .AddAmount = 1}
            ' Only the first order line of this material is looked at, even if its open amount is
            ' 0.
            For Each row As DataRow In POLines(document.RefDocumentID).Rows
                If row("MaterialID") = material.MaterialID Then
                    Dim open As Decimal = OpenAmount(row)
                    If open > 0 Then material.AddAmount = open
                    Exit For
                End If
            Next
            list.Add(material)
            Return True
        End Function

        ''' <summary>The material's units with their prices, the default one flagged.</summary>
        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal document As Document_Data, ByVal docDetailID As Integer, ByVal materialID As Integer, ByVal flag As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Dim units As New List(Of MaterialUnitForDocDetail_Data)
            ' Sorted by UnitSmallAmount, smallest first. IsDefault is true only for a stored value
            ' of 1.
            For Each row As DataRow In objDB.List("select UnitID, UnitName, DefaultPrice, IsDefault from materialunit where MaterialID = @p0 order by UnitSmallAmount", objCnn, materialID).Rows
                units.Add(New MaterialUnitForDocDetail_Data With {.UnitLargeID = row("UnitID"), .UnitLargeName = row("UnitName"), .DefaultPrice = row("DefaultPrice"), .IsDefault = CInt(row("IsDefault")) = 1})
            Next
            Return units
        End Function

#End Region

#Region "Lines"

        Private Sub InsertLine(ByVal docID As Integer, ByVal shopID As Integer, ByVal line As DocDetail_Data)
            ' The thirteen values follow the column order. DocDetailID is not written here, so the
            ' database assigns the new line's id.
            Execute("insert into docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType, RefDocDetailID) " &
                "values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)", docID, shopID, line.MaterialID, line.UnitID, line.Amount, line.PricePerUnit,
                line.DiscountAmount, line.DiscountPercent, line.MaterialDiscount, line.MaterialNetPrice, line.MaterialVAT, line.MaterialVATType, line.RefDocDetailID)
        End Sub

        ''' <summary>
        ''' CalculateLine runs after every input is set, so it works from the new values and the
        ''' current VATRate.
        ''' </summary>
        Private Sub SetLine(ByVal line As DocDetail_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer)
            line.MaterialID = materialID
            line.Amount = amount
            line.UnitID = unitID
            line.PricePerUnit = price
            line.DiscountAmount = discountAmount
            line.DiscountPercent = discountPercent
            line.MaterialVATType = vatType
            CalculateLine(line, VATRate)
        End Sub

        ''' <summary>Adds a line; it answers the purchase order's line of the same material, if there is one.</summary>
        Public Function AddDocDetailForRODocument(ByVal document As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef errMsg As String) As Boolean
            ' Nothing is inserted into a document that IsEditable refuses.
            If Not IsEditable(document, errMsg) Then Return False
            Dim line As New DocDetail_Data
            SetLine(line, materialID, amount, unitID, price, discountAmount, discountPercent, vatType)
            ' The first order line of the same material is referenced; with none, RefDocDetailID
            ' stays 0.
            For Each row As DataRow In POLines(document.RefDocumentID).Rows
                If row("MaterialID") = materialID Then
                    line.RefDocDetailID = row("DocDetailID")
                    Exit For
                End If
            Next
            InsertLine(document.DocumentID, document.DocumentShopID, line)
            ' Reread so the new line shows up with its id and the totals include it.
            Return ReadDocument(document.DocumentID, document.DocumentShopID, document)
        End Function

        ''' <summary>Updates the line at that index of the document's list.</summary>
        Public Function UpdateDocDetailForRODocument(ByVal document As Document_Data, ByVal indexList As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef errMsg As String) As Boolean
            If Not IsEditable(document, errMsg) Then Return False
            ' The index points into the list as last read, ordered by DocDetailID. If the list is
            ' stale, it may name a different line.
            If indexList < 0 Or indexList >= document.DocDetailList.Count Then
                errMsg = "The line was not found."
                Return False
            End If
            Dim line As DocDetail_Data = document.DocDetailList(indexList)
            ' Edits the in-memory line in place. RefDocDetailID is left as it was, and the update
            ' below does not write it.
            SetLine(line, materialID, amount, unitID, price, discountAmount, discountPercent, vatType)
            ' Matched by DocDetailID alone.
            Execute("update docdetail set MaterialID = @p0, UnitID = @p1, Amount = @p2, PricePerUnit = @p3, DiscountAmount = @p4, DiscountPercent = @p5, MaterialDiscount = @p6, " &
                "MaterialNetPrice = @p7, MaterialVAT = @p8, MaterialVATType = @p9 where DocDetailID = @p10", line.MaterialID, line.UnitID, line.Amount, line.PricePerUnit,
                line.DiscountAmount, line.DiscountPercent, line.MaterialDiscount, line.MaterialNetPrice, line.MaterialVAT, line.MaterialVATType, line.DocDetailID)
            Return ReadDocument(document.DocumentID, document.DocumentShopID, document)
        End Function

        Public Function DeleteDocDetail(ByVal docDetailIDs() As Integer, ByVal document As Document_Data, ByRef errMsg As String) As Boolean
            If Not IsEditable(document, errMsg) Then Return False
            ' Each id is deleted only if it belongs to this document. Unknown ids remove nothing,
            ' and an empty array just rereads the document.
            For Each id As Integer In docDetailIDs
                Execute("delete from docdetail where DocDetailID = @p0 and DocumentID = @p1", id, document.DocumentID)
            Next
            Return ReadDocument(document.DocumentID, document.DocumentShopID, document)
        End Function

#End Region

    End Class

End Namespace
