Imports MySql.Data.MySqlClient
Imports ClsWebInventory
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule
    ' Inventory lists, document searches and request batches, on the connection that the module is created with.
    ' Inventory lists are ids joined by ","; "0" alone as a from list and "-1" alone as a to list mean any inventory, status -1 any status.
    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' Appended after the WHERE of SearchDocument, which names the document table d; a document
        ''' is matched on both its id and its shop because documents are keyed by the pair.
        ''' </summary>
        Private Const NotInBatch As String = " AND NOT EXISTS (SELECT 1 FROM documentbatchdetail bd WHERE bd.DocumentID = d.DocumentID AND bd.DocumentShopID = d.ShopID)"
        ''' <summary>
        ''' The only state the methods share: each command runs on this connection, which must be
        ''' open and which this class neither opens nor closes.
        ''' </summary>
        Private objCnn As MySqlConnection

        ''' <summary>
        ''' Only the connection is kept; the other arguments are not stored.
        ''' </summary>
        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objCnn = objCnn
        End Sub

        ' The inventories that a staff role works from for a document type.
        Public Function ListInventoryName(ByVal staffRoleID As Integer, ByVal documentTypeID As Integer, ByVal invList As List(Of ListInventory_Data), Optional ByRef msg As String = "") As Boolean
            Dim cmd As New MySqlCommand("SELECT p.ProductLevelID, p.ProductLevelName FROM staffroleinventory s INNER JOIN productlevel p ON p.ProductLevelID = s.InventoryID " & _
                                        "WHERE s.StaffRoleID = @staffRoleID AND s.DocumentTypeID = @documentTypeID ORDER BY p.ProductLevelID", objCnn)
            cmd.Parameters.AddWithValue("@staffRoleID", staffRoleID)
            cmd.Parameters.AddWithValue("@documentTypeID", documentTypeID)
            Return FillInventory(cmd, invList, msg)
        End Function

        ' The inventories that the from inventories send documents of the type to; fills the list afresh.
        Public Function ListInventoryViewForSelectInventory(ByVal invIDList As String, ByVal documentTypeID As Integer, ByVal invList As List(Of ListInventory_Data), Optional ByRef msg As String = "") As Boolean
            ' Made with empty text because InList adds its parameters to this command while the
            ' SQL is built; @documentTypeID goes in first, so an invIDList of "3,5" becomes @id1
            ' and @id2.
            Dim cmd As New MySqlCommand("", objCnn)
            cmd.Parameters.AddWithValue("@documentTypeID", documentTypeID)
            cmd.CommandText = "SELECT DISTINCT p.ProductLevelID, p.ProductLevelName FROM inventoryview v INNER JOIN productlevel p ON p.ProductLevelID = v.ToInventoryID " & _
                              "WHERE v.DocumentTypeID = @documentTypeID" & InList(cmd, "v.InventoryID", invIDList, "0") & " ORDER BY p.ProductLevelID"
            ' Cleared before the query runs, so the old contents are gone even when the query
            ' fails.
            invList.Clear()
            Return FillInventory(cmd, invList, msg)
        End Function

        ''' <summary>
        ''' One type and one status, status -1 meaning any; delivery filters on DeliveryDate instead
        ''' of DocumentDate, and includeNoDelivery counts only when delivery is set.
        ''' </summary>
        Public Function SearchTransferOrRequestDocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, _
                                                        ByVal fromInvIDList As String, ByVal toInvIDList As String, _
                                                        ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentResult_Data)
            Return SearchDocument(CStr(documentTypeID), CStr(docStatus), startDate, endDate, fromInvIDList, toInvIDList, delivery, includeNoDelivery, "")
        End Function

        ''' <summary>
        ''' Runs exactly the same search as SearchTransferOrRequestDocument.
        ''' </summary>
        Public Function StockCountAndRequest_SearchDocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, _
                                                            ByVal fromInvIDList As String, ByVal toInvIDList As String, _
                                                            ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentResult_Data)
            Return SearchTransferOrRequestDocument(documentTypeID, docStatus, startDate, endDate, fromInvIDList, toInvIDList, delivery, includeNoDelivery)
        End Function

        ' Request documents in the statuses that are in no batch.
        Public Function SearchRequestDocumentToCreateNewTransferDocumentNotInBatch(ByVal documentTypeIDs As String, ByVal statusIDs As String, ByVal startDate As Date, ByVal endDate As Date, _
                                                                                  ByVal toInvIDList As String, ByVal fromInvIDList As String, _
                                                                                  ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentResult_Data)
            Return SearchDocument(documentTypeIDs, statusIDs, startDate, endDate, fromInvIDList, toInvIDList, delivery, includeNoDelivery, NotInBatch)
        End Function

        ' Approved request documents that are in no batch.
        Public Function Batch_SearchRequestDocumentForAddToBatch(ByVal documentTypeIDs As String, ByVal startDate As Date, ByVal endDate As Date, ByVal invID As Integer, _
                                                                 ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentResult_Data)
            ' Status 2 is Approved in the Documents lists; the from list is only invID, so invID 0
            ' means any from inventory, and "-1" leaves the to inventory open.
            Return SearchDocument(documentTypeIDs, "2", startDate, endDate, CStr(invID), "-1", delivery, includeNoDelivery, NotInBatch)
        End Function

        ' Approved transfer documents that no receive document refers to yet.
        Public Function SearchTransferDocumentToCreateNewRODocument(ByVal documentTypeIDs As String, ByVal startDate As Date, ByVal endDate As Date, _
                                                                    ByVal toInvIDList As String, ByVal fromInvIDList As String) As List(Of SearchDocumentResult_Data)
            ' Delivery is off, so the range is on DocumentDate; a document is left out once any
            ' document's RefDocumentID and RefDocumentShopID point back to it.
            Return SearchDocument(documentTypeIDs, "2", startDate, endDate, fromInvIDList, toInvIDList, False, False, _
                                  " AND NOT EXISTS (SELECT 1 FROM document r WHERE r.RefDocumentID = d.DocumentID AND r.RefDocumentShopID = d.ShopID)")
        End Function

        ' Receive documents made from a transfer document, with the transfer's number.
        Public Function SearchROFromTransferDocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, _
                                                     ByVal fromInvIDList As String) As List(Of SearchDocumentResult_Data)
            ' t is SearchDocument's left join to the referenced document, so this keeps only rows
            ' whose referenced document exists; the to inventory is left open.
            Return SearchDocument(CStr(documentTypeID), CStr(docStatus), startDate, endDate, fromInvIDList, "-1", False, False, " AND t.DocumentID IS NOT NULL")
        End Function

        ' Batches of the type; with the delivery option, those that hold a document whose delivery date passes.
        Public Function Batch_SearchRequestBatch(ByVal documentTypeID As Integer, ByVal statusIDs As String, ByVal startDate As Date, ByVal endDate As Date, _
                                                 ByVal invIDList As String, ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentBatchResult_Data)
            Dim result As New List(Of SearchDocumentBatchResult_Data)
            Using cmd As New MySqlCommand("", objCnn)
                ' With delivery, a batch matches when any of its documents has a DeliveryDate in
                ' range, or none when includeNoDelivery is set; the d inside that subquery is its
                ' own alias.
                Dim dates As String
                If delivery Then
                    dates = "EXISTS (SELECT 1 FROM documentbatchdetail bd INNER JOIN document d ON d.DocumentID = bd.DocumentID AND d.ShopID = bd.DocumentShopID " & _
                            "WHERE bd.DocumentBatchID = b.DocumentBatchID AND bd.BatchShopID = b.ShopID AND " & DateFilter(cmd, "d.DeliveryDate", startDate, endDate, includeNoDelivery) & ")"
                Else
                    ' Without delivery the batch's own date is used, and batches with no date
                    ' never match.
                    dates = DateFilter(cmd, "b.BatchDate", startDate, endDate, False)
                End If
                ' DateFilter has already added @startDate and @endDate, so this is parameter 2 and
                ' the first id of a list becomes @id3.
                cmd.Parameters.AddWithValue("@documentTypeID", documentTypeID)
                ' Status "-1" and inventory "0" drop their filters; the date condition always
                ' comes first, so each InList fragment can begin with AND.
                cmd.CommandText = "SELECT b.DocumentBatchID, b.ShopID, b.BatchNumber, b.BatchDate, b.BatchStatus, b.BatchNote, b.InventoryID FROM documentbatch b " & _
                                  "WHERE b.DocumentTypeID = @documentTypeID AND " & dates & InList(cmd, "b.BatchStatus", statusIDs, "-1") & _
                                  InList(cmd, "b.InventoryID", invIDList, "0") & " ORDER BY b.BatchDate, b.BatchNumber"
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim data As New SearchDocumentBatchResult_Data
                        data.DocumentBatchID = reader.GetInt32(0)
                        data.DocumentShopID = reader.GetInt32(1)
                        data.BatchNumber = reader.GetString(2)
                        data.BatchDate = reader.GetDateTime(3)
                        data.BatchStatus = reader.GetInt32(4)
                        data.BatchNote = reader.GetString(5)
                        ' Column 6 is b.InventoryID.
                        data.DocumentRefShopID = reader.GetInt32(6)
                        result.Add(data)
                    End While
                End Using
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Checks only that the batch and shop pair exists and then fills batchData; on failure
        ''' batchData is left unchanged, so this has to succeed before documents are added with it.
        ''' </summary>
        Public Function RequestPrepareBatch_LoadDocumentBatchDetail(ByVal documentBatchID As Integer, ByVal shopID As Integer, ByVal oldDocumentBatchID As Integer, ByVal oldShopID As Integer, _
                                                                    ByVal batchData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            If Not RowExists("documentbatch", "DocumentBatchID", documentBatchID, shopID) Then
                resultText = "Batch " & documentBatchID & " of shop " & shopID & " does not exist."
                Return False
            End If
            batchData.DocumentBatchID = documentBatchID
            batchData.ShopID = shopID
            Return True
        End Function

        Public Function RequestPrepareBatch_AddDocumentDataInToBatch(ByVal documentID As Integer, ByVal documentShopID As Integer, _
                                                                     ByVal batchData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            ' INSERT IGNORE skips a row that would break a key of documentbatchdetail and reports
            ' 0 rows instead of raising an error; that 0 is reported as the document being in a
            ' batch already.
            Using cmd As New MySqlCommand("INSERT IGNORE INTO documentbatchdetail (DocumentBatchID, BatchShopID, DocumentID, DocumentShopID) " & _
                                          "VALUES (@documentBatchID, @batchShopID, @documentID, @documentShopID)", objCnn)
                ' batchData supplies the batch key, so it must come from a successful
                ' RequestPrepareBatch_LoadDocumentBatchDetail.
                cmd.Parameters.AddWithValue("@documentBatchID", batchData.DocumentBatchID)
                cmd.Parameters.AddWithValue("@batchShopID", batchData.ShopID)
                cmd.Parameters.AddWithValue("@documentID", documentID)
                cmd.Parameters.AddWithValue("@documentShopID", documentShopID)
                If cmd.ExecuteNonQuery() = 0 Then
                    resultText = "Document " & documentID & " of shop " & documentShopID & " is in a batch already."
                    Return False
                End If
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Checks only that the document and shop pair exists; docData is filled on success and
        ''' left unchanged on failure.
        ''' </summary>
        Public Function LoadDocumentDetail(ByVal documentID As Integer, ByVal shopID As Integer, ByVal isOldDocument As Boolean, ByVal oldDocumentID As Integer, ByVal oldShopID As Integer, _
                                           ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            If Not RowExists("document", "DocumentID", documentID, shopID) Then
                resultText = "Document " & documentID & " of shop " & shopID & " does not exist."
                Return False
            End If
            docData.DocumentID = documentID
            docData.DocumentShopID = shopID
            Return True
        End Function

        ''' <summary>
        ''' condition is appended as raw SQL, so it must begin with " AND" and may use the aliases d
        ''' and t; the left joins keep documents whose inventories or referenced document are
        ''' missing.
        ''' </summary>
        Private Function SearchDocument(ByVal documentTypeIDs As String, ByVal statusIDs As String, ByVal startDate As Date, ByVal endDate As Date, _
                                        ByVal fromInvIDList As String, ByVal toInvIDList As String, ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean, _
                                        ByVal condition As String) As List(Of SearchDocumentResult_Data)
            Dim result As New List(Of SearchDocumentResult_Data)
            ' Created before its text so that DateFilter and InList can add parameters while the
            ' text is built; concatenation runs left to right, so the date parameters come first.
            Using cmd As New MySqlCommand("", objCnn)
                cmd.CommandText = "SELECT d.DocumentID, d.ShopID, d.DocumentNumber, IFNULL(t.DocumentNumber, ''), d.DocumentDate, d.DocumentStatus, " & _
                                  "d.InventoryID, IFNULL(fi.ProductLevelName, ''), d.ToInventoryID, IFNULL(ti.ProductLevelName, ''), d.DocumentNote FROM document d " & _
                                  "LEFT JOIN productlevel fi ON fi.ProductLevelID = d.InventoryID LEFT JOIN productlevel ti ON ti.ProductLevelID = d.ToInventoryID " & _
                                  "LEFT JOIN document t ON t.DocumentID = d.RefDocumentID AND t.ShopID = d.RefDocumentShopID " & _
                                  "WHERE " & DateFilter(cmd, If(delivery, "d.DeliveryDate", "d.DocumentDate"), startDate, endDate, delivery AndAlso includeNoDelivery) & _
                                  InList(cmd, "d.DocumentTypeID", documentTypeIDs, Nothing) & InList(cmd, "d.DocumentStatus", statusIDs, "-1") & _
                                  InList(cmd, "d.InventoryID", fromInvIDList, "0") & InList(cmd, "d.ToInventoryID", toInvIDList, "-1") & condition & _
                                  " ORDER BY d.DocumentDate, d.DocumentNumber"
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim data As New SearchDocumentResult_Data
                        data.DocumentID = reader.GetInt32(0)
                        data.DocumentShopID = reader.GetInt32(1)
                        data.DocumentNumber = reader.GetString(2)
                        data.DocumentRefNumber = reader.GetString(3)
                        data.DocumentDate = reader.GetDateTime(4)
                        data.DocumentStatus = reader.GetInt32(5)
                        data.DocumentInventoryID = reader.GetInt32(6)
                        data.DocumentInvetoryName = reader.GetString(7)
                        data.DocumentToInventoryID = reader.GetInt32(8)
                        data.DocumentToInventoryName = reader.GetString(9)
                        data.DocumentNote = reader.GetString(10)
                        result.Add(data)
                    End While
                End Using
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Appends to invList and disposes cmd in every case, so the caller hands the command over;
        ''' rows read before an error stay in invList while the result is False.
        ''' </summary>
        Private Function FillInventory(ByVal cmd As MySqlCommand, ByVal invList As List(Of ListInventory_Data), ByRef msg As String) As Boolean
            Try
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim data As New ListInventory_Data
                        data.InventoryID = reader.GetInt32(0)
                        data.InventoryName = reader.GetString(1)
                        invList.Add(data)
                    End While
                End Using
                Return True
            Catch ex As Exception
                msg = ex.Message
                Return False
            Finally
                cmd.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' table and idColumn are joined into the SQL as given and only the two ids are parameters;
        ''' every caller passes fixed names.
        ''' </summary>
        Private Function RowExists(ByVal table As String, ByVal idColumn As String, ByVal id As Integer, ByVal shopID As Integer) As Boolean
            Using cmd As New MySqlCommand("SELECT COUNT(*) FROM " & table & " WHERE " & idColumn & " = @id AND ShopID = @shopID", objCnn)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.Parameters.AddWithValue("@shopID", shopID)
                ' COUNT(*) returns one row even when nothing matches, so the scalar is a number,
                ' not Nothing.
                Return CInt(cmd.ExecuteScalar()) > 0
            End Using
        End Function

        ' The date range as a condition on the column; includeNull adds the rows that have no date.
        Private Shared Function DateFilter(ByVal cmd As MySqlCommand, ByVal column As String, ByVal startDate As Date, ByVal endDate As Date, ByVal includeNull As Boolean) As String
            cmd.Parameters.AddWithValue("@startDate", startDate.Date)
            cmd.Parameters.AddWithValue("@endDate", endDate.Date.AddDays(1))
            ' The parentheses keep the IS NULL alternative from escaping the AND chain around it.
            Return "(" & column & " >= @startDate AND " & column & " < @endDate" & If(includeNull, " OR " & column & " IS NULL", "") & ")"
        End Function

        ' " AND column IN (...)" for a list of ids joined by ","; nothing where the list is the value that means any.
        Private Shared Function InList(ByVal cmd As MySqlCommand, ByVal column As String, ByVal idList As String, ByVal anyValue As String) As String
            If idList.Trim() = anyValue Then
                Return ""
            End If
            Dim names As New List(Of String)
            For Each id As String In idList.Split(","c)
                ' Names are numbered from the current parameter count, which grows with each add,
                ' so they stay unique: with two parameters already added, "7,8" becomes @id2 and
                ' @id3.
                names.Add("@id" & cmd.Parameters.Count)
                cmd.Parameters.AddWithValue(names(names.Count - 1), CInt(id))
            Next
            Return " AND " & column & " IN (" & String.Join(", ", names) & ")"
        End Function
    End Class
End Namespace
