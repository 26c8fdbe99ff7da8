' The page's texts from the language pack (pRoMiSeLanguage, Resources/Language02.xml).
Public Class LanguageTests
    ''' <summary>
    ''' The order matches both expected arrays below: two buttons, the seven labels lb1 to lb7, then
    ''' two check boxes.
    ''' </summary>
    Shared ReadOnly Controls As String() = {"btnBack", "btnSearchDocument", "lb1", "lb2", "lb3", "lb4", "lb5", "lb6", "lb7", "chkDelivery", "chkIncludeNoDelivery"}

    <Fact>
    Public Sub LabelsButtonsAndHeadingsShowInTheChosenLanguage()
        ' The asserts show LangID 1 giving English and LangID 2 giving Thai.
        Dim page = New Browser().Open("documentTypeID=3&InvenID=10&StaffRoleID=2&LangID=1")
        Assert.Equal(New String() {"Back", "Search", "Search transfer and request documents", "Inventory", "To inventory", "From date", "Status", "Delivery", "To date",
                                   "Search by delivery date", "Include documents without delivery date"}, Controls.Select(AddressOf page.Text))
        ' Headings reads every th cell in page order. "#" stays the same in both languages.
        Assert.Equal(New String() {"#", "Document number", "Date", "Status", "To inventory", "Note"}, page.Headings())
        ' A fresh Browser means no session state from the English page carries over.
        page = New Browser().Open("documentTypeID=3&InvenID=10&StaffRoleID=2&LangID=2")
        Assert.Equal(New String() {"ย้อนกลับ", "ค้นหา", "ค้นหาเอกสารโอนและเอกสารขอเบิก", "คลังสินค้า", "ถึงคลังสินค้า", "ตั้งแต่วันที่", "สถานะ", "การส่งสินค้า", "ถึงวันที่",
                                   "ค้นหาตามวันที่ส่งสินค้า", "รวมเอกสารที่ไม่มีวันที่ส่งสินค้า"}, Controls.Select(AddressOf page.Text))
        Assert.Equal(New String() {"#", "เลขที่เอกสาร", "วันที่", "สถานะ", "ถึงคลังสินค้า", "หมายเหตุ"}, page.Headings())
    End Sub

    <Fact>
    Public Sub RequestAndTransferSearchesShowTheirOwnHeadings()
        ' Action 4 and Action 7 each change the title lb1, and relabel lb3 as "Target inventory".
        Dim page = New Browser().Open("Action=4&documentTypeID=3&RequestDocumentTypeID=2&InvenID=10&StaffRoleID=2&LangID=1")
        Assert.Equal(New String() {"Search request documents", "Target inventory"}, {page.Text("lb1"), page.Text("lb3")})
        Assert.Equal(New String() {"#", "Document number", "Date", "Status", "Inventory", "Note"}, page.Headings())
        page = New Browser().Open("Action=7&documentTypeID=4&TranferDocumentTypeID=3&InvenID=10&StaffRoleID=2&LangID=1")
        Assert.Equal(New String() {"Search transfer documents to receive", "Target inventory"}, {page.Text("lb1"), page.Text("lb3")})
        ' Only the fifth heading, at index 4, is checked. It reads "Inventory" in place of "To
        ' inventory".
        Assert.Equal("Inventory", page.Headings()(4))
    End Sub
End Class
