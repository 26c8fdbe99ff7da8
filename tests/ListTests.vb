' The date and status lists, the inventory fallbacks and HQ mode (ClsWebInventory), through the page.
Public Class ListTests

    <Fact>
    Public Sub DateListsAreInTheLanguageAndRunFromTheFirstOfLastMonthToToday()
        ' Thai is requested here, so year texts differ from year values.
        Dim page = New Browser().Open("documentTypeID=3&InvenID=10&StaffRoleID=2&LangID=2")
        Dim thisYear = Date.Today.Year
        ' There are eleven years, from five back to five ahead. Each value is the year and each
        ' text is year + 543, so in 2025 the list runs from "2020:2563" to "2030:2573".
        Assert.Equal(Enumerable.Range(thisYear - 5, 11).Select(Function(year) year & ":" & (year + 543)), page.Options("RdoDocs_DdlYear"))
        ' Month names come from the chosen language, with January first.
        Assert.Equal("1:มกราคม", page.Options("RdoDoce_DdlMonth")(0))
        ' By default, from is day 1 of last month and to is today. AddMonths(-1) turns January
        ' into December of last year, as the page must.
        Dim lastMonth = Date.Today.AddMonths(-1)
        Dim dates = {"RdoDocs_DdlDay", "RdoDocs_DdlMonth", "RdoDocs_DdlYear", "RdoDoce_DdlDay", "RdoDoce_DdlMonth", "RdoDoce_DdlYear"}
        Assert.Equal(New String() {"1", CStr(lastMonth.Month), CStr(lastMonth.Year), CStr(Date.Today.Day), CStr(Date.Today.Month), CStr(thisYear)}, dates.Select(AddressOf page.Selected))
        ' Document type 1002 moves the default to date two days ahead. AddDays rolls over month
        ' ends, so 30 March gives 1 April.
        page = New Browser().Open("documentTypeID=1002&InvenID=10&StaffRoleID=2&LangID=1")
        Dim due = Date.Today.AddDays(2)
        Assert.Equal(New String() {CStr(due.Day), CStr(due.Month), CStr(due.Year)}, dates.Skip(3).Select(AddressOf page.Selected))
        Assert.Equal("12:December", page.Options("RdoDoce_DdlMonth")(11))
        ' In English, a year's text is the year itself.
        Assert.Contains(thisYear & ":" & thisYear, page.Options("RdoDoce_DdlYear"))
    End Sub

    <Fact>
    Public Sub StatusListsFitTheSearch()
        ' The status list depends on the search: type 2 offers "3:In process", while the transfer
        ' search omits it.
        Assert.Equal(New String() {"-1:All", "1:Working", "2:Approved", "3:In process", "4:Finished", "99:Cancelled"},
                     New Browser().Open("documentTypeID=2&InvenID=10&StaffRoleID=2&LangID=1").Options("ddlDocumentStatus"))
        Assert.Equal(New String() {"-1:All", "1:Working", "2:Approved", "4:Finished", "99:Cancelled"},
                     New Browser().Open(SearchTests.Transfers).Options("ddlDocumentStatus"))
        Dim page = New Browser().Open("Action=4&documentTypeID=3&RequestDocumentTypeID=2&InvenID=10&StaffRoleID=2&LangID=1")
        ' Action 4 narrows the list to Approved and In process, and preselects Approved.
        Assert.Equal(New String() {"-1:All", "2:Approved", "3:In process"}, page.Options("ddlDocumentStatus"))
        Assert.Equal("2", page.Selected("ddlDocumentStatus"))
        ' The status cells of the results also use the chosen language pack.
        Assert.Contains("<td>อนุมัติแล้ว</td>", New Browser().Open("Action=4&documentTypeID=3&RequestDocumentTypeID=2&InvenID=10&StaffRoleID=2&LangID=2").Results())
    End Sub

    <Fact>
    Public Sub AStaffRoleWithNoInventoriesForTheTypeGetsTheFallbackLists()
        ' Role 7 at inventory 13 has no inventories for this type. The from list then offers
        ' branches 12 and 13, and the to list offers only 10.
        Dim page = New Browser().Open("documentTypeID=3&InvenID=13&StaffRoleID=7&LangID=1")
        ' The from list's Select All text ends with a colon, and the to list's does not.
        Assert.Equal(New String() {"0:Select All:", "12:Branch South", "13:Branch East"}, page.Options("ddlInv"))
        Assert.Equal(New String() {"-1:Select All", "10:Central Warehouse"}, page.Options("ddlToInv"))
    End Sub

    <Fact>
    Public Sub HeadOfficeModeListsAndSearchesTheHeadOfficesDatabaseOnlyOnLine()
        ' headHQOrBranch=1 asks for head office mode. The HQ prefixes show that its lists and
        ' results come from the head office data while programproperty 17 is 1.
        Const query As String = "RequestFormID=RequestDocument&headHQOrBranch=1&documentTypeID=2&InvenID=10&selInvID=10&StaffRoleID=2&LangID=1"
        Dim page = New Browser().Open(query)
        Assert.Equal(New String() {"0:Select All:", "10:HQ Central Warehouse"}, page.Options("ddlInv"))
        Assert.Equal(New String() {"HQ-R-001"}, page.Numbers())
        ' This changes state shared by every test. The Finally restores 1 even when an assert
        ' fails.
        Browser.Sql("UPDATE programproperty SET PropertyValue = 0 WHERE PropertyID = 17")
        Try
            ' A fresh Browser keeps the local lists from depending on session state.
            page = New Browser().Open(query)
            Assert.Equal(New String() {"0:Select All:", "10:Central Warehouse", "11:Branch North"}, page.Options("ddlInv"))
            Assert.Equal(New String() {"R-003"}, page.Numbers())
        Finally
            Browser.Sql("UPDATE programproperty SET PropertyValue = 1 WHERE PropertyID = 17")
        End Try
    End Sub
End Class
