Namespace ClsWebInventory
    ''' <summary>
    ''' One inventory as read by Shops.ListShop: column 0 of a productlevel row goes to the id and
    ''' column 1 to the name.
    ''' </summary>
    Public Class Shop_Data
        Public Property ProductLevelID As Integer
        Public Property ProductLevelName As String
    End Class

    ''' <summary>
    ''' One ipconnection row of a shop, as Shops.GetIPConnection reads it.
    ''' </summary>
    Public Class IPConnection_Data
        Public Property IPConnection As String
        Public Property DatabaseName As String
    End Class

    ''' <summary>
    ''' Filled by FillInventory from the id and name columns of productlevel.
    ''' </summary>
    Public Class ListInventory_Data
        Public Property InventoryID As Integer
        Public Property InventoryName As String
    End Class

    ''' <summary>
    ''' Built by Documents.StatusList: Value is the status id, with -1 for all statuses, and Text is
    ''' its label.
    ''' </summary>
    Public Class ListItem_Data
        Public Property Text As String
        Public Property Value As Integer
    End Class

    ''' <summary>
    ''' Value stays the Gregorian day, month or year number while Text may be Thai, so the selection
    ''' is read from Value.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Property Text As String
        Public Property Value As Integer
    End Class

    ''' <summary>
    ''' Set by LoadDocumentDetail only once the document and shop pair is found.
    ''' </summary>
    Public Class Document_Data
        Public Property DocumentID As Integer
        Public Property DocumentShopID As Integer
    End Class

    ' The batch that request documents are added to.
    Public Class RequestAndPrepareBatch_Data
        ''' <summary>
        ''' Set together with ShopID by RequestPrepareBatch_LoadDocumentBatchDetail; the two form
        ''' the key that each added documentbatchdetail row points to.
        ''' </summary>
        Public Property DocumentBatchID As Integer
        Public Property ShopID As Integer
    End Class

    ''' <summary>
    ''' One row of SearchDocument; the reference number and both inventory names are empty strings,
    ''' never Nothing, when the joined row is missing.
    ''' </summary>
    Public Class SearchDocumentResult_Data
        Public Property DocumentID As Integer
        Public Property DocumentShopID As Integer
        Public Property DocumentNumber As String
        Public Property DocumentRefNumber As String
        Public Property DocumentDate As Date
        Public Property DocumentStatus As Integer
        Public Property DocumentInventoryID As Integer
        Public Property DocumentInvetoryName As String
        Public Property DocumentToInventoryID As Integer
        Public Property DocumentToInventoryName As String
        Public Property DocumentNote As String
    End Class

    Public Class SearchDocumentBatchResult_Data
        Public Property DocumentBatchID As Integer
        Public Property DocumentShopID As Integer
        Public Property BatchNumber As String
        Public Property BatchDate As Date
        Public Property BatchStatus As Integer
        Public Property BatchNote As String
        ''' <summary>
        ''' Filled from documentbatch.InventoryID, the batch's inventory.
        ''' </summary>
        Public Property DocumentRefShopID As Integer
    End Class
End Namespace
