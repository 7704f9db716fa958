Namespace POSInventoryPOROModule

    Public Enum EnumDiscountType
        Daft = 1
        Percent = 2
    End Enum

    Public Enum EnumVatType
        None = 0
        Exclude = 1
        Include = 2
    End Enum

    ''' <summary>The page's Action values for adding and editing a line.</summary>
    Public Enum EnumReceiveStockDocumentStatus
        Add = 2
        Edit = 3
    End Enum

    ''' <summary>
    ''' Only three of the status numbers used by the document code are named here, and that code
    ''' writes plain literals: 0 for a new receive document, 1 once it is saved, 2 on approval and
    ''' 99 on cancel; a purchase order in 3 is moved to 4 when it is finished.
    ''' </summary>
    Public Enum EnumDocumentStatus
        Draft = 1
        MultiplePODocumentWaitCompare = 3
        MultiplePODocumentCompareSuccess = 4
    End Enum

    Public Class DocSummary_Data
        Public SubTotal As Decimal
        Public Discount As Decimal
        Public NetPrice As Decimal
        Public TotalVAT As Decimal
        Public GrandTotal As Decimal
    End Class

    Public Class DocDetail_Data
        Public DocDetailID As Integer
        Public MaterialID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public UnitID As Integer
        Public UnitName As String = ""
        Public Amount As Decimal
        Public PricePerUnit As Decimal
        Public DiscountAmount As Decimal
        Public DiscountPercent As Decimal
        Public MaterialDiscount As Decimal
        Public MaterialNetPrice As Decimal
        Public MaterialVAT As Decimal
        Public MaterialVATType As Integer
        ''' <summary>The purchase order line that this line answers (0: none).</summary>
        Public RefDocDetailID As Integer
        ''' <summary>
        ''' Copied from the purchase order line's MaterialNetPrice and MaterialVAT; both are 0 when
        ''' RefDocDetailID matches no line.
        ''' </summary>
        Public ReferenceNetPrice As Decimal
        Public ReferenceProductTax As Decimal
    End Class

    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentTypeID As Integer
        Public DocumentTypeName As String = ""
        ''' <summary>
        ''' Numbered per document type and shop as the highest number so far plus one, so the first
        ''' document gets 1.
        ''' </summary>
        Public DocumentNumber As String = ""
        Public DocumentRefNumber As String = ""
        Public DocumentDate As Date
        Public DocumentNote As String = ""
        Public DocumentStatus As Integer
        ''' <summary>The purchase order's id, shop and status.</summary>
        Public RefDocumentID As Integer
        Public RefDocumentShopID As Integer
        Public DocumentRefStatus As Integer
        ''' <summary>
        ''' The number of other documents on the same purchase order that are not purchase orders
        ''' and are in status 2; this document is not counted.
        ''' </summary>
        Public CountNoForCompare As Integer
        Public VendorGroupID As Integer
        ''' <summary>
        ''' 0 when the vendor group row is missing.
        ''' </summary>
        Public VendorGroupShopID As Integer
        Public VendorID As Integer
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        Public DocSummary As New DocSummary_Data
        Public DocDetailList As New List(Of DocDetail_Data)
    End Class

    Public Class MainMaterial_Data
        ''' <summary>Line units per smallest unit: a small amount times this is an amount in the line's unit.</summary>
        Public UnitRatio As Decimal
        ''' <summary>What is still open of the PO line, in small units.</summary>
        Public UnitSmallAmount As Decimal
    End Class

    ''' <summary>One line of a receive document beside its purchase order line.</summary>
    Public Class CompareMaterial_Data
        Public MainMaterialData As New MainMaterial_Data
        ''' <summary>
        ''' OriginalSmallAmount times UnitRatio. For an order line of 2 units of 12 small each,
        ''' OriginalSmallAmount is 24. If the receive line's unit holds 6 small, UnitRatio is 1/6
        ''' and this value is 4. All amounts stay 0 when there is no order line.
        ''' </summary>
        Public OriginalDisplayAmount As Decimal
        Public OriginalSmallAmount As Decimal
        Public RequestSmallAmount As Decimal
    End Class

    Public Class DocumentWithCompareMaterial_Data
        Public MainDocument As New Document_Data
        Public CompareWithMaterialList As New List(Of CompareMaterial_Data)
    End Class

    Public Class DocumentTypeProperty_Data
        Public NewDocumentOnlyFromTemplate As Boolean
        Public CanEditDocDetailOnlyAmount As Integer
        Public IsUseCompareForm As Boolean
        Public CanReceiveAmountUpToPercent As Decimal
    End Class

    Public Class ListInventory_Data
        Public InventoryID As Integer
        Public InventoryName As String
    End Class

    Public Class ListVendorGroup_Data
        Public VendorGroupID As Integer
        Public VendorGroupName As String
    End Class

    Public Class ListVendorDetail_Data
        Public VendorID As Integer
        Public VendorName As String
    End Class

    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String
        ''' <summary>
        ''' Stays 1 unless the first purchase order line of this material still has more than 0
        ''' open.
        ''' </summary>
        Public AddAmount As Decimal
        Public MaterialTaxType As Integer
    End Class

    Public Class MaterialUnitForDocDetail_Data
        ''' <summary>
        ''' Holds the UnitID of any of the material's units, not only a large one.
        ''' </summary>
        Public UnitLargeID As Integer
        Public UnitLargeName As String
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

End Namespace
