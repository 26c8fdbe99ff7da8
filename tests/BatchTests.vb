' Request batches: adding requests to a batch (Action 5), the batch search (Action 6) and batches to print (Action 10).
Public Class BatchTests
    ''' <summary>
    ''' The DocumentID at the end of the query string names the batch: 5 is a batch that exists and
    ''' 9 one that does not.
    ''' </summary>
    Const AddToBatch As String = "Action=5&documentTypeID=2&InvenID=11&StaffRoleID=2&LangID=1&RequestFormID=RequestAndPrepareBatch&DocumentShopID=1&DocumentID="

    <Fact>
    Public Sub CheckedRequestsAreAddedToTheBatchAndLeaveTheList()
        Dim page = New Browser().Open(AddToBatch & "5")
        Assert.Equal("Add to batch", page.Text("DoAddRequestDocumentToBatch"))
        Assert.Equal(New String() {"R-005", "R-006", "R-007"}, page.Numbers())
        ' With nothing checked there is no redirect and all three requests stay listed.
        page.PostBack("DoAddRequestDocumentToBatch")
        Assert.Null(page.Location)
        Assert.Equal(3, page.Numbers().Count)
        ' Each chk value is document id and shop; once added, the two leave the search because it
        ' skips documents already in a batch.
        page.PostBack("DoAddRequestDocumentToBatch", "chk=25-1", "chk=26-1")
        Assert.Contains("SearchTranferOrRequestDocument.aspx?Action=5&", page.Location)
        Assert.Equal(New String() {"R-007"}, page.Follow().Numbers())
    End Sub

    <Fact>
    Public Sub AMissingBatchOrARequestInABatchAlreadyIsRefusedWithAMessage()
        Dim page = New Browser().Open(AddToBatch & "9")
        page.PostBack("DoAddRequestDocumentToBatch", "chk=27-1")
        ' The message comes from the batch lookup that runs before any document is added.
        Assert.Equal("Batch 9 of shop 1 does not exist.", page.Text("msgResponse"))
        page = New Browser().Open(AddToBatch & "5")
        page.PostBack("DoAddRequestDocumentToBatch", "chk=24-1")
        Assert.Null(page.Location)
        ' Document 24 is in a batch already, so the insert adds no row.
        Assert.Equal("Document 24 of shop 1 is in a batch already.", page.Text("msgResponse"))
        ' A later request that is added does not hide the refusal.
        page.PostBack("DoAddRequestDocumentToBatch", "chk=24-1", "chk=28-1")
        Assert.Null(page.Location)
        Assert.Equal("Document 24 of shop 1 is in a batch already.", page.Text("msgResponse"))
    End Sub

    <Fact>
    Public Sub BatchSearchListsTheBatchesOfTheStatusDatesAndInventory()
        Dim page = New Browser().Open("Action=6&documentTypeID=2&InvenID=10&StaffRoleID=2&LangID=1&RequestFormID=RequestAndPrepareBatch")
        Assert.Equal(New String() {"B-001"}, page.Numbers())
        Assert.Contains("RequestAndPrepareBatch.aspx?Action=2&", page.Results())
        Assert.Contains("&DocumentID=1&DocumentShopID=1&", page.Results())
        ' The date is shown through CStr in the current culture, and the note is HTML-encoded.
        Assert.Contains(">B-001</a></td><td>" & CStr(Date.Today.AddDays(-1)) & "</td><td>Working</td><td>batch &lt;i&gt;one&lt;/i&gt;</td>", page.Results())
        ' Status -1 lifts the status filter, so the second batch appears too.
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=-1")
        Assert.Equal(New String() {"B-001", "B-002"}, page.Numbers())
    End Sub

    <Fact>
    Public Sub CheckedBatchesAreSentToTheReport()
        Dim page = New Browser().Open("Action=10&documentTypeID=2&InvenID=10&StaffRoleID=2&LangID=1&RequestFormID=RequestAndPrepareBatch")
        ' Each batch checkbox holds batch id and shop.
        Assert.Contains("name=""chk"" value=""1-1""", page.Results())
        page.PostBack("DoPrintDocTransfer")
        Assert.Null(page.Location)
        page.PostBack("DoPrintDocTransfer", "chk=1-1", "chk=2-1")
        ' Checked batches lead to the report page.
        Assert.Contains("Report/CrDocRequestAndTransfer.aspx?0=0&LangID=1&", page.Location)
    End Sub
End Class
