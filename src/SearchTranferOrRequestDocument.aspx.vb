Imports POSMySQL.POSControl
Imports System.Text
Imports ClsWebInventory
Imports MySql.Data.MySqlClient
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage
Imports System.Configuration
Imports System.Globalization
Imports System.Web.UI.WebControls
Imports System.Web

Partial Class Inventory_SearchTranferOrRequestDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Local connection opened at the start of every Page_Load. The Shops and Documents helpers use
    ''' it, and so does objInv whenever the HQ branch of Page_Load is not taken. Page_Unload closes
    ''' it.
    ''' </summary>
    Private objDB As CDBUtil = New CDBUtil
    Private objCnn As New MySqlConnection
    ''' <summary>
    ''' Second helper and connection, opened only when requestFormID is "RequestDocument",
    ''' headHQOrBranch is 1, and both DBName and IPServer end up non-empty. Page_Unload closes
    ''' objCnnHQ in every case, so the field keeps its own MySqlConnection instance even when
    ''' nothing was opened.
    ''' </summary>
    Private objDBHQ As CDBUtil = New CDBUtil
    Private objCnnHQ As New MySqlConnection
    ''' <summary>
    ''' IPServer and DBName are chosen in Page_Load. They come from the first IP connection entry
    ''' when the online-mode check returns 1, and from the DBServer and DBName app settings
    ''' otherwise.
    ''' </summary>
    Private IPServer As String = ""
    Private DBName As String = ""

    ''' <summary>
    ''' Both objects are recreated on every Page_Load. The two LoadNewDocument overloads fill them,
    ''' and AddRequestDocumentToBatch then receives docBatchData, so the load must run before the
    ''' add.
    ''' </summary>
    Private docData As Document_Data
    Private docBatchData As RequestAndPrepareBatch_Data
    ''' <summary>
    ''' Every search and inventory lookup on the page goes through this object. It is built in
    ''' Page_Load with the staff, inventory and language values read just before it, so ShopInfo,
    ''' ToShopInfo and SearchDocument depend on Page_Load having run first.
    ''' </summary>
    Private objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Private InvC As CultureInfo = CultureInfo.InvariantCulture
    Private ListLangData As New List(Of pRoMiSeLanguage.Language_Data)
    ''' <summary>
    ''' These defaults apply only when the query string (and, for defaultInvId, the session) gives
    ''' no value. Page_Load overwrites them before anything reads them.
    ''' </summary>
    Private defaultInvId As Integer = 1
    Private langID As Integer = 2
    Private staffID As Integer = 2
    Private staffRoleID As Integer = 2
    ''' <summary>
    ''' Bounds for the year dropdowns, set in Page_Init and passed unchanged to
    ''' Shops.DropDownListDate.Year by ShowYear and ShowDueYear.
    ''' </summary>
    Private startYearInCombo As Integer
    Private endYearInCombo As Integer
    Private documentID As Integer = 0
    Private documentShopID As Integer = 0
    ''' <summary>
    ''' Holds the URL-encoded name of the calling page. Every return link is built as requestFormID
    ''' &amp; ".aspx?Action=..." so the popup can send the opener back to that page.
    ''' </summary>
    Private requestFormID As String = 0
    ''' <summary>
    ''' documentTypeID selects the status list, the inventory lists and the search.
    ''' RequestDocumentTypeID and TranferDocumentTypeID are passed only to the action-specific
    ''' searches in SearchDocument. All three stay 0 unless the query string holds a numeric value.
    ''' </summary>
    Private documentTypeID As Integer = 0
    Private RequestDocumentTypeID As Integer = 0
    Private TranferDocumentTypeID As Integer = 0
    ''' <summary>
    ''' Besides choosing the connection for objInv, this value decides how Page_Load seeds ddlInv.
    ''' With 0 the source comes from the session or InvenID; with 1 it comes from the selInvID query
    ''' value.
    ''' </summary>
    Private headHQOrBranch As Integer = 0 '0 is branch 1 is head
    ''' <summary>
    ''' Shared query suffix built in Page_Load and appended to every outgoing URL. It carries
    ''' language, staff, role, HQ flag, document types and InvenID to the target page. It starts
    ''' with "&amp;", so it always follows an existing "?Action=..." part.
    ''' </summary>
    Private pms_url As String = ""
    ''' <summary>
    ''' Column header captions lh1 to lh7 are filled by SetLanguage and read by the ShowReport
    ''' overloads. They are plain fields, reset on every request, which is why Page_Load calls
    ''' SetLanguage before any search renders the table.
    ''' </summary>
    Dim lh1 As String = ""
    Dim lh2 As String = ""
    Dim lh3 As String = ""
    Dim lh4 As String = ""
    Dim lh5 As String = ""
    Dim lh6 As String = ""
    Dim lh7 As String = ""
    ''' <summary>
    ''' Missing or non-numeric settings fall back to 5 for each bound. Page_Init runs before
    ''' Page_Load, so the bounds are ready when ShowYear fills the lists on first load.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If IsNumeric(ConfigurationManager.AppSettings("StartYearInCombo")) Then
            startYearInCombo = CInt(ConfigurationManager.AppSettings("StartYearInCombo"))
        Else
            startYearInCombo = 5
        End If
        If IsNumeric(ConfigurationManager.AppSettings("EndYearInCombo")) Then
            endYearInCombo = CInt(ConfigurationManager.AppSettings("EndYearInCombo"))
        Else
            endYearInCombo = 5
        End If

    End Sub
    ''' <summary>
    ''' Runs on every request and does four things in order: it reads the query string, builds
    ''' pms_url, creates objInv on the right connection, and sets SetLanguage captions. On first
    ''' load it also fills and restores all filters from the session, then searches. On a pager
    ''' postback it searches again for the chosen page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dtNow As Date
        Dim msg As String = ""

        ' The connection is opened before anything else, because Shops.InventoryDefault and the
        ' objInv constructor below both take objCnn.
        objCnn = objDB.EstablishConnection()
        ' headHQOrBranch, LangID, StaffID and StaffRoleID are converted with CInt whenever the key
        ' is present. The three document-type IDs below are taken only when IsNumeric passes, and
        ' otherwise keep 0.
        If Not Request.QueryString("headHQOrBranch") Is Nothing Then
            headHQOrBranch = CInt(Request.QueryString("headHQOrBranch"))
        End If
        requestFormID = HttpUtility.UrlEncode(Request.QueryString("requestFormID"))
        If Not Request.QueryString("LangID") Is Nothing Then
            langID = CInt(Request.QueryString("LangID"))
        End If
        If Not Request.QueryString("StaffID") Is Nothing Then
            staffID = CInt(Request.QueryString("StaffID"))
        End If
        If Not Request.QueryString("StaffRoleID") Is Nothing Then
            staffRoleID = CInt(Request.QueryString("StaffRoleID"))
        End If
        If IsNumeric(Request.QueryString("documentTypeID")) Then
            documentTypeID = CInt(Request.QueryString("documentTypeID"))
        End If

        If IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
            RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID"))
        End If

        If IsNumeric(Request.QueryString("TranferDocumentTypeID")) Then
            TranferDocumentTypeID = CInt(Request.QueryString("TranferDocumentTypeID"))
        End If

        ' Example with LangID=2, StaffID=5, StaffRoleID=2, headHQOrBranch=0, documentTypeID=3,
        ' TranferDocumentTypeID=0 and InvenID=7: the suffix is
        ' "&LangID=2&StaffID=5&StaffRoleID=2&headHQOrBranch=0&DocumentTypeID=3&TranferDocumentTypeID=0&InvenID=7".
        pms_url = "&LangID=" & langID & "&StaffID=" _
                                & staffID & "&StaffRoleID=" & staffRoleID & "&headHQOrBranch=" & headHQOrBranch & "&DocumentTypeID=" & documentTypeID _
                                & "&TranferDocumentTypeID=" & TranferDocumentTypeID & "&InvenID=" & HttpUtility.UrlEncode(Request.QueryString("InvenID"))
        ' RequestDocumentTypeID is appended only when positive, so target pages see the key only
        ' when this page received a numeric value above 0.
        If RequestDocumentTypeID > 0 Then
            pms_url &= "&RequestDocumentTypeID=" & RequestDocumentTypeID
        End If
        Dim blnFlag As Boolean = False
        msg = ""
        Dim shopList As New List(Of Shop_Data)
        Shops.InventoryDefault(objDB, objCnn, staffRoleID, shopList, msg)
        ' SearchDocument writes Session("invId") after every search. After the first search, the
        ' last chosen source inventory therefore takes priority over the InvenID query value.
        If Not Session("invId") Is Nothing Then
            defaultInvId = CInt(Session("invId"))
        Else
            defaultInvId = Request.QueryString("InvenID")
        End If

        ' The Action string is compared numerically with ActionForm members. Action 5
        ' (SearchRequestForAddtoBatch) shows the add-to-batch and close buttons; any other action
        ' hides both. The next block reads "action" in lower case, which finds the same key
        ' because query string lookups ignore case.
        If Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
            DoAddRequestDocumentToBatch.Visible = True
            DoCloseWindow.Visible = True
        Else
            DoAddRequestDocumentToBatch.Visible = False
            DoCloseWindow.Visible = False
        End If

        ' Action 10 (SearchBatchNumberForPrint) shows the print button and also forces the close
        ' button visible. For other actions the close button keeps whatever the previous block
        ' set.
        If Request.QueryString("action") = ActionForm.SearchBatchNumberForPrint Then
            DoPrintDocTransfer.Visible = True
            DoCloseWindow.Visible = True
        Else
            DoPrintDocTransfer.Visible = False
        End If

        docData = New Document_Data
        docBatchData = New RequestAndPrepareBatch_Data
        ' The check uses the raw RequestFormID value, but the URL uses the encoded requestFormID.
        ' The hidden field receives a quoted, JavaScript-encoded return URL followed by
        ' window.close(), which the client side can use to reload the opener and close the popup.
        ' Every other caller gets an empty value.
        If Request.QueryString("RequestFormID") = "PackingManagement" Then
            hddCloseBrowser.Value = "'" & HttpUtility.JavaScriptStringEncode(requestFormID & ".aspx?Action=" & CType(ActionForm.LoadNewDocument, Integer) & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID") & _
                         "&OldDocumentID=" & Request.QueryString("DocumentID") & "&OldDocumentShopID=" & Request.QueryString("DocumentShopID") & pms_url) & "';window.close();"
        Else
            hddCloseBrowser.Value = ""
        End If

        '============================================================================
        ' Set objInv to check  On-line mode on the branch (online with Head HQ or not)

        If requestFormID = "RequestDocument" And headHQOrBranch = 1 Then
            ' Runs only for head-office request documents. Shop 1's IP connection list and the
            ' online-mode result of CheckRequestOnlineMode decide which database the inventory
            ' module talks to.
            Dim IPConnectionList As New List(Of IPConnection_Data)
            Dim wOnlineMode As Integer = 0
            'Set Call Center IPConnection (HQId= 1)
            IPConnectionList = Shops.GetIPConnection(objDB, objCnn, 1, msg)

            'Check On_line mode for branch
            wOnlineMode = Documents.CheckRequestOnlineMode(objDB, objCnn, 17)

            ' Online mode 1 takes the first IP connection entry, which needs at least one entry in
            ' the list. Any other result falls back to the DBName and DBServer app settings.
            If wOnlineMode = 1 Then
                DBName = IPConnectionList(0).DatabaseName
                IPServer = IPConnectionList(0).IPConnection
            Else
                DBName = ConfigurationSettings.AppSettings("DBName")
                IPServer = ConfigurationSettings.AppSettings("DBServer")
            End If
            ' The HQ connection and objInv are created only when both values are non-empty.
            ' Otherwise objInv stays unassigned for this request.
            If Not DBName = "" And Not IPServer = "" Then
                objCnnHQ = objDBHQ.EstablishConnection(IPServer, DBName)
                objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDBHQ, objCnnHQ, staffID, defaultInvId, langID)
            End If
        Else
            ' Every case other than the HQ request-document case runs the inventory module on the
            ' local connection opened at the start of Page_Load.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, defaultInvId, langID)
        End If

        ' dtNow is set only on first load, the only place it is read. The default end date is
        ' today, or today plus two days when documentTypeID is 1002; for example, on the 10th the
        ' end day defaults to the 12th.
        If Not Page.IsPostBack Then
            If documentTypeID = 1002 Then
                dtNow = Date.Now.AddDays(2)
            Else
                dtNow = Date.Now.AddDays(0)
            End If
        End If
        ' SetLanguage runs on every request, postbacks included. The lh captions are plain fields
        ' that must be filled before any ShowReport call builds the table headers.
        SetLanguage()
        ' The default start date is day 1 of the month one month back. From 15 March the start is
        ' 1 February; from 20 January it is 1 December of the previous year, because the year also
        ' comes from dtmLastMonth.
        Dim dtmLastMonth As Date = Date.Now.AddMonths(-1)


        If Not Page.IsPostBack Then

            ' Each date dropdown is filled first and only then given a selection. The saved
            ' session value wins when present, so returning to the page restores the last searched
            ' range.
            ShowYear()
            If Not Session("RdoDocs_DdlYear") Is Nothing Then
                RdoDocs_DdlYear.SelectedValue = CStr(Session("RdoDocs_DdlYear"))
            Else
                RdoDocs_DdlYear.SelectedValue = dtmLastMonth.Year
            End If

            ShowDueYear()
            If Not Session("RdoDoce_DdlYear") Is Nothing Then
                RdoDoce_DdlYear.SelectedValue = CStr(Session("RdoDoce_DdlYear"))
            Else
                RdoDoce_DdlYear.SelectedValue = dtNow.Year
            End If

            ShowMonth()
            If Not Session("RdoDocs_DdlMonth") Is Nothing Then
                RdoDocs_DdlMonth.SelectedValue = CStr(Session("RdoDocs_DdlMonth"))
            Else
                RdoDocs_DdlMonth.SelectedValue = dtmLastMonth.Month
            End If

            ShowDueMonth()
            If Not Session("RdoDoce_DdlMonth") Is Nothing Then
                RdoDoce_DdlMonth.SelectedValue = CStr(Session("RdoDoce_DdlMonth"))
            Else
                RdoDoce_DdlMonth.SelectedValue = dtNow.Month
            End If

            ShowDay()
            If Not Session("RdoDocs_DdlDay") Is Nothing Then
                RdoDocs_DdlDay.SelectedValue = CStr(Session("RdoDocs_DdlDay"))
            Else
                RdoDocs_DdlDay.SelectedValue = "1"
            End If

            ShowDueDay()
            If Not Session("RdoDoce_DdlDay") Is Nothing Then
                RdoDoce_DdlDay.SelectedValue = CStr(Session("RdoDoce_DdlDay"))
            Else
                RdoDoce_DdlDay.SelectedValue = dtNow.Day
            End If
            ' For branch users, actions 6, 5, 7 and 9 force the source to defaultInvId; other
            ' actions restore it from the session or InvenID. Head users start from selInvID.
            ' Integer arguments pick the Integer ToShopInfo overload; string arguments pick the
            ' String overload, which expands the "Select All" choice.
            If headHQOrBranch = 0 Then
                If Request.QueryString("Action") = ActionForm.SearchRequestBatch Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchStockCountAndRequestDocument Then
                    ShopInfo(0)
                    ddlInv.SelectedValue = defaultInvId
                    ToShopInfo(0, defaultInvId)
                Else
                    ShopInfo(0)
                    If Not Session("invId") Is Nothing Then
                        ddlInv.SelectedValue = CStr(Session("invId"))
                    Else
                        ddlInv.SelectedValue = Request.QueryString("InvenID")
                    End If
                    ToShopInfo(0, ddlInv.SelectedValue)
                End If
            Else
                ShopInfo(CInt(Request.QueryString("selInvID")))
                ToShopInfo(0, Request.QueryString("selInvID"))
            End If


            If Not Request.QueryString("Action") Is Nothing Then
                ' Actions 4, 5 and 7 use the create-document status list with "2" preselected.
                ' Every other case, including no Action at all, uses the normal list and restores
                ' Session("docStatus") or falls back to "1".
                If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
                    ShowDocumentStatus(ActionSearchForm.SearchDocumentForCreateROPO)
                    ddlDocumentStatus.SelectedValue = "2"
                Else
                    ShowDocumentStatus(ActionSearchForm.SearchDocumentNormal)
                    If Not Session("docStatus") Is Nothing Then
                        ddlDocumentStatus.SelectedValue = CStr(Session("docStatus"))
                    Else
                        ddlDocumentStatus.SelectedValue = "1"
                    End If
                End If
            Else
                ShowDocumentStatus(ActionSearchForm.SearchDocumentNormal)
                If Not Session("docStatus") Is Nothing Then
                    ddlDocumentStatus.SelectedValue = CStr(Session("docStatus"))
                Else
                    ddlDocumentStatus.SelectedValue = "1"
                End If
            End If

            Dim args(2) As String
            ' The initial search runs only when every date part is above -1, comparing the
            ' selected strings numerically. New DateTime throws for an impossible date such as day
            ' 31 in month 2, and this first-load call sits outside any Try.
            If RdoDocs_DdlYear.SelectedValue > -1 And RdoDocs_DdlMonth.SelectedValue > -1 And RdoDocs_DdlDay.SelectedValue > -1 And RdoDoce_DdlYear.SelectedValue > -1 And RdoDoce_DdlMonth.SelectedValue > -1 And RdoDoce_DdlDay.SelectedValue > -1 Then
                Dim startDate As New DateTime(CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlDay.SelectedValue))
                Dim endDate As New DateTime(CInt(RdoDoce_DdlYear.SelectedValue), CInt(RdoDoce_DdlMonth.SelectedValue), CInt(RdoDoce_DdlDay.SelectedValue))

                SearchDocument(documentTypeID, _
                       CInt(ddlDocumentStatus.SelectedValue), _
                       CInt(ddlInv.SelectedValue), _
                       ddlToInv.SelectedValue, _
                       startDate, endDate)
            End If
        End If

        ' The pager select posts the form when changed, so its value shows up here and the search
        ' runs again. ShowReport can then render the requested page. Any error text goes to
        ' msgResponse instead of failing the request.
        If Not Request.Form("ddlDisplay") Is Nothing AndAlso IsNumeric(Request.Form("ddlDisplay")) Then
            Try
                Dim args(2) As String
                If RdoDocs_DdlYear.SelectedValue > -1 And RdoDocs_DdlMonth.SelectedValue > -1 And RdoDocs_DdlDay.SelectedValue > -1 And RdoDoce_DdlYear.SelectedValue > -1 And RdoDoce_DdlMonth.SelectedValue > -1 And RdoDoce_DdlDay.SelectedValue > -1 Then
                    Dim startDate As New DateTime(CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlDay.SelectedValue))
                    Dim endDate As New DateTime(CInt(RdoDoce_DdlYear.SelectedValue), CInt(RdoDoce_DdlMonth.SelectedValue), CInt(RdoDoce_DdlDay.SelectedValue))

                    SearchDocument(documentTypeID, _
                           CInt(ddlDocumentStatus.SelectedValue), _
                           CInt(ddlInv.SelectedValue), _
                           ddlToInv.SelectedValue, _
                                    startDate, endDate)
                End If
            Catch ex As Exception
                msgResponse.Text = ex.Message
            End Try
        End If
    End Sub
#Region "Language"
    ''' <summary>
    ''' Loads captions from Resources\Language02.xml under the application's physical path. It reads
    ''' three caption groups (1, 2 and 3) for langID and assigns entries by fixed index. Any
    ''' exception is swallowed, so a missing file or short list leaves the remaining captions unset.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim RequestFunctionID As Integer = 0
            Dim langPack As String = "Language02.xml"
            Dim url As String = Request.PhysicalApplicationPath
            url += "\Resources\"
            url += langPack
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10010, 1, -1, langID, url)
            btnBack.InnerText = ListLangData(0).Lang
            btnSearchDocument.InnerText = ListLangData(1).Lang
            DoAddRequestDocumentToBatch.InnerText = ListLangData(2).Lang
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10010, 2, -1, langID, url)
            ' lb1 and lb3 change with the Action. Actions 4 and 5 use entries 9 and 10, action 7
            ' uses entries 11 and 10, and all other actions use entries 0 and 2.
            If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
                lb1.Text = ListLangData(9).Lang
                lb3.Text = ListLangData(10).Lang
            ElseIf Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
                lb1.Text = ListLangData(11).Lang
                lb3.Text = ListLangData(10).Lang
            ElseIf Request.QueryString("Action") = ActionForm.SearchRequestBatch Then
                lb1.Text = ListLangData(0).Lang
                lb3.Text = ListLangData(2).Lang
            Else
                lb1.Text = ListLangData(0).Lang
                lb3.Text = ListLangData(2).Lang
            End If

            lb2.Text = ListLangData(1).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            chkDelivery.Text = ListLangData(7).Lang
            chkIncludeNoDelivery.Text = ListLangData(8).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10010, 3, -1, langID, url)
            lh1 = ListLangData(0).Lang
            lh2 = ListLangData(1).Lang
            lh3 = ListLangData(2).Lang
            lh4 = ListLangData(3).Lang
            ' The condition is true whenever Action is present, whatever its value. A missing
            ' Action compares as not equal to 4. So lh5 takes entry 6 for any Action and entry 4
            ' only when the page is opened without one.
            If Not Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = ActionForm.LoadForCreateDocument Then
                lh5 = ListLangData(6).Lang
            Else
                lh5 = ListLangData(4).Lang
            End If
            lh6 = ListLangData(5).Lang
            lh7 = ListLangData(7).Lang

        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Chooses which status list ShowDocumentStatus and ShowStatusName use. SearchDocumentNormal
    ''' takes the implicit value 2.
    ''' </summary>
    Enum ActionSearchForm
        SearchDocumentForCreateROPO = 1
        SearchDocumentNormal '= 2
    End Enum

    ''' <summary>
    ''' The values run 1 to 10 in declaration order. They are compared with the Action query value
    ''' and cast to Integer when written into URLs, so reordering or inserting members changes the
    ''' numbers exchanged with other pages.
    ''' </summary>
    Enum ActionForm
        LoadOldDocument = 1
        LoadNewDocument '= 2
        LoadNewUpdateDocument '= 3
        LoadForCreateDocument '= 4
        SearchRequestForAddtoBatch '= 5
        SearchRequestBatch '= 6
        SearchTranferDocumentForCreateDocument '= 7
        SearchRecieveFromTranferDocument '= 8
        SearchStockCountAndRequestDocument '= 9
        SearchBatchNumberForPrint '= 10
    End Enum
    ''' <summary>
    ''' Renders document search results as an HTML table in responseText, 500 rows per page, with a
    ''' page select in the footer. Columns and row links depend on the Action: action 5 gives
    ''' checkboxes, action 8 adds a reference-number column, and the others link back to the opener.
    ''' </summary>
    Sub ShowReport(ByVal objData As List(Of SearchDocumentResult_Data))
        Dim pages As Integer
        Dim defaultPage As Integer
        Dim pms_UrPages As String = ""

        Dim strHTML As String = ""
        Dim strPages As String = ""
        Dim TotalRowsPerPage As Double = 500
        Dim TotalRecord As Double = 0
        Dim Pagination As Double = 0
        Dim beginRow As Integer = 0
        Dim lastRow As Integer = 0
        Dim icount, idx, RecordCountForPrePage, RecordCountForNextPage As Integer
        Dim strNote, strStyle As String
        Dim k, l, m, n, s, h, c As Integer
        Dim v As Boolean
        Dim j As Integer = 0
        Dim subTotal As Double
        Dim ncount As Integer = 0
        Dim blnFlag As Boolean = False
        v = False
        k = 0
        l = 0
        m = 0
        c = 0
        s = 0
        h = 0
        n = 0
        pms_UrPages = ""
        idx = 0

        If Request.QueryString("page") = Nothing Then
            pms_UrPages &= "&selStartDay=" & RdoDocs_DdlDay.SelectedValue & "&selStartMonth=" & RdoDocs_DdlMonth.SelectedValue & "&selStartYear=" & RdoDocs_DdlYear.SelectedValue _
                                & "&selEndDay=" & RdoDoce_DdlDay.SelectedValue & "&selEndMonth=" & RdoDoce_DdlMonth.SelectedValue & "&selEndYear=" & RdoDoce_DdlYear.SelectedValue _
                                & "&selShopID=" & ddlInv.SelectedValue & "&selDocumentStatus=" & _
                                ddlDocumentStatus.SelectedValue
        Else
            pms_UrPages &= "&selStartDay=" & Request.QueryString("selStartDay") & "&selStartMonth=" & Request.QueryString("selStartMonth") & "&selStartYear=" & Request.QueryString("selStartYear") _
                                & "&selEndDay=" & Request.QueryString("selEndDay") & "&selEndMonth=" & Request.QueryString("selEndMonth") & "&selEndYear=" & Request.QueryString("selEndYear") _
                                & "&selShopID=" & Request.QueryString("selShopID") & "&selDocumentStatus=" & _
                                Request.QueryString("selDocumentStatus")
        End If

        ' The page number comes from the posted ddlDisplay value, or 1 when nothing was posted.
        ' The query string value is read only when a posted value exists but is not numeric.
        If Request.Form("ddlDisplay") Is Nothing Then
            defaultPage = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            defaultPage = CInt(Request.Form("ddlDisplay"))
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            defaultPage = CInt(Request.QueryString("ddlDisplay"))
        End If

        TotalRowsPerPage = 500
        Pagination = 0
        TotalRecord = 0
        beginRow = 0
        lastRow = 0
        Dim pms_Urls_confirm As String = ""
        ' Actions 4 and 7 link back with Action=4 (LoadForCreateDocument); every other action
        ' links back with Action=2 (LoadNewDocument). The resulting URL is the same for head and
        ' branch users.
        If headHQOrBranch = 1 Then
            If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
                pms_Urls_confirm = requestFormID & ".aspx?Action=" & CType(ActionForm.LoadForCreateDocument, Integer) & pms_url
            Else
                pms_Urls_confirm = requestFormID & ".aspx?Action=" & CType(ActionForm.LoadNewDocument, Integer) & pms_url
            End If
        Else
            If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
                pms_Urls_confirm = requestFormID & ".aspx?Action=" & CType(ActionForm.LoadForCreateDocument, Integer) & pms_url
            Else
                pms_Urls_confirm = requestFormID & ".aspx?Action=" & CType(ActionForm.LoadNewDocument, Integer) & pms_url
            End If
        End If
        Dim ClassName As String = ""
        Dim IntTotal As Integer = 0
        ' The close button sends the opener back to the calling page with this page's DocumentID
        ' and DocumentShopID, also passed as the Old IDs, then closes the popup. The URL is
        ' JavaScript-encoded because it sits inside a quoted script string.
        DoCloseWindow.Attributes("onclick") = "javascript:window.parent.opener.document.location.href='" & HttpUtility.JavaScriptStringEncode(requestFormID & _
            ".aspx?Action=" & CType(ActionForm.LoadNewDocument, Integer) & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID") & "&OldDocumentID=" & _
            Request.QueryString("DocumentID") & "&OldDocumentShopID=" & Request.QueryString("DocumentShopID") & pms_url) & "';window.close();"

        If Request.QueryString("Action") = ActionForm.SearchRecieveFromTranferDocument Then
            trPMD.Style.Add("display", "none")
        End If
        Dim sb As New StringBuilder()
        sb.Append("<table class=""adminlist"" cellspacing""1"">")
        sb.Append("<thead>")
        sb.Append("<tr style=""height:30px;"">")
        sb.Append("<th style=""width:2%;"">#</th>")
        ' The header checkbox column exists only for action 5. It matches the per-row checkboxes
        ' named "chk", whose "DocumentID-DocumentShopID" values
        ' DoAddRequestDocumentToBatch_ServerClick splits.
        If Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
            sb.Append("<th style=""width:2%;""><input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11""></th>")
        End If
        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh1 & "</th>")

        If Request.QueryString("Action") = ActionForm.SearchRecieveFromTranferDocument Then
            sb.Append("<th nowrap=""nowrap"">" & lh7 & "</th>")
        End If
        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh2 & "</th>")

        sb.Append(" <th nowrap=""nowrap"" style=""width:15%;"">" & lh3 & "</th>")
        sb.Append("<th nowrap=""nowrap"">" & lh5 & "</th>")
        sb.Append("<th nowrap=""nowrap"">" & lh6 & "</th>")
        sb.Append("</tr>")
        sb.Append("<thead>")
        sb.Append("<tbody>")
        ' Example with 1,234 records: Pagination is Ceiling(2.468) = 3. Page 2 shows rows 500 to
        ' 999. Page 3 is the last, so it shows rows 1000 to 1233. A request for page 5 is clamped
        ' to 3. With no records, Pagination stays 0, the footer reads "View 1-1 of 0", and the
        ' select has no options.
        If objData.Count > 0 Then
            TotalRecord = objData.Count
            Pagination = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling(TotalRecord / TotalRowsPerPage)))
            If defaultPage > Pagination Then
                defaultPage = CInt(Pagination)
                beginRow = (Pagination - 1) * Convert.ToInt32(TotalRowsPerPage)
            Else
                beginRow = (defaultPage - 1) * Convert.ToInt32(TotalRowsPerPage)
            End If
            If defaultPage = Pagination Then
                lastRow = Convert.ToInt32(TotalRecord) - 1
            Else
                lastRow = (beginRow + (Convert.ToInt32(TotalRowsPerPage) - 1))
            End If

            ' Rows alternate between CSS classes row1 and row0, starting with row1 on every page.
            ' The number column shows idx + 1, so numbering continues across pages, for example
            ' 501 on page 2.
            For idx = beginRow To lastRow
                If v = False Then
                    sb.Append("<tr class=""row1"" >")
                    v = True
                Else
                    sb.Append("<tr class=""row0"" >")
                    v = False
                End If
                sb.Append("<td style=""text-align:center;"">" & CStr(idx + 1) & "</td>")
                If Not Request.QueryString("Action") Is Nothing And Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
                    sb.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & _
                              idx & """ class=""chks_12"" name=""chk"" value=""" & _
                        objData(idx).DocumentID & "-" & objData(idx).DocumentShopID & """></td>")
                    sb.Append("<td> " & _
                              HttpUtility.HtmlEncode(objData(idx).DocumentNumber) & " </td>")
                Else
                    ' The row link points the opener at the confirm URL plus this row's IDs and
                    ' status. It also passes the page's own DocumentID and DocumentShopID as the
                    ' Old IDs, DocumentInventoryID as RefDocumentShopID, and DocumentToInventoryID
                    ' as invID. The URL is JavaScript-encoded and then attribute-encoded, because
                    ' it sits in a script string inside an HTML attribute.
                    sb.Append("<td><a href=""#"" onclick=""javascript:window.parent.opener.document.location.href='" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(pms_Urls_confirm & _
                              "&DocumentID=" & objData(idx).DocumentID & "&DocumentShopID=" & _
                              objData(idx).DocumentShopID & "&OldDocumentID=" & Request.QueryString("DocumentID") & "&OldDocumentShopID=" & _
                              Request.QueryString("DocumentShopID") & "&DocumentStatus=" & objData(idx).DocumentStatus & "&RefDocumentShopID=" & objData(idx).DocumentInventoryID & "&invID=" & objData(idx).DocumentToInventoryID)) & "';window.close();"">" & _
                              HttpUtility.HtmlEncode(objData(idx).DocumentNumber) & "</a></td>")

                End If
                If Request.QueryString("Action") = ActionForm.SearchRecieveFromTranferDocument Then
                    sb.Append("<td>" & HttpUtility.HtmlEncode(objData(idx).DocumentRefNumber) & "</td>")
                End If

                ' The date is written with its default string conversion. Text fields such as the
                ' number, names and note are HTML-encoded first.
                sb.Append("<td>" & objData(idx).DocumentDate & "</td>")
                ' Actions 4, 5 and 7 look up status names in the create-document list and show the
                ' source inventory name. All other actions use the normal status list and show the
                ' destination inventory name.
                If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
                    sb.Append("<td>" & ShowStatusName(objData(idx).DocumentStatus, ActionSearchForm.SearchDocumentForCreateROPO) & "</td>")
                    sb.Append("<td>" & HttpUtility.HtmlEncode(objData(idx).DocumentInvetoryName) & "</td>")
                ElseIf Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
                    sb.Append("<td>" & ShowStatusName(objData(idx).DocumentStatus, ActionSearchForm.SearchDocumentForCreateROPO) & "</td>")
                    sb.Append("<td>" & HttpUtility.HtmlEncode(objData(idx).DocumentInvetoryName) & "</td>")
                Else
                    sb.Append("<td>" & ShowStatusName(objData(idx).DocumentStatus, ActionSearchForm.SearchDocumentNormal) & "</td>")
                    sb.Append("<td>" & HttpUtility.HtmlEncode(objData(idx).DocumentToInventoryName) & "</td>")
                End If

                sb.Append("<td>" & HttpUtility.HtmlEncode(objData(idx).DocumentNote) & "</td>")
                sb.Append("</tr>")
            Next
        End If
        sb.Append("</tbody>")
        sb.Append("<tfoot>")
        sb.Append("<tr>")
        ' The footer cell spans 7 columns whatever the number of header columns.
        sb.Append("<td colspan=""7"">")
        sb.Append("<div class=""pagination"">")
        sb.Append("<span>View  " & _
                      CStr(beginRow + 1) & "-" & CStr(lastRow + 1) & " of " & Format(TotalRecord, "#,##0") & "</span>  ")

        sb.Append("<span>  Page</span>")
        ' Changing the select submits the form. Page_Load then finds ddlDisplay in the posted form
        ' and repeats SearchDocument, which calls back into ShowReport with the new page number.
        sb.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")
        For ncount = 1 To CInt(Pagination)
            If ncount = defaultPage Then
                sb.Append("<option value=""" & CStr(ncount) & """ selected=""selected"">" & CStr(ncount) & "</option>")
            Else
                sb.Append("<option value=""" & CStr(ncount) & """>" & CStr(ncount) & "</option>")
            End If
        Next
        sb.Append("</select>")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")
        sb.Append("</table>")

        responseText.InnerHtml = sb.ToString()
    End Sub
    ''' <summary>
    ''' Batch search results use the same 500-row pagination as the document table. Each batch
    ''' number links the opener to the calling page with Action=2, passing the batch ID as
    ''' DocumentID and the batch status and reference shop ID along. This overload always hides
    ''' trPMD, and its footer spans the 5 header columns.
    ''' </summary>
    Sub ShowReport(ByVal objData As List(Of SearchDocumentBatchResult_Data))
        Dim pages As Integer
        Dim defaultPage As Integer
        Dim pms_UrPages As String = ""
        Dim strHTML As String = ""
        Dim strPages As String = ""
        Dim TotalRowsPerPage As Double = 500
        Dim TotalRecord As Double = 0
        Dim Pagination As Double = 0
        Dim beginRow As Integer = 0
        Dim lastRow As Integer = 0
        Dim icount, idx, RecordCountForPrePage, RecordCountForNextPage As Integer
        Dim strNote, strStyle As String

        Dim v As Boolean
        Dim subTotal As Double
        Dim ncount As Integer = 0
        v = False
        idx = 0
        pms_UrPages = ""

        If Request.QueryString("page") = Nothing Then
            pms_UrPages &= "&selStartDay=" & RdoDocs_DdlDay.SelectedValue & "&selStartMonth=" & RdoDocs_DdlMonth.SelectedValue & "&selStartYear=" & RdoDocs_DdlYear.SelectedValue _
                                & "&selEndDay=" & RdoDoce_DdlDay.SelectedValue & "&selEndMonth=" & RdoDoce_DdlMonth.SelectedValue & "&selEndYear=" & RdoDoce_DdlYear.SelectedValue _
                                & "&selShopID=" & ddlInv.SelectedValue & "&selDocumentStatus=" & _
                                ddlDocumentStatus.SelectedValue
        Else
            pms_UrPages &= "&selStartDay=" & Request.QueryString("selStartDay") & "&selStartMonth=" & Request.QueryString("selStartMonth") & "&selStartYear=" & Request.QueryString("selStartYear") _
                                & "&selEndDay=" & Request.QueryString("selEndDay") & "&selEndMonth=" & Request.QueryString("selEndMonth") & "&selEndYear=" & Request.QueryString("selEndYear") _
                                & "&selShopID=" & Request.QueryString("selShopID") & "&selDocumentStatus=" & _
                                Request.QueryString("selDocumentStatus")
        End If

        If Request.Form("ddlDisplay") Is Nothing Then
            defaultPage = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            defaultPage = CInt(Request.Form("ddlDisplay"))
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            defaultPage = CInt(Request.QueryString("ddlDisplay"))
        End If

        TotalRowsPerPage = 500
        Pagination = 0
        TotalRecord = 0
        beginRow = 0
        lastRow = 0
        Dim pms_Urls_confirm As String = ""
        pms_Urls_confirm = requestFormID & ".aspx?Action=" & CType(ActionForm.LoadNewDocument, Integer) & pms_url
        Dim ClassName As String = ""
        Dim IntTotal As Integer = 0

        trPMD.Style.Add("display", "none")

        Dim sb As New StringBuilder()
        sb.Append("<table class=""adminlist"" cellspacing""1"">")
        sb.Append("<thead>")
        sb.Append("<tr style=""height:30px;"">")
        sb.Append("<th style=""width:2%;"">#</th>")
        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh1 & "</th>")
        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh2 & "</th>")
        sb.Append(" <th nowrap=""nowrap"" style=""width:15%;"">" & lh3 & "</th>")
        sb.Append("<th nowrap=""nowrap"">" & lh6 & "</th>")
        sb.Append("</tr>")
        sb.Append("<thead>")
        sb.Append("<tbody>")
        If objData.Count > 0 Then
            TotalRecord = objData.Count
            Pagination = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling(TotalRecord / TotalRowsPerPage)))
            If defaultPage > Pagination Then
                defaultPage = CInt(Pagination)
                beginRow = (Pagination - 1) * Convert.ToInt32(TotalRowsPerPage)
            Else
                beginRow = (defaultPage - 1) * Convert.ToInt32(TotalRowsPerPage)
            End If
            If defaultPage = Pagination Then
                lastRow = Convert.ToInt32(TotalRecord) - 1
            Else
                lastRow = (beginRow + (Convert.ToInt32(TotalRowsPerPage) - 1))
            End If

            For idx = beginRow To lastRow
                If v = False Then
                    sb.Append("<tr class=""row1"" >")
                    v = True
                Else
                    sb.Append("<tr class=""row0"" >")
                    v = False
                End If
                sb.Append("<td style=""text-align:center;"">" & CStr(idx + 1) & "</td>")
                sb.Append("<td><a href=""#"" onclick=""avascript:window.parent.opener.document.location.href='" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(pms_Urls_confirm & _
                              "&DocumentID=" & objData(idx).DocumentBatchID & "&DocumentShopID=" & _
                              objData(idx).DocumentShopID & "&OldDocumentID=" & Request.QueryString("DocumentID") & "&OldDocumentShopID=" & _
                              Request.QueryString("DocumentShopID") & "&DocumentStatus=" & objData(idx).BatchStatus & "&RefDocumentShopID=" & objData(idx).DocumentRefShopID)) & "';window.close();"">" & _
                              HttpUtility.HtmlEncode(objData(idx).BatchNumber) & "</a></td>")

                sb.Append("<td>" & objData(idx).BatchDate & "</td>")
                sb.Append("<td>" & ShowStatusName(objData(idx).BatchStatus, ActionSearchForm.SearchDocumentNormal) & "</td>")
                sb.Append("<td>" & HttpUtility.HtmlEncode(objData(idx).BatchNote) & "</td>")
                sb.Append("</tr>")
            Next
        End If
        sb.Append("</tbody>")
        sb.Append("<tfoot>")
        sb.Append("<tr>")
        sb.Append("<td colspan=""5"">")
        sb.Append("<div class=""pagination"">")
        sb.Append("<span>View  " & _
                      CStr(beginRow + 1) & "-" & CStr(lastRow + 1) & " of " & Format(TotalRecord, "#,##0") & "</span>  ")

        sb.Append("<span>  Page</span>")
        sb.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")
        For ncount = 1 To CInt(Pagination)
            If ncount = defaultPage Then
                sb.Append("<option value=""" & CStr(ncount) & """ selected=""selected"">" & CStr(ncount) & "</option>")
            Else
                sb.Append("<option value=""" & CStr(ncount) & """>" & CStr(ncount) & "</option>")
            End If
        Next
        sb.Append("</select>")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")
        sb.Append("</table>")

        responseText.InnerHtml = sb.ToString()
    End Sub


    ''' <summary>
    ''' Renders batch results for printing. The Boolean argument only selects this overload over the
    ''' linking one. Each row gets a checkbox whose "DocumentBatchID-DocumentShopID" value
    ''' DoPrintDocTransfer_ServerClick splits, and the batch number is plain text instead of a link.
    ''' </summary>
    Sub ShowReport(ByVal objData As List(Of SearchDocumentBatchResult_Data), ByVal ForPrintTranfer As Boolean)
        Dim pages As Integer
        Dim defaultPage As Integer
        Dim pms_UrPages As String = ""
        Dim strHTML As String = ""
        Dim strPages As String = ""
        Dim TotalRowsPerPage As Double = 500
        Dim TotalRecord As Double = 0
        Dim Pagination As Double = 0
        Dim beginRow As Integer = 0
        Dim lastRow As Integer = 0
        Dim icount, idx, RecordCountForPrePage, RecordCountForNextPage As Integer
        Dim strNote, strStyle As String

        Dim v As Boolean
        Dim subTotal As Double
        Dim ncount As Integer = 0
        v = False
        idx = 0
        pms_UrPages = ""

        If Request.QueryString("page") = Nothing Then
            pms_UrPages &= "&selStartDay=" & RdoDocs_DdlDay.SelectedValue & "&selStartMonth=" & RdoDocs_DdlMonth.SelectedValue & "&selStartYear=" & RdoDocs_DdlYear.SelectedValue _
                                & "&selEndDay=" & RdoDoce_DdlDay.SelectedValue & "&selEndMonth=" & RdoDoce_DdlMonth.SelectedValue & "&selEndYear=" & RdoDoce_DdlYear.SelectedValue _
                                & "&selShopID=" & ddlInv.SelectedValue & "&selDocumentStatus=" & _
                                ddlDocumentStatus.SelectedValue
        Else
            pms_UrPages &= "&selStartDay=" & Request.QueryString("selStartDay") & "&selStartMonth=" & Request.QueryString("selStartMonth") & "&selStartYear=" & Request.QueryString("selStartYear") _
                                & "&selEndDay=" & Request.QueryString("selEndDay") & "&selEndMonth=" & Request.QueryString("selEndMonth") & "&selEndYear=" & Request.QueryString("selEndYear") _
                                & "&selShopID=" & Request.QueryString("selShopID") & "&selDocumentStatus=" & _
                                Request.QueryString("selDocumentStatus")
        End If

        If Request.Form("ddlDisplay") Is Nothing Then
            defaultPage = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            defaultPage = CInt(Request.Form("ddlDisplay"))
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            defaultPage = CInt(Request.QueryString("ddlDisplay"))
        End If

        TotalRowsPerPage = 500
        Pagination = 0
        TotalRecord = 0
        beginRow = 0
        lastRow = 0

        Dim pms_Urls_confirm As String = ""

        pms_Urls_confirm = requestFormID & ".aspx?Action=" & CType(ActionForm.LoadNewDocument, Integer) & pms_url


        Dim ClassName As String = ""
        Dim IntTotal As Integer = 0


        trPMD.Style.Add("display", "none")

        Dim sb As New StringBuilder()
        sb.Append("<table class=""adminlist"" cellspacing""1"">")
        sb.Append("<thead>")
        sb.Append("<tr style=""height:30px;"">")
        sb.Append("<th style=""width:2%;"">#</th>")

        sb.Append("<th style=""width:2%;""><input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11""></th>")

        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh1 & "</th>")

        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh2 & "</th>")

        sb.Append(" <th nowrap=""nowrap"" style=""width:15%;"">" & lh3 & "</th>")
        sb.Append("<th nowrap=""nowrap"">" & lh6 & "</th>")
        sb.Append("</tr>")
        sb.Append("<thead>")
        sb.Append("<tbody>")
        If objData.Count > 0 Then
            TotalRecord = objData.Count
            ' Same paging arithmetic as the other overloads. For example, 600 batches give 2
            ' pages, and page 2 covers indexes 500 to 599.
            Pagination = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling(TotalRecord / TotalRowsPerPage)))
            If defaultPage > Pagination Then
                defaultPage = CInt(Pagination)
                beginRow = (Pagination - 1) * Convert.ToInt32(TotalRowsPerPage)
            Else
                beginRow = (defaultPage - 1) * Convert.ToInt32(TotalRowsPerPage)
            End If
            If defaultPage = Pagination Then
                lastRow = Convert.ToInt32(TotalRecord) - 1
            Else
                lastRow = (beginRow + (Convert.ToInt32(TotalRowsPerPage) - 1))
            End If

            For idx = beginRow To lastRow
                If v = False Then
                    sb.Append("<tr class=""row1"" >")
                    v = True
                Else
                    sb.Append("<tr class=""row0"" >")
                    v = False
                End If
                sb.Append("<td style=""text-align:center;"">" & CStr(idx + 1) & "</td>")
                sb.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & _
                              idx & """ class=""chks_12"" name=""chk"" value=""" & _
                    objData(idx).DocumentBatchID & "-" & objData(idx).DocumentShopID & """></td>")

                sb.Append("<td>" & _
                          HttpUtility.HtmlEncode(objData(idx).BatchNumber) & "</a></td>")


                sb.Append("<td>" & objData(idx).BatchDate & "</td>")

                sb.Append("<td>" & ShowStatusName(objData(idx).BatchStatus, ActionSearchForm.SearchDocumentNormal) & "</td>")

                sb.Append("<td>" & HttpUtility.HtmlEncode(objData(idx).BatchNote) & "</td>")
                sb.Append("</tr>")
            Next
        End If
        sb.Append("</tbody>")
        sb.Append("<tfoot>")
        sb.Append("<tr>")
        sb.Append("<td colspan=""7"">")
        sb.Append("<div class=""pagination"">")
        sb.Append("<span>View  " & _
                      CStr(beginRow + 1) & "-" & CStr(lastRow + 1) & " of " & Format(TotalRecord, "#,##0") & "</span>  ")

        sb.Append("<span>  Page</span>")
        sb.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")
        For ncount = 1 To CInt(Pagination)
            If ncount = defaultPage Then
                sb.Append("<option value=""" & CStr(ncount) & """ selected=""selected"">" & CStr(ncount) & "</option>")
            Else
                sb.Append("<option value=""" & CStr(ncount) & """>" & CStr(ncount) & "</option>")
            End If
        Next
        sb.Append("</select>")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")
        sb.Append("</table>")

        responseText.InnerHtml = sb.ToString()
    End Sub
    ''' <summary>
    ''' Clearing before adding means repeated calls never duplicate items. The list runs between the
    ''' Page_Init bounds. ShowDueYear below does the same for the end-date year list.
    ''' </summary>
    Sub ShowYear()
        RdoDocs_DdlYear.Items.Clear()
        Dim infoList As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
        If infoList.Count > 0 Then
            For index = 0 To infoList.Count - 1
                Dim li As New ListItem
                li.Text = infoList(index).Text
                li.Value = infoList(index).Value
                RdoDocs_DdlYear.Items.Add(li)
            Next
        End If
    End Sub
    Sub ShowDueYear()
        RdoDoce_DdlYear.Items.Clear()
        Dim infoList As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
        If infoList.Count > 0 Then
            For index = 0 To infoList.Count - 1
                Dim li As New ListItem
                li.Text = infoList(index).Text
                li.Value = infoList(index).Value
                RdoDoce_DdlYear.Items.Add(li)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Month and day lists come from the shared date helper in the page language and are cleared
    ''' first. The start and end lists are filled by separate but identical methods.
    ''' </summary>
    Sub ShowMonth()
        RdoDocs_DdlMonth.Items.Clear()
        Dim infoList As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        If infoList.Count > 0 Then
            For index = 0 To infoList.Count - 1
                Dim li As New ListItem
                li.Text = infoList(index).Text
                li.Value = infoList(index).Value
                RdoDocs_DdlMonth.Items.Add(li)
            Next
        End If
    End Sub
    Sub ShowDueMonth()
        RdoDoce_DdlMonth.Items.Clear()
        Dim infoList As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        If infoList.Count > 0 Then
            For index = 0 To infoList.Count - 1
                Dim li As New ListItem
                li.Text = infoList(index).Text
                li.Value = infoList(index).Value
                RdoDoce_DdlMonth.Items.Add(li)
            Next
        End If
    End Sub

    Sub ShowDay()
        RdoDocs_DdlDay.Items.Clear()
        Dim infoList As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        If infoList.Count > 0 Then
            For index = 0 To infoList.Count - 1
                Dim li As New ListItem
                li.Text = infoList(index).Text
                li.Value = infoList(index).Value
                RdoDocs_DdlDay.Items.Add(li)
            Next
        End If
    End Sub
    Sub ShowDueDay()
        RdoDoce_DdlDay.Items.Clear()
        Dim infoList As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        If infoList.Count > 0 Then
            For index = 0 To infoList.Count - 1
                Dim li As New ListItem
                li.Text = infoList(index).Text
                li.Value = infoList(index).Value
                RdoDoce_DdlDay.Items.Add(li)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Create-document searches use Documents.Status with a second argument of 1. Normal searches
    ''' use the transfer status list when documentTypeID is 3, and the general list otherwise. Any
    ''' other action leaves the dropdown empty.
    ''' </summary>
    Sub ShowDocumentStatus(ByVal action As ActionSearchForm)
        Dim statusItem As ListItem
        Dim statusList As List(Of ListItem_Data)

        Select Case action
            Case ActionSearchForm.SearchDocumentForCreateROPO
                statusList = Documents.Status(langID, 1)

            Case ActionSearchForm.SearchDocumentNormal
                If documentTypeID = 3 Then
                    statusList = Documents.StatusTransfer(langID)
                Else
                    statusList = Documents.Status(langID)
                End If

            Case Else
                statusList = New List(Of ListItem_Data)

        End Select
        ddlDocumentStatus.Items.Clear()
        If statusList.Count > 0 Then
            For index = 0 To statusList.Count - 1
                statusItem = New ListItem
                statusItem.Text = statusList(index).Text
                statusItem.Value = statusList(index).Value
                ddlDocumentStatus.Items.Add(statusItem)
            Next index
        End If
    End Sub

    ''' <summary>
    ''' Fills the source inventory list from objInv.ListInventoryName. It falls back to
    ''' Shops.GetInventoryView on the local connection when that returns nothing. A "Select All:"
    ''' entry with value "0" is always placed first, and the InvenID query value is then selected.
    ''' </summary>
    Sub ShopInfo(ByVal selShop As Integer)
        Dim i, j As Integer
        Dim invID As Integer
        Dim blnFlag As Boolean = False
        Dim shopList As New List(Of Shop_Data)
        Dim invList As New List(Of ListInventory_Data)

        objInv.ListInventoryName(staffRoleID, documentTypeID, invList)

        If invList.Count > 0 Then
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i = 0 To invList.Count - 1
                    ddlInv.Items.Insert(i, invList(i).InventoryName)
                    ddlInv.Items(i).Value = CStr(invList(i).InventoryID)
                Next
            End If
        Else
            shopList = Shops.GetInventoryView(objDB, objCnn, defaultInvId, staffRoleID)
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i = 0 To shopList.Count - 1
                    ddlInv.Items.Insert(i, shopList(i).ProductLevelName)
                    ddlInv.Items(i).Value = CStr(shopList(i).ProductLevelID)
                Next
            End If
        End If

        ' Value "0" is the "all inventories" marker. SearchDocument expands any invID of 0 or less
        ' into the full list, and the String overload of ToShopInfo expands "0" the same way.
        ddlInv.Items.Insert(0, "Select All:")
        ddlInv.Items(0).Value = "0"
        If ddlInv.Items.Count > 0 Then
            ddlInv.SelectedValue = Request.QueryString("InvenID")
        End If
    End Sub

    ''' <summary>
    ''' Fills the destination list for the current ddlInv selection. The fallback, used when objInv
    ''' returns nothing, asks Shops.GetToInventoryView for fromInvID. The first entry has value
    ''' "-1", which SearchDocument treats as "every destination".
    ''' </summary>
    Sub ToShopInfo(ByVal selShop As Integer, ByVal fromInvID As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim invID As Integer
        Dim blnFlag As Boolean = False
        Dim shopList As New List(Of Shop_Data)
        Dim invList As New List(Of ListInventory_Data)

        objInv.ListInventoryViewForSelectInventory(ddlInv.SelectedValue, documentTypeID, invList)

        If invList.Count > 0 Then
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To invList.Count - 1
                    ddlToInv.Items.Insert(i, invList(i).InventoryName)
                    ddlToInv.Items(i).Value = CStr(invList(i).InventoryID)
                Next

            End If
        Else
            shopList = Shops.GetToInventoryView(objDB, objCnn, fromInvID, staffRoleID)
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For j = 0 To shopList.Count - 1
                    ddlToInv.Items.Insert(j, shopList(j).ProductLevelName)
                    ddlToInv.Items(j).Value = CStr(shopList(j).ProductLevelID)
                Next
            End If
        End If
        ddlToInv.Items.Insert(0, "Selete:")
        ddlToInv.Items(0).Value = "-1"
    End Sub

    ''' <summary>
    ''' String overload used when the source value arrives as text. It expands the "0" (all)
    ''' selection into every ddlInv value before querying. The fallback converts fromInvID with
    ''' CInt, so it needs a numeric string. As in the Integer overload, "-1" is always the first
    ''' entry.
    ''' </summary>
    Sub ToShopInfo(ByVal selShop As Integer, ByVal fromInvID As String)
        Dim i, itemsCount As Integer
        Dim invID As Integer
        Dim blnFlag As Boolean = False
        Dim shopList As New List(Of Shop_Data)
        Dim invList As New List(Of ListInventory_Data)
        Dim ToInvID As String

        ' With items "0", "3" and "5" and "0" selected, the loop builds "0, 3, 5, ", and Mid drops
        ' the trailing comma and space to give "0, 3, 5". Only an empty ddlInv leaves the string
        ' empty, which becomes "-1".
        If ddlInv.SelectedValue = "0" Then
            ToInvID = ""
            itemsCount = ddlInv.Items.Count - 1
            For i = 0 To itemsCount
                ToInvID += ddlInv.Items(i).Value & ", "
            Next

            If ToInvID <> "" Then
                ToInvID = Mid(ToInvID, 1, Len(ToInvID) - 2)
            Else
                ToInvID = "-1"
            End If
        Else
            ToInvID = fromInvID
        End If


        objInv.ListInventoryViewForSelectInventory(ToInvID, _
                                                   documentTypeID, _
                                                   invList)

        If invList.Count > 0 Then
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To invList.Count - 1
                    ddlToInv.Items.Insert(i, invList(i).InventoryName)
                    ddlToInv.Items(i).Value = CStr(invList(i).InventoryID)

                Next

            End If
        Else
            shopList = Shops.GetToInventoryView(objDB, objCnn, CInt(fromInvID), staffRoleID)
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To shopList.Count - 1
                    ddlToInv.Items.Insert(i, shopList(i).ProductLevelName)
                    ddlToInv.Items(i).Value = CStr(shopList(i).ProductLevelID)
                Next
            End If
        End If
        ddlToInv.Items.Insert(0, "Select All")
        ddlToInv.Items(0).Value = "-1"
    End Sub

    ''' <summary>
    ''' Builds the source and destination inventory ID lists and the status list. It then runs the
    ''' search chosen by the Action, renders the results through the matching ShowReport overload,
    ''' and stores the filters in the session for the next first load.
    ''' </summary>
    Sub SearchDocument(ByVal documentTypeID As Integer, _
                       ByVal docStatus As Integer, _
                       ByVal invID As Integer, _
                       ByVal toInvID As String, _
                       ByVal startDate As Date, _
                       ByVal endDate As Date)
        Dim i As Integer
        Dim msg As String = ""
        Dim statusIdList As String
        Dim fromInvIDlist As String
        Dim toInvIDlist As String
        Dim listInventory As New List(Of ListInventory_Data)

        ' An invID of 0 or less (the "Select All:" entry) becomes every ddlInv value joined with
        ' ", ", including the "0" entry itself. Any positive ID is used alone.
        If invID <= 0 Then
            fromInvIDlist = ""

            For i = 0 To ddlInv.Items.Count - 1
                fromInvIDlist &= ddlInv.Items(i).Value & ", "
            Next
            If fromInvIDlist = "" Then
                fromInvIDlist = "-1"
            Else
                fromInvIDlist = Mid(fromInvIDlist, 1, Len(fromInvIDlist) - 2)
            End If
        Else
            fromInvIDlist = CStr(invID)
        End If

        ' The list starts as "0" and is never empty when the loop runs, so each ID is appended
        ' after a comma. With inventories 4 and 9 and toInvID -1, the result is "0,4,9".
        toInvIDlist = "0"
        objInv.ListInventoryName(staffRoleID, documentTypeID, listInventory, msg)
        ' Destinations are expanded only when this lookup succeeds, returns inventories, and the
        ' destination selection is -1. Every other case passes the chosen toInvID through
        ' unchanged. CDbl requires a numeric toInvID.
        If objInv.ListInventoryViewForSelectInventory(fromInvIDlist, documentTypeID, listInventory, msg) Then
            If listInventory.Count > 0 Then
                If CDbl(toInvID) = -1 Then
                    If listInventory.Count > 0 Then
                        For i = 0 To listInventory.Count - 1
                            If toInvIDlist = "" Then
                                toInvIDlist = CStr(listInventory(i).InventoryID)
                            Else
                                toInvIDlist &= "," & CStr(listInventory(i).InventoryID)
                            End If
                        Next
                    End If
                Else
                    toInvIDlist = toInvID
                End If
            Else
                toInvIDlist = toInvID
            End If
        Else
            toInvIDlist = toInvID
        End If

        Dim lstResultData As New List(Of SearchDocumentResult_Data)

        Dim lstResultDataBatch As New List(Of SearchDocumentBatchResult_Data)
        statusIdList = ""
        If Not Request.QueryString("Action") Is Nothing Then
            ' Action 4 searches request documents not yet in a batch. A status of -1 is widened to
            ' "2,3"; any other status is passed alone. The request and transfer type IDs come from
            ' the query string, not from the documentTypeID argument.
            If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Then
                If docStatus = -1 Then
                    statusIdList = "2,3"
                Else
                    statusIdList = CStr(docStatus)
                End If
                lstResultData = objInv.SearchRequestDocumentToCreateNewTransferDocumentNotInBatch( _
                                                                                CStr(RequestDocumentTypeID), _
                                                                                statusIdList, _
                                                                                startDate, _
                                                                                endDate, _
                                                                                toInvIDlist, _
                                                                                fromInvIDlist, _
                                                                                chkDelivery.Checked, chkIncludeNoDelivery.Checked)
                ShowReport(lstResultData)
            ElseIf Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
                ' Action 5 hides trPMD and searches only by type, dates, the single selected
                ' source inventory and the two delivery checkboxes. Status and destination filters
                ' are ignored here.
                trPMD.Style.Add("display", "none")

                lstResultData = objInv.Batch_SearchRequestDocumentForAddToBatch(CStr(documentTypeID), _
                                                                                startDate, _
                                                                                endDate, _
                                                                                CInt(ddlInv.SelectedValue), chkDelivery.Checked, chkIncludeNoDelivery.Checked)
                ShowReport(lstResultData)

            ElseIf Request.QueryString("Action") = ActionForm.SearchRequestBatch Then

                ' Batch searches widen a status of -1 to "1,2,3,4,99" and pass invID as text, so
                ' "Select All:" sends "0". Action 10 runs the same query but renders the checkbox
                ' overload for printing.
                If docStatus = -1 Then
                    statusIdList = "1,2,3,4,99"
                Else
                    statusIdList = CStr(docStatus)
                End If

                lstResultDataBatch = objInv.Batch_SearchRequestBatch(documentTypeID, statusIdList, startDate, endDate, CStr(invID), chkDelivery.Checked, chkIncludeNoDelivery.Checked)
                ShowReport(lstResultDataBatch)
            ElseIf Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
                lstResultData = objInv.SearchTransferDocumentToCreateNewRODocument(CStr(TranferDocumentTypeID), startDate, endDate, toInvIDlist, fromInvIDlist)
                ShowReport(lstResultData)

            ElseIf Request.QueryString("Action") = ActionForm.SearchRecieveFromTranferDocument Then
                lstResultData = objInv.SearchROFromTransferDocument(documentTypeID, docStatus, startDate, endDate, fromInvIDlist)
                ShowReport(lstResultData)

            ElseIf Request.QueryString("Action") = ActionForm.SearchStockCountAndRequestDocument Then
                ' The stock-count search receives a literal 1 as its first argument instead of
                ' documentTypeID, together with the status, dates and both inventory lists.
                lstResultData = objInv.StockCountAndRequest_SearchDocument(1, docStatus, startDate, endDate, fromInvIDlist, toInvIDlist, chkDelivery.Checked, chkIncludeNoDelivery.Checked)
                ShowReport(lstResultData)
            ElseIf Request.QueryString("Action") = ActionForm.SearchBatchNumberForPrint Then
                If docStatus = -1 Then
                    statusIdList = "1,2,3,4,99"
                Else
                    statusIdList = CStr(docStatus)
                End If

                lstResultDataBatch = objInv.Batch_SearchRequestBatch(documentTypeID, statusIdList, startDate, endDate, CStr(invID), chkDelivery.Checked, chkIncludeNoDelivery.Checked)
                ShowReport(lstResultDataBatch, True)
            Else
                lstResultData = objInv.SearchTransferOrRequestDocument(documentTypeID, _
                                                    docStatus, _
                                                    startDate, _
                                                    endDate, _
                                                    fromInvIDlist, _
                                                    toInvIDlist, _
                                                    chkDelivery.Checked, chkIncludeNoDelivery.Checked)
                ShowReport(lstResultData)
            End If
        Else

            ' With no Action at all, the page runs the general transfer-or-request search, just
            ' like an unrecognised Action.
            lstResultData = objInv.SearchTransferOrRequestDocument(documentTypeID, _
                                                docStatus, _
                                                startDate, _
                                                endDate, _
                                                fromInvIDlist, _
                                                toInvIDlist, _
                                                chkDelivery.Checked, chkIncludeNoDelivery.Checked)
            ShowReport(lstResultData)

        End If

        ' These session values are read back by Page_Load on the next first load, restoring source
        ' inventory, date range and status. For actions 4, 5 and 7 the saved status is 1, while
        ' Page_Load preselects "2" for those actions anyway.
        Session("invId") = ddlInv.SelectedValue
        Session("toInvId") = ddlToInv.SelectedValue
        Session("RdoDocs_DdlDay") = RdoDocs_DdlDay.SelectedValue
        Session("RdoDocs_DdlMonth") = RdoDocs_DdlMonth.SelectedValue
        Session("RdoDocs_DdlYear") = RdoDocs_DdlYear.SelectedValue
        Session("RdoDoce_DdlDay") = RdoDoce_DdlDay.SelectedValue
        Session("RdoDoce_DdlMonth") = RdoDoce_DdlMonth.SelectedValue
        Session("RdoDoce_DdlYear") = RdoDoce_DdlYear.SelectedValue
        If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
            Session("docStatus") = 1
        Else
            Session("docStatus") = ddlDocumentStatus.SelectedValue
        End If
    End Sub
    ''' <summary>
    ''' Each entry must look like "DocumentID-DocumentShopID"; both parts go through CInt. Every
    ''' entry is attempted even after a failure. The result is False if any add failed, and
    ''' resultText holds whatever the module calls last wrote into it.
    ''' </summary>
    Function AddRequestDocumentToBatch(ByVal batchData As RequestAndPrepareBatch_Data, ByVal docParam() As String, ByRef resultText As String) As Boolean
        Dim result As Boolean = True
        Dim objParam() As String
        Dim tmpString As String
        Dim tmpDocID, tmpDocShopID As Integer

        For index = 0 To docParam.Length - 1
            tmpString = docParam(index)
            objParam = tmpString.Split("-")
            tmpDocID = CInt(objParam(0))
            tmpDocShopID = CInt(objParam(1))
            If Not objInv.RequestPrepareBatch_AddDocumentDataInToBatch(tmpDocID, tmpDocShopID, batchData, resultText) Then
                result = False
            End If
        Next
        Return result
    End Function


    ''' <summary>
    ''' Loads the target batch, with the old IDs, into the docBatchData field and returns the
    ''' module's success flag. DoAddRequestDocumentToBatch_ServerClick calls it before
    ''' AddRequestDocumentToBatch, which works on that same field.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, _
                                 ByVal DocID As Integer, _
                                 ByVal oldShopID As Integer, _
                                 ByVal oldDocID As Integer, ByRef resultText As String) As Boolean

        If objInv.RequestPrepareBatch_LoadDocumentBatchDetail(DocID, ShopID, oldDocID, oldShopID, docBatchData, resultText) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Loads a document into docData. It also passes docData's own DocumentID and DocumentShopID,
    ''' which belong to the object freshly created in this request's Page_Load.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, _
                                  ByVal DocID As Integer, ByRef resultText As String) As Boolean

        If objInv.LoadDocumentDetail(DocID, ShopID, False, docData.DocumentID, docData.DocumentShopID, docData, resultText) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps a status ID to its display text by scanning the whole list, so the last matching entry
    ''' wins. An ID with no match yields an empty string and an empty table cell.
    ''' </summary>
    Function ShowStatusName(ByVal statusID As Integer, ByVal action As ActionSearchForm) As String
        Dim result As String = ""
        Dim listStatusObject As List(Of ListItem_Data)

        Select Case action
            Case ActionSearchForm.SearchDocumentForCreateROPO
                listStatusObject = Documents.Status(langID, 1)
            Case ActionSearchForm.SearchDocumentNormal
                listStatusObject = Documents.Status(langID)
        End Select

        If listStatusObject.Count > 0 Then
            For index = 0 To listStatusObject.Count - 1
                If listStatusObject(index).Value = statusID Then
                    result = listStatusObject(index).Text
                End If
            Next
        End If

        Return result
    End Function
    ''' <summary>
    ''' Both connections are closed after every request, including objCnnHQ when the HQ connection
    ''' was never opened in this request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

        objCnn.Close()
        objCnnHQ.Close()
    End Sub

    ''' <summary>
    ''' Runs the search with the current filters, after the same all-above--1 check that Page_Load
    ''' uses. Invalid dates or conversion errors are caught and shown in msgResponse.
    ''' </summary>
    Protected Sub btnSearchDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchDocument.ServerClick
        Try
            Dim args(2) As String
            If RdoDocs_DdlYear.SelectedValue > -1 And RdoDocs_DdlMonth.SelectedValue > -1 And RdoDocs_DdlDay.SelectedValue > -1 And RdoDoce_DdlYear.SelectedValue > -1 And RdoDoce_DdlMonth.SelectedValue > -1 And RdoDoce_DdlDay.SelectedValue > -1 Then
                Dim startDate As New DateTime(CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlDay.SelectedValue))
                Dim endDate As New DateTime(CInt(RdoDoce_DdlYear.SelectedValue), CInt(RdoDoce_DdlMonth.SelectedValue), CInt(RdoDoce_DdlDay.SelectedValue))

                SearchDocument(documentTypeID, _
                       CInt(ddlDocumentStatus.SelectedValue), _
                       CInt(ddlInv.SelectedValue), _
                       ddlToInv.SelectedValue, _
                       startDate, endDate)
            End If
        Catch ex As Exception
            msgResponse.Text = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Returns to the calling page with Action=1 (LoadOldDocument), the shared pms_url suffix, and
    ''' this page's own DocumentID and DocumentShopID.
    ''' </summary>
    Protected Sub btnBack_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.ServerClick
        Dim url As String = ""
        url = requestFormID & ".aspx?Action=" & CType(ActionForm.LoadOldDocument, Integer) & pms_url

        Response.Redirect(url & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID"))
    End Sub

    ''' <summary>
    ''' Rebuilds only the destination list when the source inventory changes. The String overload is
    ''' used, so choosing "Select All:" lists destinations for every source.
    ''' </summary>
    Protected Sub ddlInv_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlInv.SelectedIndexChanged
        ToShopInfo(0, ddlInv.SelectedValue)
    End Sub

    ''' <summary>
    ''' Adds the checked request documents to the batch named by the query string and, on success,
    ''' reloads this page in action 5 so the list refreshes. Checked boxes share the name "chk", so
    ''' the posted value is one comma-joined string such as "12-3,15-3".
    ''' </summary>
    Protected Sub DoAddRequestDocumentToBatch_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DoAddRequestDocumentToBatch.ServerClick
        Dim objComma() As String
        Dim values As String = ""
        Dim docResult As String = ""
        Dim docParam(-1) As String
        Dim stringTemp As String = ""
        Dim url As String

        values = Request.Form("chk")
        stringTemp = ""
        If values <> "" Then
            stringTemp = values
            If stringTemp.IndexOf(",") >= 0 Then
                objComma = stringTemp.Split(",")
                For index = 0 To objComma.Length - 1
                    ' ReDim Preserve to the current Length grows the array by exactly one element,
                    ' so docParam ends up with one "ID-ShopID" string per checked box.
                    ReDim Preserve docParam(docParam.Length)
                    docParam(docParam.Length - 1) = objComma(index)
                Next
            Else
                ReDim Preserve docParam(docParam.Length)
                docParam(docParam.Length - 1) = stringTemp
            End If
        End If
        ' With no boxes checked, nothing loads, nothing redirects and no message is set. Otherwise
        ' the batch load must succeed before any document is added, and either failure shows its
        ' text in msgResponse.
        If docParam.Count > 0 Then

            If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), docResult) Then
                If AddRequestDocumentToBatch(docBatchData, docParam, docResult) Then
                    url = ""
                    url = "Action=" & CType(ActionForm.SearchRequestForAddtoBatch, Integer) & pms_url
                    Response.Redirect("SearchTranferOrRequestDocument.aspx?" & url & "&RequestFormID=" & requestFormID & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID"))
                Else
                    msgResponse.Text = docResult
                End If
            Else
                msgResponse.Text = docResult
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the checked batches into two parallel integer arrays in the session and redirects
    ''' to the report page. The session values are cleared first, so an empty selection never reuses
    ''' an earlier one. The "?0=0" prefix gives the "&amp;"-leading pms_url a query string to
    ''' follow.
    ''' </summary>
    Protected Sub DoPrintDocTransfer_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DoPrintDocTransfer.ServerClick
        Dim objComma() As String
        Dim values As String = ""
        Dim docBatchId() As Integer
        Dim docBatchShopId() As Integer
        Dim url As String = ""
        Dim stringTemp As String
        Dim objDoc() As String
        Dim objTemp() As String
        Dim docParam(-1) As String
        values = Request.Form("chk")
        Dim tmpString, tmpDocID, tmpDocShopID As String
        docBatchId = New Integer() {}
        docBatchShopId = New Integer() {}
        stringTemp = ""
        Session("docBatchId") = Nothing
        Session("docBatchShopId") = Nothing
        If values <> "" Then
            stringTemp = values
            If stringTemp.IndexOf(",") >= 0 Then
                objComma = stringTemp.Split(",")
                For index = 0 To objComma.Length - 1
                    ReDim Preserve docParam(docParam.Length)
                    docParam(docParam.Length - 1) = objComma(index)

                    ' docParam grows by one each pass, so docParam(index) is the element just
                    ' added. Splitting it on "-" gives the batch ID and shop ID that land at the
                    ' same position in both arrays; for example "8-2" gives 8 and 2.
                    tmpString = docParam(index)
                    objTemp = tmpString.Split("-")

                    ReDim Preserve docBatchId(docBatchId.Length)
                    docBatchId(docBatchId.Length - 1) = CInt(objTemp(0))

                    ReDim Preserve docBatchShopId(docBatchShopId.Length)
                    docBatchShopId(docBatchShopId.Length - 1) = CInt(objTemp(1))
                Next
            Else
                ReDim Preserve docParam(docParam.Length)
                docParam(docParam.Length - 1) = stringTemp

                tmpString = docParam(0)
                objDoc = tmpString.Split("-")

                ReDim Preserve docBatchId(docBatchId.Length)
                docBatchId(docBatchId.Length - 1) = CInt(objDoc(0))

                ReDim Preserve docBatchShopId(docBatchShopId.Length)
                docBatchShopId(docBatchShopId.Length - 1) = CInt(objDoc(1))
            End If
        End If
        ' The report page receives the selection only through these two session arrays. If nothing
        ' was checked, they stay Nothing and the user stays on this page.
        If docParam.Count > 0 Then
            Session("docBatchId") = docBatchId
            Session("docBatchShopId") = docBatchShopId
            Response.Redirect("Report/CrDocRequestAndTransfer.aspx?0=0" & pms_url)
        End If
    End Sub
End Class
