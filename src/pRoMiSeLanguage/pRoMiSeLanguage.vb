Imports System.Xml

Namespace pRoMiSeLanguage
    ''' <summary>
    ''' One text of the language pack.
    ''' </summary>
    Public Class Language_Data
        Public Property Lang As String
    End Class

    Public Class pRoMiSeLanguage
        ' The texts of one page and section in one language, read from the language pack, in item order; itemID -1 is every item.
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal sectionID As Integer, ByVal itemID As Integer, _
                                            ByVal langID As Integer, ByVal fileName As String) As List(Of Language_Data)
            Dim result As New List(Of Language_Data)
            Dim doc As New XmlDocument
            ' The file is read afresh on every call, with nothing cached.
            doc.Load(fileName)
            ' The ids are numbers, so they go into the XPath as digits.
            Dim xpath As String = "/Languages/Page[@ID='" & pageID & "']/Section[@ID='" & sectionID & "']/Item"
            If itemID <> -1 Then
                xpath &= "[@ID='" & itemID & "']"
            End If
            ' Keyed by item ID so the texts come out in numeric ID order whatever their order in
            ' the file; a duplicate ID makes Add throw.
            Dim items As New SortedList(Of Integer, String)
            For Each item As XmlNode In doc.SelectNodes(xpath)
                Dim text As XmlNode = item.SelectSingleNode("Lang[@ID='" & langID & "']")
                ' An item with no Lang for langID gives an empty text; its ID attribute must
                ' convert by CInt.
                items.Add(CInt(item.Attributes("ID").Value), If(text Is Nothing, "", text.InnerText))
            Next
            For Each text As String In items.Values
                Dim data As New Language_Data
                data.Lang = text
                result.Add(data)
            Next
            Return result
        End Function
    End Class
End Namespace
