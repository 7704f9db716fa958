Namespace ClsWebInventory

    ''' <summary>An inventory (a row of table shop).</summary>
    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String = ""
    End Class

    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    Public Class DropDownListDate_Data
        Public Text As String = ""
        Public Value As Integer
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
    End Class

    Public Class InventoryUtil

        ''' <summary>The button disables itself when clicked and posts back (its ServerClick still fires).
        ''' The script ends with ";" because Mono appends its own postback call to onclick without a separator.</summary>
        Public Shared Sub ClickOnceButton(ByVal page As Page, ByVal button As HtmlButton)
            button.Attributes("onclick") = "this.disabled=true;" & page.ClientScript.GetPostBackEventReference(button, "") & ";"
        End Sub

        ''' <summary>Adds to shopList the inventories that the staff role may use; responseMsg is set when there are none.</summary>
        Public Shared Sub InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal shopList As List(Of Shop_Data), ByRef responseMsg As String)
            Dim table As DataTable = objDB.List("select s.ShopID, s.ShopName from staffroleinventory r inner join shop s on s.ShopID = r.ShopID where r.StaffRoleID = @p0 order by s.ShopID", objCnn, staffRoleID)
            For Each row As DataRow In table.Rows
                shopList.Add(New Shop_Data With {.ProductLevelID = row("ShopID"), .ProductLevelName = row("ShopName")})
            Next
            If shopList.Count = 0 Then
                responseMsg = "No inventory is assigned to staff role " & staffRoleID & "."
            End If
        End Sub

    End Class

    Public Class Documents

        ''' <summary>The document status names in that language (Value = DocumentStatus); opens its own connection.</summary>
        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Dim result As New List(Of ListItem_Data)
            Dim objDB As New CDBUtil
            Using objCnn As MySqlConnection = objDB.EstablishConnection()
                Dim table As DataTable = objDB.List("select DocumentStatus, StatusName from documentstatus where LangID = @p0 order by DocumentStatus", objCnn, langID)
                For Each row As DataRow In table.Rows
                    result.Add(New ListItem_Data With {.Value = row("DocumentStatus"), .Text = row("StatusName")})
                Next
            End Using
            Return result
        End Function

    End Class

    Public Class Shops

        ''' <summary>All inventories (table shop) by ShopID; invID and staffRoleID do not narrow the list.</summary>
        Public Shared Function GetInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            Dim result As New List(Of Shop_Data)
            Dim table As DataTable = objDB.List("select ShopID, ShopName from shop order by ShopID", objCnn)
            For Each row As DataRow In table.Rows
                result.Add(New Shop_Data With {.ProductLevelID = row("ShopID"), .ProductLevelName = row("ShopName")})
            Next
            Return result
        End Function

        ''' <summary>Items of the year, month and day lists (English only: langID is not used).</summary>
        Public Class DropDownListDate

            ''' <summary>This year - startYears to this year + endYears.</summary>
            Public Shared Function Year(ByVal langID As Integer, ByVal startYears As Integer, ByVal endYears As Integer) As List(Of DropDownListDate_Data)
                Dim thisYear As Integer = Date.Today.Year
                Return Numbers(thisYear - startYears, thisYear + endYears)
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Return Numbers(1, 12)
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Return Numbers(1, 31)
            End Function

            Private Shared Function Numbers(ByVal first As Integer, ByVal last As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                For i As Integer = first To last
                    result.Add(New DropDownListDate_Data With {.Text = i.ToString(), .Value = i})
                Next
                Return result
            End Function

        End Class

    End Class

    Public Class Staffs

        ''' <summary>The staff's first and last name (table staffs); False with errMsg, and empty names, for an unknown staff.</summary>
        Public Shared Function StaffInfo(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByRef staff As Staff_Data, ByRef errMsg As String) As Boolean
            staff = New Staff_Data
            Dim table As DataTable = objDB.List("select StaffFirstName, StaffLastName from staffs where StaffID = @p0", objCnn, staffID)
            If table.Rows.Count = 0 Then
                errMsg = "Staff " & staffID & " not found."
                Return False
            End If
            staff.StaffFirstName = table.Rows(0)("StaffFirstName")
            staff.StaffLastName = table.Rows(0)("StaffLastName")
            Return True
        End Function

    End Class

End Namespace
