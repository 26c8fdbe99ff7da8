Imports System.Globalization
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    ''' <summary>
    ''' Shared lookups of inventories (productlevel rows) for staff roles and their to inventories,
    ''' all through ListShop, plus the nested date lists.
    ''' </summary>
    Public Class Shops

        ' The inventories that a staff role works from.
        Public Shared Sub InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, _
                                           ByVal shopList As List(Of Shop_Data), ByRef msg As String)
            Try
                ' ListShop runs fully before AddRange, so a failed query adds nothing; the 0 is
                ' bound as @invID, which this query does not use.
                shopList.AddRange(ListShop(objCnn, "SELECT DISTINCT p.ProductLevelID, p.ProductLevelName FROM staffroleinventory s " & _
                    "INNER JOIN productlevel p ON p.ProductLevelID = s.InventoryID WHERE s.StaffRoleID = @staffRoleID ORDER BY p.ProductLevelID", 0, staffRoleID))
            Catch ex As Exception
                ' msg is written only on failure, so a caller has to set it before the call to
                ' tell success apart.
                msg = ex.Message
            End Try
        End Sub

        ' The connections of a shop (shop 1: the head office).
        Public Shared Function GetIPConnection(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByRef msg As String) As List(Of IPConnection_Data)
            Dim result As New List(Of IPConnection_Data)
            Try
                Using cmd As New MySqlCommand("SELECT IPConnection, DatabaseName FROM ipconnection WHERE ShopID = @shopID", objCnn)
                    cmd.Parameters.AddWithValue("@shopID", shopID)
                    Using reader As MySqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            Dim data As New IPConnection_Data
                            data.IPConnection = reader.GetString(0)
                            data.DatabaseName = reader.GetString(1)
                            result.Add(data)
                        End While
                    End Using
                End Using
            Catch ex As Exception
                msg = ex.Message
            End Try
            Return result
        End Function

        ' The from inventories when the staff role has none for the document type: the inventory itself and those the role works from.
        Public Shared Function GetInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' Unlike InventoryDefault, errors are not caught and reach the caller.
            Return ListShop(objCnn, "SELECT ProductLevelID, ProductLevelName FROM productlevel WHERE ProductLevelID = @invID " & _
                "OR ProductLevelID IN (SELECT InventoryID FROM staffroleinventory WHERE StaffRoleID = @staffRoleID) ORDER BY ProductLevelID", invID, staffRoleID)
        End Function

        ' The to inventories of an inventory, of every document type, when there are none for the document type.
        Public Shared Function GetToInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal fromInvID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' DISTINCT because inventoryview holds a row per document type, so the same to
            ' inventory can come several times for one from inventory.
            Return ListShop(objCnn, "SELECT DISTINCT p.ProductLevelID, p.ProductLevelName FROM inventoryview v " & _
                "INNER JOIN productlevel p ON p.ProductLevelID = v.ToInventoryID WHERE v.InventoryID = @invID ORDER BY p.ProductLevelID", fromInvID, staffRoleID)
        End Function

        ''' <summary>
        ''' Both parameters are bound on every call so one helper serves all three queries; the SQL
        ''' must select the id as column 0 and the name as column 1.
        ''' </summary>
        Private Shared Function ListShop(ByVal objCnn As MySqlConnection, ByVal sql As String, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            Dim result As New List(Of Shop_Data)
            Using cmd As New MySqlCommand(sql, objCnn)
                cmd.Parameters.AddWithValue("@invID", invID)
                cmd.Parameters.AddWithValue("@staffRoleID", staffRoleID)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim shop As New Shop_Data
                        shop.ProductLevelID = reader.GetInt32(0)
                        shop.ProductLevelName = reader.GetString(1)
                        result.Add(shop)
                    End While
                End Using
            End Using
            Return result
        End Function

        ' The day, month and year lists of the date filters: Value is the Gregorian number, Text in the language (2: Thai, Buddhist-era years).
        Public Class DropDownListDate
            Public Shared Function Year(ByVal langID As Integer, ByVal yearsBack As Integer, ByVal yearsAhead As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                ' Runs from the current year minus yearsBack to the current year plus yearsAhead,
                ' both ends included: 2 back and 1 ahead give four items; a negative total span
                ' gives an empty list.
                For value As Integer = Date.Now.Year - yearsBack To Date.Now.Year + yearsAhead
                    ' Thai text adds 543 while Value stays Gregorian: Value 2000 shows as 2543, so
                    ' the selected Value can build a Date directly.
                    result.Add(NewItem(CStr(If(langID = 2, value + 543, value)), value))
                Next
                Return result
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                ' Indexed by month minus 1, so January is item 0.
                Dim thaiMonths() As String = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", _
                                              "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}
                For value As Integer = 1 To 12
                    ' Other languages take English names from the invariant culture, whatever
                    ' culture the server runs in.
                    result.Add(NewItem(If(langID = 2, thaiMonths(value - 1), CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(value)), value))
                Next
                Return result
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                ' The same 31 days whatever the month, so a day such as 31 is offered for every
                ' month.
                For value As Integer = 1 To 31
                    result.Add(NewItem(CStr(value), value))
                Next
                Return result
            End Function

            Private Shared Function NewItem(ByVal text As String, ByVal value As Integer) As DropDownListDate_Data
                Dim item As New DropDownListDate_Data
                item.Text = text
                item.Value = value
                Return item
            End Function
        End Class
    End Class
End Namespace
