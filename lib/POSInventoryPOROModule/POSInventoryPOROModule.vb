Namespace POSInventoryPOROModule

    ''' <summary>
    ''' Receiving goods against purchase orders: the documents (type 1 purchase order, type 2 receive
    ''' from PO), their lines and the lists that the receive screen shows. Document statuses: 0 new,
    ''' 1 draft, 2 approved, 99 cancelled; a purchase order is 2 approved, 3 partly received or
    ''' 4 received in full (or finished).
    ''' </summary>
    Partial Public Class POSInventoryPOROModule

        Private Const PODocumentTypeID As Integer = 1
        ''' <summary>
        ''' The connection is used directly by Execute and by every objDB.List call, so the caller
        ''' must pass one that is already open and keep it open for the life of this object.
        ''' </summary>
        Private objDB As CDBUtil
        Private objCnn As MySqlConnection
        Private staffID As Integer
        Private invID As Integer
        Private langID As Integer

        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.invID = invID
            Me.langID = langID
        End Sub

#Region "Settings and rights"

        ''' <summary>
        ''' Reads one row of the setting table by name; when no row matches it returns an empty
        ''' text, so each "= "1"" flag below is then False.
        ''' </summary>
        Private Function Setting(ByVal name As String) As String
            Dim table As DataTable = objDB.List("select SettingValue from setting where SettingName = @p0", objCnn, name)
            If table.Rows.Count = 0 Then Return ""
            Return table.Rows(0)("SettingValue")
        End Function

        Private ReadOnly Property VATRate As Decimal
            Get
                ' Val takes the leading number of the setting text, so text without one gives a
                ' rate of 0. The rate is a percent: CalculateLine divides it by 100, so a setting
                ' of 7 means 7%.
                Return CDec(Val(Setting("VATRate")))
            End Get
        End Property

        Public ReadOnly Property CanEditMultipleDocDetail As Boolean
            Get
                Return Setting("CanEditMultipleDocDetail") = "1"
            End Get
        End Property

        Public ReadOnly Property AuthorizeWindowWhenApproveDocument As Boolean
            Get
                Return Setting("AuthorizeWindowWhenApproveDocument") = "1"
            End Get
        End Property

        Private Function StaffRight(ByVal column As String) As Boolean
            ' Reads one flag column of the staff's role by joining staffs to staffrole; the result
            ' is True only when the staff row exists and that column holds 1, so an unknown
            ' staffID gives False.
            Dim table As DataTable = objDB.List("select r." & column & " from staffs s join staffrole r on r.StaffRoleID = s.StaffRoleID where s.StaffID = @p0", objCnn, staffID)
            Return table.Rows.Count > 0 AndAlso CInt(table.Rows(0)(0)) = 1
        End Function

        Public ReadOnly Property StaffCanPODocument As Boolean
            Get
                Return StaffRight("CanPODocument")
            End Get
        End Property

        Public ReadOnly Property StaffCanApproveDocument As Boolean
            Get
                Return StaffRight("CanApproveDocument")
            End Get
        End Property

        Public ReadOnly Property StaffCanCancelDocument As Boolean
            Get
                Return StaffRight("CanCancelDocument")
            End Get
        End Property

        ''' <summary>
        ''' When the document type has no row, the returned object keeps its default values. The two
        ''' flags are set only from a stored 1, while the other two fields take the column values as
        ''' they are.
        ''' </summary>
        Public Function GetDocumentTypePropertyData(ByVal documentTypeID As Integer) As DocumentTypeProperty_Data
            Dim prop As New DocumentTypeProperty_Data
            Dim table As DataTable = objDB.List("select * from documenttype where DocumentTypeID = @p0", objCnn, documentTypeID)
            If table.Rows.Count > 0 Then
                Dim row As DataRow = table.Rows(0)
                prop.NewDocumentOnlyFromTemplate = CInt(row("NewDocumentOnlyFromTemplate")) = 1
                prop.CanEditDocDetailOnlyAmount = row("CanEditDocDetailOnlyAmount")
                prop.IsUseCompareForm = CInt(row("IsUseCompareForm")) = 1
                prop.CanReceiveAmountUpToPercent = row("CanReceiveAmountUpToPercent")
            End If
            Return prop
        End Function

#End Region

#Region "Shared helpers"

        Private Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using cmd As New MySqlCommand(sql, objCnn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Discount, net price and VAT of a line from its amount, price, discount and VAT type.</summary>
        Private Sub CalculateLine(ByVal line As DocDetail_Data, ByVal rate As Decimal)
            ' Worked example: Amount 10 at 50 gives gross 500; DiscountAmount 20 plus
            ' DiscountPercent 10 gives a discount of 20 + 50 = 70, leaving 430. At rate 7, Exclude
            ' adds VAT 30.1 and keeps net 430, while Include takes VAT 430*7/107 = 28.1308 out and
            ' leaves net 401.8692.
            Dim gross As Decimal = line.Amount * line.PricePerUnit
            ' A fixed discount and a percent discount add together. The percent is taken from the
            ' gross amount, not from the amount left after the fixed discount.
            line.MaterialDiscount = Math.Round(line.DiscountAmount + gross * line.DiscountPercent / 100, 4)
            Dim x As Decimal = gross - line.MaterialDiscount
            Select Case line.MaterialVATType
                Case EnumVatType.Exclude
                    line.MaterialVAT = Math.Round(x * rate / 100, 4)
                    line.MaterialNetPrice = x
                Case EnumVatType.Include
                    ' In an Include price the VAT is already contained in x, so the share
                    ' rate/(100+rate) is taken out of it rather than added on top.
                    line.MaterialVAT = Math.Round(x * rate / (100 + rate), 4)
                    line.MaterialNetPrice = x - line.MaterialVAT
                Case Else
                    line.MaterialVAT = 0
                    line.MaterialNetPrice = x
            End Select
        End Sub

        ''' <summary>A line's total: its net price and its VAT.</summary>
        Public Function CalculateMaterialTotalPrice(ByVal amount As Decimal, ByVal price As Decimal, ByVal discount As Decimal, ByVal isDiscountPercent As Boolean, ByVal vatType As Integer) As Decimal
            Dim line As New DocDetail_Data
            line.Amount = amount
            line.PricePerUnit = price
            ' Only one of the two discount fields is set; the other stays at its default, so
            ' CalculateLine adds nothing for it.
            If isDiscountPercent Then line.DiscountPercent = discount Else line.DiscountAmount = discount
            line.MaterialVATType = vatType
            CalculateLine(line, VATRate)
            ' Continuing the CalculateLine example, Exclude returns 430 + 30.1 = 460.1, while
            ' Include returns 430, because its VAT was part of the price.
            Return line.MaterialNetPrice + line.MaterialVAT
        End Function

        ''' <summary>What approved receive documents, other than excludeDocID, received of a PO line, in small units.</summary>
        Private Function ReceivedSmallAmount(ByVal poDocDetailID As Integer, ByVal excludeDocID As Integer) As Decimal
            ' Counts only receive lines whose document has status 2, converting each into small
            ' units through its unit's UnitSmallAmount. coalesce turns the case of no rows into 0,
            ' so the aggregate always returns exactly one row.
            Dim table As DataTable = objDB.List("select coalesce(sum(d.Amount * u.UnitSmallAmount), 0) from docdetail d join document r on r.DocumentID = d.DocumentID join materialunit u on u.UnitID = d.UnitID " &
                "where d.RefDocDetailID = @p0 and r.DocumentStatus = 2 and r.DocumentID <> @p1", objCnn, poDocDetailID, excludeDocID)
            Return table.Rows(0)(0)
        End Function

        ''' <summary>What is still open of a purchase order line (a row of POLines), in the line's unit.</summary>
        Private Function OpenAmount(ByVal poLine As DataRow) As Decimal
            ' Worked example: a PO line of 5 units of 12 small units each is 60 small units; with
            ' 30 already received, the result is (60 - 30) / 12 = 2.5 in the line's unit. Receipts
            ' above the ordered amount make the result negative.
            Return (poLine("Amount") * poLine("UnitSmallAmount") - ReceivedSmallAmount(poLine("DocDetailID"), 0)) / poLine("UnitSmallAmount")
        End Function

        ''' <summary>The lines of a purchase order, with the small units of their unit.</summary>
        Private Function POLines(ByVal poID As Integer) As DataTable
            ' Ordered by DocDetailID, so the lines always come back in the same order.
            Return objDB.List("select d.*, u.UnitSmallAmount from docdetail d join materialunit u on u.UnitID = d.UnitID where d.DocumentID = @p0 order by d.DocDetailID", objCnn, poID)
        End Function

        ''' <summary>A purchase order becomes 2, 3 or 4 from what its approved receive documents received.</summary>
        Private Sub UpdatePOStatus(ByVal poID As Integer)
            ' Starts from "nothing received" and "all received". Any line with a receipt sets the
            ' first flag, and any line short of its ordered small amount clears the second.
            Dim anyReceived As Boolean = False
            Dim allReceived As Boolean = True
            For Each row As DataRow In POLines(poID).Rows
                Dim received As Decimal = ReceivedSmallAmount(row("DocDetailID"), 0)
                If received > 0 Then anyReceived = True
                If received < row("Amount") * row("UnitSmallAmount") Then allReceived = False
            Next
            ' No receipts gives 2, every line received in full gives 4, and anything else gives 3.
            ' A purchase order without lines keeps anyReceived False and so becomes 2.
            Dim status As Integer = If(Not anyReceived, 2, If(allReceived, 4, 3))
            ' The DocumentTypeID condition means only a purchase order row can be changed, even if
            ' poID names a document of another type.
            Execute("update document set DocumentStatus = @p0 where DocumentID = @p1 and DocumentTypeID = @p2", status, poID, PODocumentTypeID)
        End Sub

        Private Function IsEditable(ByVal document As Document_Data, ByRef errMsg As String) As Boolean
            ' Only status 0 (new) and status 1 (draft) can be edited. errMsg is written only when
            ' the answer is False.
            If document.DocumentStatus = 0 Or document.DocumentStatus = 1 Then Return True
            errMsg = "The document cannot be changed in this status."
            Return False
        End Function

#End Region

    End Class

End Namespace
