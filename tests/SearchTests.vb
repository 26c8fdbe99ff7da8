' The document searches of the page (no Action, Actions 1 to 4 and 7 to 9), through the page as a browser uses it, on tests/data.sql.
Public Class SearchTests
    ''' <summary>
    ''' ListTests uses this too. RequestFormID names the calling form that links and Back lead to.
    ''' </summary>
    Public Const Transfers As String = "documentTypeID=3&InvenID=10&StaffRoleID=2&LangID=1&RequestFormID=TransferDocument"

    <Fact>
    Public Sub OpeningShowsTheFiltersAndTheInventorysWorkingTransfersOfTheDefaultDates()
        ' On opening, the page selects the user's inventory 10 and status Working (1), with the
        ' default dates.
        Dim page = New Browser().Open(Transfers)
        Assert.Equal(New String() {"0:Select All:", "10:Central Warehouse", "11:Branch North"}, page.Options("ddlInv"))
        Assert.Equal("10", page.Selected("ddlInv"))
        Assert.Equal(New String() {"-1:Select All", "11:Branch North", "12:Branch South"}, page.Options("ddlToInv"))
        Assert.Equal("1", page.Selected("ddlDocumentStatus"))
        Assert.Equal(New String() {"T-001", "T-002"}, page.Numbers())
        ' The note is HTML-encoded, so markup in the data shows as text. T-001, dated yesterday,
        ' falls in the default range.
        Assert.Contains(">T-001</a></td><td>" & CStr(Date.Today.AddDays(-1)) & "</td><td>Working</td><td>Branch North</td><td>first &lt;b&gt;transfer&lt;/b&gt;</td>", page.Results())
    End Sub

    <Fact>
    Public Sub SearchListsTheDocumentsOfTheChosenStatusInventoriesAndDates()
        Dim page = New Browser().Open(Transfers)
        ' Each PostBack starts from what the last response shows as selected, so earlier filters
        ' carry forward unless overridden.
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=2", "ddlToInv=12")
        Assert.Empty(page.Numbers())
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=2", "ddlToInv=11")
        Assert.Equal(New String() {"T-003", "T-007"}, page.Numbers())
        ' A day that the month lacks: the search says so, in place of an error page.
        page.PostBack("btnSearchDocument", "RdoDoce_DdlDay=30", "RdoDoce_DdlMonth=2")
        ' The day-30 end date stays posted from the previous step and, with month 2, names no
        ' date. The exception text appears in msgResponse instead.
        Assert.Contains("un-representable DateTime", page.Text("msgResponse"))
        page.PostBack("btnSearchDocument", "RdoDoce_DdlDay=31", "RdoDoce_DdlMonth=12")
        ' With 31 December valid, the label is empty, and Text returns "".
        Assert.Equal("", page.Text("msgResponse"))
    End Sub

    <Fact>
    Public Sub StatusAllAndSelectAllWidenTheSearchAndAnEmptyRangeShowsAnEmptyTable()
        Dim page = New Browser().Open(Transfers)
        ' -1 for status and the to list, and 0 for the from list, each mean any.
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=-1", "ddlToInv=-1", "ddlInv=0")
        Assert.Equal(New String() {"D-001", "D-003", "T-001", "T-002", "T-003", "T-005", "T-006", "T-007"}, page.Numbers())
        ' Both ends fall five years back, a range holding no documents.
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=-1", "RdoDocs_DdlYear=" & (Date.Today.Year - 5), "RdoDoce_DdlYear=" & (Date.Today.Year - 5))
        Assert.Empty(page.Numbers())
        ' The pager still reads 1-1 for an empty table, with two spaces after View.
        Assert.Contains("View  1-1 of 0", page.Html)
        ' No inventory view of requests from inventory 10: the to list "-1" alone means any inventory.
        Assert.Equal(New String() {"R-003"}, New Browser().Open("documentTypeID=2&InvenID=10&StaffRoleID=2&LangID=1").Numbers())
    End Sub

    <Fact>
    Public Sub DeliveryOptionsSearchByDeliveryDateAndAddDocumentsWithoutOne()
        Dim page = New Browser().Open(Transfers)
        ' Without chkDelivery, status 4 is searched by document date.
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=4")
        Assert.Equal(New String() {"D-001", "D-003"}, page.Numbers())
        ' chkDelivery moves the range onto delivery date, which gives D-002 only.
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=4", "chkDelivery=on")
        Assert.Equal(New String() {"D-002"}, page.Numbers())
        ' The second box adds finished documents with no delivery date, which brings in D-003.
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=4", "chkDelivery=on", "chkIncludeNoDelivery=on")
        Assert.Equal(New String() {"D-002", "D-003"}, page.Numbers())
    End Sub

    <Fact>
    Public Sub ChangingTheInventoryRefillsTheToList()
        Dim page = New Browser().Open(Transfers)
        ' Targeting ddlInv runs its change event. The to list is refilled without the chosen
        ' inventory 11.
        page.PostBack("ddlInv", "ddlInv=11")
        Assert.Equal(New String() {"-1:Select All", "10:Central Warehouse"}, page.Options("ddlToInv"))
    End Sub

    <Fact>
    Public Sub ResultsArePagedByFiveHundred()
        Dim page = New Browser().Open("documentTypeID=6&InvenID=20&StaffRoleID=2&LangID=1")
        ' Type 6 at inventory 20 has 501 documents, and one page shows 500.
        Assert.Equal(500, page.Numbers().Count)
        Assert.Contains("View  1-500 of 501", page.Html)
        ' A plain submit with ddlDisplay=2 shows the second page, holding the 501st document
        ' alone.
        page.PostBack("", "ddlDisplay=2")
        Assert.Equal(New String() {"P-501"}, page.Numbers())
        Assert.Contains("View  501-501 of 501", page.Html)
    End Sub

    <Fact>
    Public Sub RequestsForATransferAreThoseInNoBatchInTheChosenStatusesOrApprovedAndInProcess()
        ' By default only R-001 shows. Status -1 adds R-002, and each link opens TransferDocument
        ' with Action 4.
        Dim page = New Browser().Open("Action=4&documentTypeID=3&RequestDocumentTypeID=2&InvenID=10&StaffRoleID=2&LangID=1&RequestFormID=TransferDocument")
        Assert.Equal(New String() {"R-001"}, page.Numbers())
        page.PostBack("btnSearchDocument", "ddlDocumentStatus=-1")
        Assert.Equal(New String() {"R-001", "R-002"}, page.Numbers())
        Assert.Contains("TransferDocument.aspx?Action=4&", page.Results())
    End Sub

    <Fact>
    Public Sub TransfersToReceiveAreApprovedAndReferredToByNoReceiveDocument()
        ' T-007 is absent because receive document RO-001 refers to it.
        Dim page = New Browser().Open("Action=7&documentTypeID=4&TranferDocumentTypeID=3&InvenID=10&StaffRoleID=2&LangID=1&RequestFormID=ReceiveDocument")
        Assert.Equal(New String() {"T-003"}, page.Numbers())
    End Sub

    <Fact>
    Public Sub ReceiveDocumentsMadeFromATransferShowTheTransfersNumber()
        Dim page = New Browser().Open("Action=8&documentTypeID=4&InvenID=10&StaffRoleID=2&LangID=1&RequestFormID=ReceiveDocument")
        ' T-007 appears because the row shows the source transfer's number after the receive
        ' number.
        Assert.Equal(New String() {"RO-001", "T-007"}, page.Numbers())
        Assert.Contains(">RO-001</a></td><td>T-007</td>", page.Results())
    End Sub

    <Fact>
    Public Sub StockCountSearchListsStockCountAndRequestDocuments()
        Dim page = New Browser().Open("Action=9&documentTypeID=2&InvenID=10&StaffRoleID=2&LangID=1&RequestFormID=RequestDocument")
        ' Action 9 lists S-001, which the test name calls a stock count document.
        Assert.Equal(New String() {"S-001"}, page.Numbers())
    End Sub

    <Fact>
    Public Sub ADocumentsLinkOpensItInTheCallingFormAndBackReturnsToIt()
        ' DocumentID and DocumentShopID become OldDocumentID and OldDocumentShopID in each result
        ' link, and the script closes the window after navigating.
        Dim page = New Browser().Open(Transfers & "&DocumentID=7&DocumentShopID=1")
        Assert.Contains("'TransferDocument.aspx?Action=2&LangID=1&StaffID=2&StaffRoleID=2&headHQOrBranch=0&DocumentTypeID=3&TranferDocumentTypeID=0&InvenID=10" & _
                        "&DocumentID=1&DocumentShopID=1&OldDocumentID=7&OldDocumentShopID=1&DocumentStatus=1&RefDocumentShopID=10&invID=11';window.close();", page.Results())
        ' Back redirects to the caller with Action 1 and the old ids. Browser does not follow it,
        ' so Location is checked directly.
        page.PostBack("btnBack")
        Assert.EndsWith("TransferDocument.aspx?Action=1&LangID=1&StaffID=2&StaffRoleID=2&headHQOrBranch=0&DocumentTypeID=3&TranferDocumentTypeID=0&InvenID=10&DocumentID=7&DocumentShopID=1", page.Location)
        ' A quote in the caller's values stays inside the link's onclick, and the calling form's name stays a page of this site.
        page = New Browser().Open(Transfers.Replace("TransferDocument", "https:evil.example") & "&DocumentID=7""x&DocumentShopID=1")
        ' The onclick attribute is HTML-decoded first. The posted quote must then appear escaped
        ' as \" inside the script string.
        Assert.Contains("&OldDocumentID=7\""x&OldDocumentShopID=1&", Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(page.Results(), "onclick=""([^""]*)""").Groups(1).Value))
        page.PostBack("btnBack")
        ' Resolved against Site, Back's target must stay on this host even for a form name that
        ' looks like a scheme.
        Assert.Equal("127.0.0.1", New Uri(New Uri(Browser.Site), page.Location).Host)
    End Sub

    <Fact>
    Public Sub TheLastSearchsFiltersAreChosenAgainInTheSameSession()
        ' One Browser, so both Opens share a single cookie session.
        Dim browser As New Browser
        browser.Open(Transfers).PostBack("btnSearchDocument", "ddlDocumentStatus=2", "ddlInv=11", "RdoDocs_DdlDay=5", "RdoDocs_DdlMonth=1", "RdoDoce_DdlDay=10")
        browser.Open(Transfers)
        ' Opening again in the session restores each filter of the last search.
        Assert.Equal(New String() {"11", "2", "5", "1", "10"}, {"ddlInv", "ddlDocumentStatus", "RdoDocs_DdlDay", "RdoDocs_DdlMonth", "RdoDoce_DdlDay"}.Select(AddressOf browser.Selected))
    End Sub
End Class
