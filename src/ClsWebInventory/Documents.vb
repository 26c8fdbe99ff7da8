Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    ''' <summary>
    ''' Shared helpers with no state: a program property read and the status lists that the search
    ''' pages offer.
    ''' </summary>
    Public Class Documents

        ' The value of a program property (17: the branch works on line with the head office, 1 or 0).
        Public Shared Function CheckRequestOnlineMode(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal propertyID As Integer) As Integer
            Using cmd As New MySqlCommand("SELECT PropertyValue FROM programproperty WHERE PropertyID = @propertyID", objCnn)
                cmd.Parameters.AddWithValue("@propertyID", propertyID)
                ' ExecuteScalar gives Nothing when the property has no row, so a missing property
                ' reads as 0.
                Dim value As Object = cmd.ExecuteScalar()
                If value Is Nothing Then
                    Return 0
                End If
                ' CInt converts whatever the column holds, so a stored text "1" gives 1.
                Return CInt(value)
            End Using
        End Function

        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            ' Every status, led by All: -1, 1, 2, 3, 4, 99.
            Return StatusList(langID, -1, 1, 2, 3, 4, 99)
        End Function

        ' forCreateDocument 1: the statuses of the documents that a transfer or receive document is created from.
        Public Shared Function Status(ByVal langID As Integer, ByVal forCreateDocument As Integer) As List(Of ListItem_Data)
            ' Only All, Approved and In process are offered here.
            Return StatusList(langID, -1, 2, 3)
        End Function

        Public Shared Function StatusTransfer(ByVal langID As Integer) As List(Of ListItem_Data)
            ' Like the full list but without In process (3).
            Return StatusList(langID, -1, 1, 2, 4, 99)
        End Function

        ''' <summary>
        ''' Builds one item per id in the order given, so the argument order is the order shown;
        ''' langID 2 gives Thai labels and any other value English.
        ''' </summary>
        Private Shared Function StatusList(ByVal langID As Integer, ByVal ParamArray statusIDs() As Integer) As List(Of ListItem_Data)
            Dim result As New List(Of ListItem_Data)
            For Each statusID As Integer In statusIDs
                Dim item As New ListItem_Data
                item.Value = statusID
                ' Both languages share the same ids, so a selected Value means the same status in
                ' either.
                Select Case statusID
                    Case -1
                        item.Text = If(langID = 2, "ทั้งหมด", "All")
                    Case 1
                        item.Text = If(langID = 2, "กำลังทำงาน", "Working")
                    Case 2
                        item.Text = If(langID = 2, "อนุมัติแล้ว", "Approved")
                    Case 3
                        item.Text = If(langID = 2, "กำลังดำเนินการ", "In process")
                    Case 4
                        item.Text = If(langID = 2, "เสร็จสิ้น", "Finished")
                    Case 99
                        item.Text = If(langID = 2, "ยกเลิก", "Cancelled")
                End Select
                result.Add(item)
            Next
            Return result
        End Function
    End Class
End Namespace
