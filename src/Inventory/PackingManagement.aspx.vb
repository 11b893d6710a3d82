Imports System.Data.SqlTypes
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.HttpApplication
Imports System.Web.SessionState
Imports System.Web.Security
Imports System.Web.Profile
Imports System.Text
Imports POSInventoryPOROModule
Imports POSMySQL.POSControl
Imports ClsWebInventory


Partial Class Inventory_PackingManagement
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Identifies which entry field an action came from. Every call to ShowReport and
    ''' PrepareDataForExport on this page passes Initail (-1). The member keeps the spelling
    ''' Initail, and references must use that spelling.
    ''' </summary>
    Public Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum

    ''' <summary>
    ''' Shared helper passed with objCnn to every Shops, Documents, Staffs and inventory-module call
    ''' on this page. It also runs the property query directly in btnAppove_ServerClick.
    ''' </summary>
    Private objDB As New POSMySQL.POSControl.CDBUtil
    ''' <summary>
    ''' Starts as an unopened connection. Page_Load replaces it with the open one from
    ''' EstablishConnection before any data call. Page_Unload closes it at the end of the request.
    ''' Actions 5 and 8 also close it themselves, and action 8 does so on its exception path too.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    Dim xUtilsFunc As New UtilityFunction
    ''' <summary>
    ''' Filled by FormatParam in Page_Load for the current language. Its MaterialQtyFormat pattern
    ''' formats every read-only quantity, total and stock cell in the matrix and in the export.
    ''' </summary>
    Dim formatObject As New FormatClass
    Dim Zero As Decimal = 0.0
    ''' <summary>
    ''' Per-request holder of the batch being shown. Page_Load creates a fresh instance on every
    ''' request, and LoadNewDocument, CreateNewDocument or the module calls then fill it.
    ''' RequestBatchData drives the header, buttons and request-document list;
    ''' PrepareMatrixBatchData drives the material matrix.
    ''' </summary>
    Dim docData As RequestAndPrepareBatch_Data
    ''' <summary>
    ''' Inventory module built in Page_Load from the open connection and this request's staff,
    ''' inventory and language. Every batch operation goes through it, and its StaffCan properties
    ''' decide which buttons DisableButton enables.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Fixed en-US culture for number formatting. Editable amounts are therefore always written
    ''' with a dot as the decimal separator, whatever language the page is shown in.
    ''' </summary>
    Dim InvC As System.Globalization.CultureInfo
    ''' <summary>
    ''' Inventory the page works on, read from the InvenID query value. It is passed to the module,
    ''' to new and saved batches, and into the request-document links.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0
    ''' <summary>
    ''' These defaults are overwritten from the query string in Page_Load. A missing or non-numeric
    ''' value redirects to logout instead of keeping the default.
    ''' </summary>
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    ''' <summary>
    ''' Reused for each language section read in SetLanguage, so after that method it holds only the
    ''' last section read.
    ''' </summary>
    Dim ListLangData As List(Of pRoMiSeLanguage.Language_Data) = New List(Of pRoMiSeLanguage.Language_Data)
    ''' <summary>
    ''' Query-string tail carrying language, staff, role, both document types, inventory and the
    ''' HQ/branch flag into every redirect and popup URL. The next request therefore passes the same
    ''' checks in Page_Load. It begins with an ampersand and goes after the page's own parameters.
    ''' </summary>
    Dim pms_url As String = ""
    ''' <summary>
    ''' Confirmation texts read from language section 5 in SetLanguage. DisableButton embeds them in
    ''' the onclick confirm of the save, approve, cancel and delete buttons, so SetLanguage must run
    ''' first or the prompts are empty.
    ''' </summary>
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    ''' <summary>
    ''' Only a default, overwritten from the query in Page_Load. It selects which working batch
    ''' CheckDocument searches for and the type btnCreateDocument creates. For value 1002 it also
    ''' gives a two-day default due date and a different title text.
    ''' </summary>
    Dim DocumentTypeID As Integer = 3
    ''' <summary>
    ''' Document type written into the links of the request-document list, so each linked request
    ''' opens as this type.
    ''' </summary>
    Dim RequestDocumentTypeID As Integer = 17
    ''' <summary>
    ''' 0 when InvenID is 1 and 1 for any other inventory. It is only carried onward in pms_url.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0
    Dim checkConHQ As Boolean = True
    Dim IPServer As String = ""
    Dim DBName As String = ""
    ''' <summary>
    ''' Captions for print choices 1 to 4. The first three come from entries 8 to 10 of language
    ''' section 1, and the fourth is a fixed English caption. OptionPrint builds ddlPrint from them,
    ''' so SetLanguage must set them first.
    ''' </summary>
    Dim p1 As String
    Dim p2 As String
    Dim p3 As String
    Dim p4 As String
    ''' <summary>
    ''' Property settings from Shops.GetPropertyValue. When PrintDefaultCystalOrPrintOtherCystal is
    ''' 1, a concrete due date is proposed and unfinished batches get three print entries. Otherwise
    ''' the due-date dropdowns select -1 and only two entries appear.
    ''' </summary>
    Dim ReceiveSetting As New PropertyValue_Data
    ''' <summary>
    ''' Due date proposed for a batch without one, recomputed on each request in Page_Load.
    ''' </summary>
    Dim defaultDueDate As DateTime

    ''' <summary>
    ''' Accumulate timestamp text. LoadNewDocument appends a start and end time to LoadTime on each
    ''' load, and Page_Load appends one start time to LoadTime_Page.
    ''' </summary>
    Dim LoadTime As String = ""
    Dim LoadTime_Page As String = ""
    ''' <summary>
    ''' Runs on every request, postback or not, and rebuilds all per-request state: connection,
    ''' query parameters, settings, inventory module, language texts and number formats. Button
    ''' handlers run after Page_Load in the page life cycle, so they depend on everything set here.
    ''' Only a first request reads the Action query value and renders a batch.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If User.Identity.IsAuthenticated Then
            LoadTime_Page = LoadTime_Page & "Page Loading : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

            If objCnn.State <> ConnectionState.Open Then
                objCnn = objDB.EstablishConnection()
            End If

            ' Each required numeric parameter is checked in turn. Response.Redirect ends the
            ' request, so the first failed check stops the page before any inventory call below
            ' runs.
            If Not Request.QueryString("LangID") Is Nothing And IsNumeric(Request.QueryString("LangID")) Then
                langID = CInt(Request.QueryString("LangID"))
            Else
                Response.Redirect("../logout.aspx")
            End If
            If Not Request.QueryString("StaffID") Is Nothing And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = CInt(Request.QueryString("StaffID"))
            Else
                Response.Redirect("../logout.aspx")
            End If
            If Not Request.QueryString("StaffRoleID") Is Nothing And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            Else
                Response.Redirect("../logout.aspx")
            End If
            If Not Request.QueryString("DocumentTypeID") Is Nothing And IsNumeric(Request.QueryString("DocumentTypeID")) Then
                DocumentTypeID = CInt(Request.QueryString("DocumentTypeID"))
            Else
                Response.Redirect("../logout.aspx")
            End If
            If Not Request.QueryString("RequestDocumentTypeID") Is Nothing And IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
                RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID"))
            Else
                Response.Redirect("../logout.aspx")
            End If
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & CInt(Request.QueryString("InvenID"))
            Dim shopMsg As String = ""
            Dim shopList As New List(Of Shop_Data)
            ' shopMsg, filled here, is also the result-text buffer passed to every document call
            ' below. A later failure message replaces whatever this call left in it.
            Call Shops.InventoryDefault(objDB, objCnn, staffRoleID, shopList, shopMsg)
            If Request.QueryString("InvenID") = 1 Then
                headHQOrBranch = 0 'hq
            Else
                headHQOrBranch = 1 'br
            End If
            InvId = Request.QueryString("InvenID")
            pms_url &= "&headHQOrBranch=" & headHQOrBranch
            ' Settings are read before the due date is computed and before the first-request
            ' branch, since both use PrintDefaultCystalOrPrintOtherCystal.
            ReceiveSetting = Shops.GetPropertyValue(objDB, objCnn)

            docData = New RequestAndPrepareBatch_Data

            ' Built after staffID, InvId and langID have been read, so the module receives this
            ' request's values rather than the field defaults.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
            ' Fills button captions, labels, confirm messages and the print-option texts. It must
            ' run before DisableButton, OptionPrint and ShowReport, which all read those values.
            SetLanguage()
            Call xUtilsFunc.FormatParam(formatObject, langID, objCnn)
            InvC = New System.Globalization.CultureInfo("en-US")
            ' Example with the setting at 1: type 1002 proposes today plus two days and type 3
            ' proposes tomorrow. With any other setting the value is today, but the dropdowns
            ' select -1 instead of using it.
            If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                If DocumentTypeID = 1002 Then
                    defaultDueDate = DateTime.Now.AddDays(2)
                Else
                    defaultDueDate = DateTime.Now.AddDays(1)
                End If
            Else
                defaultDueDate = DateTime.Now
            End If
            ' The dropdowns are filled and set to today only on the first request. On postbacks
            ' the posted selections are kept, and btnSave_ServerClick reads them.
            If Not Page.IsPostBack Then
                Call ShowYear(0)
                RdoDocs_DdlYear.SelectedValue = Now().Year
                Call ShowDueYear()
                Call ShowMonth(0)
                RdoDocs_DdlMonth.SelectedValue = Now().Month
                Call ShowDueMonth()
                Call ShowDay(0)
                RdoDocs_DdlDay.SelectedValue = Now().Day
                Call ShowDueDay()
                ' Setting 1 preselects the computed due date. Otherwise the -1 entry is selected
                ' in all three lists, which btnSave_ServerClick treats as no due date.
                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                    RdoDues_DdlYear.SelectedValue = defaultDueDate.Year
                    RdoDues_DdlMonth.SelectedValue = defaultDueDate.Month
                    RdoDues_DdlDay.SelectedValue = defaultDueDate.Day
                Else
                    RdoDues_DdlYear.SelectedValue = -1
                    RdoDues_DdlMonth.SelectedValue = -1
                    RdoDues_DdlDay.SelectedValue = -1
                End If


                ' Built once from the empty batch so ddlPrint has entries even when nothing loads.
                ' It is rebuilt below with the real status after a successful load.
                Call OptionPrint(docData.RequestBatchData)
                ' Action selects how the batch is found. The handlers below redirect to Action 2
                ' after a change, and Action 2 only loads and shows a batch. When nothing can be
                ' loaded, most branches fall back to CheckDocument, which shows this staff
                ' member's working batch of the page's type.
                If Not (Request.QueryString("Action") Is Nothing) Then
                    If IsNumeric(Request.QueryString("Action")) Then
                        ' Action 1 loads the batch named by DocumentID and DocumentShopID, plus
                        ' the old pair, only when DocumentID is positive. A zero or negative value
                        ' goes straight to the working-batch fallback.
                        If Request.QueryString("Action") = 1 Then
                            If Request.QueryString("DocumentID") > 0 Then
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), shopMsg) Then
                                    Call DisableButton(docData.RequestBatchData)
                                    Call OptionPrint(docData.RequestBatchData)
                                    If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                    Else
                                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                    End If
                                Else
                                    Dim foundDocument As Boolean = False
                                    Call CheckDocument(staffID, shopMsg, foundDocument, docData.RequestBatchData)
                                    Call DisableButton(docData.RequestBatchData)
                                    If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                    Else
                                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                    End If
                                End If
                            Else
                                Dim foundDocument As Boolean = False
                                Call CheckDocument(staffID, shopMsg, foundDocument, docData.RequestBatchData)
                                Call DisableButton(docData.RequestBatchData)
                                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                Else
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                End If
                            End If
                        ElseIf Request.QueryString("Action") = 2 Then
                            If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), shopMsg) Then
                                Call DisableButton(docData.RequestBatchData)
                                Call OptionPrint(docData.RequestBatchData)
                                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                Else
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                End If
                            Else
                                msgResponse.Text = shopMsg
                                Dim foundDocument As Boolean = False
                                Call CheckDocument(staffID, shopMsg, foundDocument, docData.RequestBatchData)
                                Call DisableButton(docData.RequestBatchData)
                                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                Else
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                End If
                            End If
                        ElseIf Request.QueryString("Action") = 3 Then
                            If Not Request.QueryString("ModeEdit") Is Nothing Then
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), 0, 0, shopMsg) Then
                                    Call DisableButton(docData.RequestBatchData)
                                    Call OptionPrint(docData.RequestBatchData)
                                    If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                    Else
                                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                    End If
                                Else
                                    msgResponse.Text = shopMsg
                                    Dim foundDocument As Boolean = False
                                    Call CheckDocument(staffID, shopMsg, foundDocument, docData.RequestBatchData)
                                    Call DisableButton(docData.RequestBatchData)
                                    If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                    Else
                                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                    End If
                                End If
                            End If

                        ElseIf Request.QueryString("Action") = 4 Then

                            ' Action 4 passes the DocumentID query value as the document type of
                            ' the new batch. On success, CreateNewDocument has already put the new
                            ' IDs into the hidden fields used to build the Action 2 redirect.
                            If CreateNewDocument(Request.QueryString("DocumentID"), shopMsg) Then
                                Response.Redirect("PackingManagement.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                            Else
                                msgResponse.Text = shopMsg
                                Dim foundDocument As Boolean = False
                                Call CheckDocument(staffID, shopMsg, foundDocument, docData.RequestBatchData)
                                Call DisableButton(docData.RequestBatchData)
                                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                Else
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                End If
                            End If
                        ElseIf Request.QueryString("Action") = 5 Then '5:atop modify amount
                            ' Action 5 reads id as underscore-separated parts, taking the second
                            ' to fourth by position. Qty is read so that an empty value counts as
                            ' zero and a non-numeric value leaves amount at zero.
                            Dim id As String = ""
                            Dim Qty As String = ""
                            Dim code() As String
                            Dim docShopID As Integer = 0
                            Dim docID As Integer = 0
                            Dim rowIndex As Integer = 0
                            Dim amount As Decimal = 0.0
                            id = Request.Params("id")
                            Qty = Request.Params("Qty")
                            code = id.Split("_")
                            docID = code(1)
                            rowIndex = code(2)
                            docShopID = code(3)
                            If Qty = "" Then
                                amount = 0.0
                            ElseIf IsNumeric(Qty) Then
                                amount = CDec(Qty)
                            End If
                            objCnn.Close()
                        ElseIf Request.QueryString("Action") = 6 Then
                            ' The module returns the pair this batch refers to. That referred
                            ' batch, not the one in the query, is then loaded and shown.
                            Dim referDocID As Integer = 0
                            Dim referDocShopID As Integer = 0
                            Call objInv.Batch_GetReferFromBatchID(Request.QueryString("DocumentID"), Request.QueryString("DocumentShopID"), referDocID, referDocShopID)
                            If LoadNewDocument(referDocShopID, referDocID, 0, 0, shopMsg) Then
                                Call DisableButton(docData.RequestBatchData)
                                Call OptionPrint(docData.RequestBatchData)
                                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                Else
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                End If
                            Else
                                msgResponse.Text = shopMsg
                                Dim foundDocument As Boolean = False
                                Call CheckDocument(staffID, shopMsg, foundDocument, docData.RequestBatchData)
                                Call DisableButton(docData.RequestBatchData)
                                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                Else
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                End If
                            End If
                        ElseIf Request.QueryString("Action") = 7 Then
                            ' chk is a comma-separated list, and both branches yield the same
                            ' array chk.Split would, e.g. 21,1,22,1 gives four entries.
                            ' AddRequestDocumentToBatch consumes them in consecutive pairs, so the
                            ' list needs an even count. An empty chk loads and renders nothing.
                            Dim chk As String = ""
                            chk = Request.QueryString("chk")
                            Dim arrchk() As String = New String() {}
                            If chk <> "" Then
                                If chk.IndexOf(",") >= 0 Then
                                    Dim StrT() As String
                                    StrT = chk.Split(",")
                                    For i As Integer = 0 To StrT.Length - 1
                                        ReDim Preserve arrchk(arrchk.Length)
                                        arrchk(arrchk.Length - 1) = StrT(i)
                                    Next
                                Else
                                    ReDim Preserve arrchk(arrchk.Length)
                                    arrchk(arrchk.Length - 1) = chk
                                End If
                            End If
                            If arrchk.Count > 0 Then
                                ' The batch is loaded first because AddRequestDocumentToBatch
                                ' works on docData. Only when every pair is added does the page
                                ' redirect to Action 2 to show the result.
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), shopMsg) Then
                                    If AddRequestDocumentToBatch(docData, arrchk, shopMsg) Then
                                        Response.Redirect("PackingManagement.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                    Else
                                        msgResponse.Text = shopMsg
                                    End If
                                Else
                                    msgResponse.Text = shopMsg
                                End If
                            End If

                        ElseIf Request.QueryString("Action") = 8 Then 'AtopModifyAll
                            Try
                                Dim id As String = ""
                                Dim Qty As String = ""
                                Dim code() As String
                                Dim arrcode() As String
                                Dim parts() As String

                                Dim docShopID As Integer = 0
                                Dim docID As Integer = 0

                                Dim rowIndex As Integer = 0

                                Dim newAmount As Decimal = 0
                                Dim oldAmount As Decimal = 0

                                id = Request.Params("id")
                                Qty = Request.Params("Qty")
                                code = id.Split(",")
                                Dim Text As String = ""
                                Text += "StartTime: " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & vbTab

                                Dim arrRowIndex() As Integer = New Integer() {}
                                Dim arrColIndex() As Integer = New Integer() {}
                                Dim shopIDIndex() As Integer = New Integer() {}
                                Dim arrNewAmount() As Decimal = New Decimal() {}
                                ' Example: txt_15_3_7_2.5|4 splits into txt, 15, 3, 7, 2.5 with
                                ' new amount 4. Because 4 differs from 2.5, material 15, unit 3,
                                ' inventory 7 and amount 4 are appended at the same index of the
                                ' four arrays. An unchanged entry such as txt_15_3_8_1|1 is
                                ' skipped, and empty entries from a trailing comma are ignored.
                                For s As Integer = 0 To code.Length - 1
                                    If code(s) <> "" Then
                                        arrcode = code(s).Split("|")

                                        parts = arrcode(0).Split("_")
                                        docID = parts(1)
                                        rowIndex = parts(2)
                                        docShopID = parts(3)
                                        oldAmount = parts(4)
                                        newAmount = arrcode(1)
                                        If newAmount <> oldAmount Then
                                            ' Each ReDim Preserve grows its array by one. The four
                                            ' arrays therefore stay the same length, and index i
                                            ' of each describes the same cell.
                                            ReDim Preserve arrRowIndex(arrRowIndex.Length)
                                            arrRowIndex(arrRowIndex.Length - 1) = parts(1)
                                            ReDim Preserve arrColIndex(arrColIndex.Length)
                                            arrColIndex(arrColIndex.Length - 1) = parts(2)
                                            ReDim Preserve shopIDIndex(shopIDIndex.Length)
                                            shopIDIndex(shopIDIndex.Length - 1) = parts(3)
                                            ReDim Preserve arrNewAmount(arrNewAmount.Length)
                                            arrNewAmount(arrNewAmount.Length - 1) = arrcode(1)
                                        End If
                                    End If
                                Next
                                ' The batch is reloaded without an old pair so the update applies
                                ' to the current matrix in docData. A failed load skips the update
                                ' without a message.
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), 0, 0, shopMsg) Then
                                    If Not UpdateAmountOfMaterialInBatch(docData, shopIDIndex, arrRowIndex, arrColIndex, arrNewAmount, shopMsg) Then msgResponse.Text = shopMsg
                                End If

                                ' Start and end times go to the SaveAllMaterials log on every run.
                                ' Any exception is logged there instead, and the connection is
                                ' still closed.
                                Text += Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
                                CLRUtility.Utilitys.WriteErrorLogFile(Server.MapPath("../LogFiles"), "SaveAllMaterials", Text, "PackingDocument")
                                objCnn.Close()
                            Catch ex As Exception
                                objCnn.Close()
                                CLRUtility.Utilitys.WriteErrorLogFile(Server.MapPath("../LogFiles"), "SaveAllMaterials", ex.ToString(), "PackingDocument")
                            End Try
                        ElseIf Request.QueryString("Action") = 99 Then
                            ' Action 99 loads like Action 2. It then opens the
                            ' MaterialInSockForTransfer popup for whatever IDs the hidden fields
                            ' now hold, whether or not the load succeeded.
                            If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), shopMsg) Then
                                Call DisableButton(docData.RequestBatchData)
                                Call OptionPrint(docData.RequestBatchData)
                                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                Else
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                End If
                            Else
                                msgResponse.Text = shopMsg
                                Dim foundDocument As Boolean = False
                                Call CheckDocument(staffID, shopMsg, foundDocument, docData.RequestBatchData)
                                Call DisableButton(docData.RequestBatchData)
                                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                Else
                                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                                End If
                            End If
                            Dim scriptText As String = ""
                            scriptText = "window.open('MaterialInSockForTransfer.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=800,height=600')"
                            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", scriptText, True)
                        End If
                    End If
                Else
                    ' Without an Action value the working batch is found and shown. msgResponse
                    ' shows whatever Shops.InventoryDefault left in shopMsg.
                    msgResponse.Text = shopMsg
                    Dim foundDocument As Boolean = False
                    Call CheckDocument(staffID, shopMsg, foundDocument, docData.RequestBatchData)
                    Call DisableButton(docData.RequestBatchData)
                    If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                    Else
                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                    End If
                End If
            End If
        Else
            Response.Redirect("../logout.aspx")
        End If
    End Sub


    ''' <summary>
    ''' Loads captions from Resources\Language02.xml under the application path, using key 10006 and
    ''' sections 1, 2, 3 and 5. Entries are taken by position, so section 1 needs at least 14
    ''' entries, section 2 eight, section 3 eleven and section 5 six. Any exception is swallowed,
    ''' leaving the remaining captions, messages and print texts at their previous values.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim LDoc As Integer = 0
            Dim filename As String = "Language02.xml"
            Dim strFileName As String = Request.PhysicalApplicationPath
            strFileName &= "\Resources\"
            strFileName &= filename

            '-----------MENU---------------
            '-----------CENTER---------------
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, 1, -1, langID, strFileName)
            btnCreateDocument.InnerText = ListLangData(0).Lang
            btnSeachDocument.InnerText = ListLangData(1).Lang
            btnSave.InnerText = ListLangData(2).Lang
            btnAppove.InnerText = ListLangData(3).Lang
            btnCancelDocment.InnerText = ListLangData(4).Lang
            btnPrint.InnerText = ListLangData(5).Lang
            btnSearchRequestDocument.InnerText = ListLangData(6).Lang
            btnDelete.InnerText = ListLangData(7).Lang
            saveallmaterial.InnerText = ListLangData(13).Lang
            ' Print captions for OptionPrint. The fourth is a fixed English text that does not
            ' follow langID.
            p1 = ListLangData(8).Lang
            p2 = ListLangData(9).Lang
            p3 = ListLangData(10).Lang
            p4 = "Export to Excel"
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, 2, -1, langID, strFileName)
            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            lt.Text = ListLangData(7).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, 3, -1, langID, strFileName)
            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang
            lh3.Text = ListLangData(2).Lang
            lh4.Text = ListLangData(3).Lang
            lh5.Text = ListLangData(4).Lang
            lh6.Text = ListLangData(5).Lang
            lh7.Text = ListLangData(6).Lang
            lh8.Text = ListLangData(7).Lang
            lh9.Text = ListLangData(8).Lang
            lh10.Text = ListLangData(9).Lang
            lh11.Text = ListLangData(10).Lang


            ' In section 5 the first four entries become confirm prompts and entries 4 and 5
            ' become labels.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, 5, -1, langID, strFileName)
            msgSave = ListLangData(0).Lang 'Save Document
            msgApprove = ListLangData(1).Lang 'Approve Document
            msgCancel = ListLangData(2).Lang 'Cancel Document
            msgDelete = ListLangData(3).Lang 'Delete selected item(s)

            lM1.Text = ListLangData(4).Lang
            lM2.Text = ListLangData(5).Lang

            ' For document type 1002 the title label set from section 2 is overwritten with a
            ' fixed text.
            If DocumentTypeID = 1002 Then
                lt.Text = "รอบใบขอเบเกอรี"
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Renders a loaded batch into the page: status and title, date dropdowns, note, the request
    ''' documents in the batch, and the material matrix with one amount column per inventory plus
    ''' stock columns. It reads both the header passed in and the page-level
    ''' docData.PrepareMatrixBatchData, so docData must hold the same batch. Amount cells become
    ''' text inputs only while the status is 1.
    ''' </summary>
    Sub ShowReport(ByVal objDocData As DocumentBatch_Data, ByVal actionBy As FocusControl, ByVal actionbyDoro As Integer)
        Dim rModID As String = ""
        Dim rModName As String = ""
        Dim rModValue As String = ""
        Dim rQty As Integer = 0
        Dim rprice As Decimal = 0
        Dim validateResult As String = ""
        Dim rdoShip_Check As Boolean = False
        Dim rModDiscountType As String = ""
        Dim rModDiscountAmount As String = ""
        Dim rModDiscountValue As Integer = 0
        Dim rModDiscount As Decimal = 0.0
        Dim sTRDiscount As String = ""
        Dim allCustomers As String = ""
        Dim selectedCustomer As Integer = 0
        Dim SumTotalDiscount As Decimal = 0
        Dim SumTotalAfterDiscount As Decimal = 0
        Dim SumTotalVatAmount As Decimal = 0
        Dim SumTotalAmount As Decimal = 0
        Dim SumTotalMyMoney As Decimal = 0

        Dim ExtraAmount As Decimal = 0
        Dim Amount As Decimal = 0
        Dim cAmount As Decimal = 0
        Dim ExtraInc As Boolean = True
        Dim rAmount As Decimal = 0


        Dim rSumAmount As Decimal = 0
        Dim totalAmount As String = "0"
        Dim AllNote As String = ""

        Dim col1 As String = 4
        Dim col2 As String = 16
        Dim IsFocus As Boolean = False

        Dim c1 As String = ""
        Dim c2 As String = ""
        Dim c3 As String = ""
        Dim rcount As Integer = 0
        Dim idx As Integer = 0

        Dim SumTotalLargeAmount As Decimal = 0
        Dim SumTotalSmallAmount As Decimal = 0
        Dim strCals As String = ""
        Dim strShopCals As String = ""
        Dim SumAmount As Decimal = 0.0

        Dim ColumnIndexStart As Integer = 0
        Dim ColumnIndexEnd As Integer = 0

        Dim rowAmount As Integer = 0
        Dim rowPrice As Decimal = 0
        Dim lresult As String = ""
        Dim lData As String = ""

        Dim lextra As Decimal = 0
        Dim lPrice As Decimal = 0


        Dim totalcount As Decimal = 0

        Dim rowStatus As String
        ' -1 shows a dash. Otherwise the status text is looked up in Documents.Status for the
        ' language, and a status without a match keeps the label's previous text.
        If objDocData.BatchStatus = -1 Then
            lbDocumentStatus.Text = "-"
        Else
            Dim listStatus As List(Of ListItem_Data) = Documents.Status(langID)
            If listStatus.Count > 0 Then
                For i As Integer = 0 To listStatus.Count - 1
                    If listStatus(i).Value = objDocData.BatchStatus Then
                        lbDocumentStatus.Text = listStatus(i).Text
                        Exit For
                    End If
                Next
            End If
        End If
        ' For a status above 0 the document-date dropdowns are narrowed to only the batch's own
        ' year, month and day, so the date cannot be changed. Zero and -1 keep the full lists.
        If objDocData.BatchStatus > 0 Then
            ShowYear(objDocData.BatchDate.Year)
            ShowMonth(objDocData.BatchDate.Month)
            ShowDay(objDocData.BatchDate.Day)
        End If
        ' Language 2 uses its own fixed prefix; every other language uses Batch. In both cases
        ' BatchTypeName follows directly with no space.
        If langID = 1 Then
            lbDocumentName.Text = "Batch" & objDocData.BatchTypeName
        ElseIf langID = 2 Then
            lbDocumentName.Text = "รอบ" & objDocData.BatchTypeName
        Else
            lbDocumentName.Text = "Batch" & objDocData.BatchTypeName
        End If

        lbDocumentNumber.Text = objDocData.BatchNumber

        ' A batch without a date rebuilds the full lists before selecting today. The lists may
        ' have been narrowed on an earlier render and kept in view state, and the selected values
        ' must exist among the items.
        If objDocData.BatchDate = Nothing Then
            Call ShowDay(0)
            Call ShowMonth(0)
            Call ShowYear(0)
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = objDocData.BatchDate.Day
            RdoDocs_DdlMonth.SelectedValue = objDocData.BatchDate.Month
            RdoDocs_DdlYear.SelectedValue = objDocData.BatchDate.Year
        End If
        txtNote.Text = objDocData.BatchNote
        ' With no delivery date, this repeats Page_Load's first-request choice: the computed
        ' default when the setting is 1, otherwise -1.
        If objDocData.BatchDeliveryDate = Nothing Then
            If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                RdoDues_DdlDay.SelectedValue = defaultDueDate.Day
                RdoDues_DdlMonth.SelectedValue = defaultDueDate.Month
                RdoDues_DdlYear.SelectedValue = defaultDueDate.Year

            Else
                RdoDues_DdlDay.SelectedValue = -1
                RdoDues_DdlMonth.SelectedValue = -1
                RdoDues_DdlYear.SelectedValue = -1
            End If
        Else
            RdoDues_DdlDay.SelectedValue = objDocData.BatchDeliveryDate.Day
            RdoDues_DdlMonth.SelectedValue = objDocData.BatchDeliveryDate.Month
            RdoDues_DdlYear.SelectedValue = objDocData.BatchDeliveryDate.Year
        End If

        Dim dtStockForTransfer As DataTable = New DataTable

        ' Stock is fetched from Documents.CurrentStock only when the batch has a transfer property
        ' whose DisplayCurrentStockInMatrix is False. In every other case the stock column uses
        ' CurrentDisplayAmount from the prepared matrix.
        If Not docData.PrepareMatrixBatchData.BatchData.BatchTransferProperty Is Nothing Then
            If Not docData.PrepareMatrixBatchData.BatchData.BatchTransferProperty.DisplayCurrentStockInMatrix Then

                Try
                    ' The stock period runs from day 1 of the batch's month to today when
                    ' DocumentDateAsCurrentDateWhenApproveDate is set, otherwise to the batch
                    ' date. Any error is swallowed and leaves an empty table, so every looked-up
                    ' stock becomes zero.
                    Dim fromDate As New DateTime(objDocData.BatchDate.Year, objDocData.BatchDate.Month, 1)
                    Dim toDate As DateTime
                    If docData.PrepareMatrixBatchData.BatchData.BatchDocumentTypeProperty.DocumentDateAsCurrentDateWhenApproveDate Then
                        toDate = Now().Date
                    Else
                        toDate = objDocData.BatchDate
                    End If
                    dtStockForTransfer = Documents.CurrentStock(objDB, objCnn, fromDate, toDate, objDocData.BatchInventoryID)

                Catch ex As Exception

                End Try
            End If
        Else
            dtStockForTransfer = New DataTable
        End If


        ' Header checkbox with class chks_11. The row checkboxes below use class chks_12 and the
        ' shared name chk, which btnDelete_ServerClick reads back from the form.
        chk1.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"


        '''' Document

        Dim documentCount As Integer = 0

        Dim docHtml = New StringBuilder()
        Dim matrixDataInDoroHtml = New StringBuilder()
        Dim matrixDataInDoroFooterHtml = New StringBuilder()
        Dim text1 As String = ""
        text1 &= "Create HTML :  " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
        'Snippet-- Create Document --
        If objDocData.DocumentInBatchList.Count > 0 Then
            ' One row per request document: number, a checkbox valued DocumentID-DocumentShopID in
            ' the form RemoveRequestDocumentToBatch parses, a link opening the request with Action
            ' 4 and this page's context, dates, inventory and the HTML-encoded note. A missing
            ' delivery date gives an empty cell.
            For idx = 0 To objDocData.DocumentInBatchList.Count - 1

                docHtml.Append("<tr>")
                docHtml.Append("<td style=""text-align:center;"">" & (idx + 1) & "</td>")
                docHtml.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & idx & """ class=""chks_12"" name=""chk"" value=""" & objDocData.DocumentInBatchList(idx).DocumentID & "-" & objDocData.DocumentInBatchList(idx).DocumentShopID & """></td>")
                docHtml.Append("<td style=""text-align:left;""><a href=""#"" onclick=""JavaScript: newWindow = window.open('RequestDocument.aspx?Action=4&DocumentID=" & objDocData.DocumentInBatchList(idx).DocumentID & "&DocumentShopID=" & objDocData.DocumentInBatchList(idx).DocumentShopID & "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & InvId & "', '', 'width=980,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & objDocData.DocumentInBatchList(idx).DocumentNumber & "</a></td>")
                docHtml.Append(" <td style=""text-align:left;"">" & objDocData.DocumentInBatchList(idx).DocumentDate & "</td>")
                docHtml.Append("<td style=""text-align:left;"">" & objDocData.DocumentInBatchList(idx).DocumentInventoryName & "</td>")
                If objDocData.DocumentInBatchList(idx).DocumentDeliveryDate <> Nothing Then
                    docHtml.Append("<td style=""text-align:left;"">" & objDocData.DocumentInBatchList(idx).DocumentDeliveryDate & "</td>")
                Else
                    docHtml.Append("<td style=""text-align:left;""></td>")
                End If
                docHtml.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(objDocData.DocumentInBatchList(idx).DocumentNote) & "</td>")
                docHtml.Append("<td></td>")
                docHtml.Append("</tr>")
            Next

        End If
        '''' End Document

        '''' Material In Document
        Dim shopTotalLargeAmount As Decimal = 0
        Dim shopTotalSmallAmount As Decimal = 0
        Dim shopLargeAmount As Decimal = 0
        Dim shopSmallAmount As Decimal = 0
        Dim rowCycle As Integer = 1
        Dim shopTotalLargeAmountRow As Integer = 0
        Dim rowIndex As Integer = 0
        Dim columnIndex As Integer = 0
        Dim shopIDIndex As Integer = 0


        ' Column order: row number, code, name, large unit, one column per inventory in
        ' InventoryListInBatch, total, then sub stock and stock while the status is below 2, or a
        ' single stock column afterwards. Headers reuse captions set by SetLanguage. Each row's
        ' cells follow MaterialInInventoryList, which must list inventories in the header's order.
        If docData.PrepareMatrixBatchData.MaterialInMatrixList.Count > 0 Then
            matrixDataInDoroHtml.Append("<table class=""adminlist"" cellspacing=""1"">")
            matrixDataInDoroHtml.Append("<thead>")
            matrixDataInDoroHtml.Append("<tr>")
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" style=""width: 20px; height: 25px;"">#</th>")
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" style=""width: 120px;"">" & lh6.Text & "</th>") 'Code
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" style=""width: 150px;"">" & lh7.Text & "</th>") 'Material Name
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"">" & lh8.Text & "</th>") 'Unit
            For i As Integer = 0 To docData.PrepareMatrixBatchData.InventoryListInBatch.Count - 1
                matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & docData.PrepareMatrixBatchData.InventoryListInBatch(i).InventoryName & "</th>")
            Next
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & lh9.Text & "</th>") 'Total

            If objDocData.BatchStatus < 2 Then
                matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & lh10.Text & "</th>") 'Sub Stock
                matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & lh11.Text & "</th>") 'Stock
            Else
                matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & lh11.Text & "</th>") 'Stock
            End If
            matrixDataInDoroHtml.Append("</tr>")
            matrixDataInDoroHtml.Append("</thead>")

            matrixDataInDoroHtml.Append("<tbody>")
            For i1 As Integer = 0 To docData.PrepareMatrixBatchData.MaterialInMatrixList.Count - 1
                matrixDataInDoroHtml.Append("<tr title=""" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialCode & ":" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialName & """>")
                matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & (i1 + 1) & "</td>")
                matrixDataInDoroHtml.Append("<td>" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialCode & "</td>")
                matrixDataInDoroHtml.Append("<td>" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialName & "</td>")
                matrixDataInDoroHtml.Append("<td>" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.UnitLargeName & "</td>")
                For i11 As Integer = 0 To docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList.Count - 1
                    ' At status 1 each cell is a txtMV input whose name and id are
                    ' txt_material_unit_inventory_amount, the form action 8 parses. The amount in
                    ' the name is unformatted, e.g. 2.5, while the value shows 2.50; action 8
                    ' compares them numerically. Non-positive amounts give an empty input, and
                    ' other statuses show plain text with blank zero cells.
                    If objDocData.BatchStatus = 1 Then
                        If docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount > 0.0 Then
                            matrixDataInDoroHtml.Append("<td style=""text-align:center;""><input style=""width:100px;"" class=""txtMV"" name=""txt_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).MaterialID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).UnitLargeID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).InventoryID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount & """ type=""text"" id=""txt_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).MaterialID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).UnitLargeID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).InventoryID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount & """ style=""width:100%;"" value=""" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount.ToString("###0.00", InvC) & """ ></td>") 'For Packing 
                        Else
                            matrixDataInDoroHtml.Append("<td style=""text-align:center;""><input style=""width:100px;"" class=""txtMV"" name=""txt_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).MaterialID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).UnitLargeID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).InventoryID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount & """ type=""text"" id=""txt_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).MaterialID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).UnitLargeID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).InventoryID & "_" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount & """ style=""width:100%;"" ></td>") 'For Packing 
                        End If
                    Else
                        If docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount > 0.0 Then
                            matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")

                        Else
                            matrixDataInDoroHtml.Append("<td style=""text-align:center;""></td>")

                        End If
                    End If

                Next
                matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).TotalDisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>") 'Total
                Dim strFilter As String = ""
                Dim currentStock As Decimal = 0
                Dim subCurrentStock As Decimal = 0
                ' The first row whose productid matches the material ID supplies qty. It is
                ' converted by multiplying by UnitLargeRatio and dividing by UnitSmallRatio, e.g.
                ' qty 24 with ratios 1 and 12 gives 2. With no matching row the value stays 0.
                If Not docData.PrepareMatrixBatchData.BatchData.BatchTransferProperty Is Nothing AndAlso Not docData.PrepareMatrixBatchData.BatchData.BatchTransferProperty.DisplayCurrentStockInMatrix Then
                    strFilter = "productid=" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialID
                    Dim dataStockRows() As DataRow = dtStockForTransfer.Select(strFilter)
                    If dataStockRows.GetUpperBound(0) >= 0 Then
                        currentStock = CDec(dataStockRows(0).Item("qty"))
                        subCurrentStock = (currentStock * docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.UnitLargeRatio) / docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.UnitSmallRatio
                    End If
                Else
                    subCurrentStock = docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).CurrentDisplayAmount
                End If

                ' Example: sub stock 10 and total 4 show 10 and 6, the second being the stock left
                ' after this batch. From status 2 on, only the sub-stock value appears, in a
                ' single stock column.
                If objDocData.BatchStatus < 2 Then
                    matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & subCurrentStock.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>") 'SubStock
                    matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & (subCurrentStock - docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).TotalDisplayAmount).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>") 'Stock
                Else
                    matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & subCurrentStock.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>") 'Stock
                End If
                matrixDataInDoroHtml.Append("</tr>")
            Next
            matrixDataInDoroHtml.Append("</tbody>")
            matrixDataInDoroHtml.Append("</table>")
        End If
        ' The footer is appended even when there are no materials. Its colspan is the number of
        ' request documents plus 8. It names the creator, updater, approver and canceller for each
        ' non-zero staff ID, with one StaffInfo lookup per name.
        matrixDataInDoroHtml.Append("<table class=""adminlist"" cellspacing=""1"">")
        matrixDataInDoroHtml.Append("<tfoot>")
        matrixDataInDoroHtml.Append("<tr style=""height:20px;"">")
        matrixDataInDoroHtml.Append("<td colspan=""" & (objDocData.DocumentInBatchList.Count + 8) & """>")
        matrixDataInDoroHtml.Append("<div class=""pagination"" style=""width:100%;height:20px;"">")
        If objDocData.InsertBatchStaffID > 0 Then
            matrixDataInDoroHtml.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(objDocData.InsertBatchStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.UpdateBatchStaffID > 0 Then
            matrixDataInDoroHtml.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(objDocData.UpdateBatchStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.ApproveBatchStaffID > 0 Then
            matrixDataInDoroHtml.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(objDocData.ApproveBatchStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.CancelBatchStaffID > 0 Then
            matrixDataInDoroHtml.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(objDocData.CancelBatchStaffID) & "</span> &nbsp;&nbsp;")
        End If
        matrixDataInDoroHtml.Append("</div>")
        matrixDataInDoroHtml.Append("</td>")
        matrixDataInDoroHtml.Append("</tr>")
        matrixDataInDoroHtml.Append("</tfoot>")
        matrixDataInDoroHtml.Append("</table>")
        '''' End MaterialInDocument

        resultRecord.Text = "Found " & objDocData.DocumentInBatchList.Count & "  record(s) "

        ' Both HTML strings are assigned as literal text, so the markup built above reaches the
        ' browser unchanged.
        TRRequestDocument.Text = docHtml.ToString()

        TRMatrixDataDoro.Visible = True
        TRMatrixDataDoro.Text = matrixDataInDoroHtml.ToString()

        text1 &= vbTab & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
        Dim strText As String = ""
        strText &= "End : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
    End Sub


    ''' <summary>
    ''' Builds the same material matrix as ShowReport and sends it as the whole response for a
    ''' spreadsheet download. Amounts are never inputs, and stock always comes from
    ''' Documents.CurrentStock for the current month rather than the batch's dates or transfer
    ''' setting. It also sets the header labels and dropdowns like ShowReport, but the response ends
    ''' before they are rendered.
    ''' </summary>
    Sub PrepareDataForExport(ByVal objDocData As DocumentBatch_Data, ByVal actionBy As FocusControl, ByVal actionbyDoro As Integer)
        Dim rModID As String = ""
        Dim rModName As String = ""
        Dim rModValue As String = ""
        Dim rQty As Integer = 0
        Dim rprice As Decimal = 0
        Dim validateResult As String = ""
        Dim rdoShip_Check As Boolean = False
        Dim rModDiscountType As String = ""
        Dim rModDiscountAmount As String = ""
        Dim rModDiscountValue As Integer = 0
        Dim rModDiscount As Decimal = 0.0
        Dim sTRDiscount As String = ""
        Dim responseContext As HttpContext
        Dim allCustomers As String = ""
        Dim selectedCustomer As Integer = 0
        Dim SumTotalDiscount As Decimal = 0
        Dim SumTotalAfterDiscount As Decimal = 0
        Dim SumTotalVatAmount As Decimal = 0
        Dim SumTotalAmount As Decimal = 0
        Dim SumTotalMyMoney As Decimal = 0

        Dim ExtraAmount As Decimal = 0
        Dim Amount As Decimal = 0
        Dim cAmount As Decimal = 0
        Dim ExtraInc As Boolean = True
        Dim rAmount As Decimal = 0


        Dim rSumAmount As Decimal = 0
        Dim totalAmount As String = "0"
        Dim AllNote As String = ""

        Dim col1 As String = 4
        Dim col2 As String = 16
        Dim IsFocus As Boolean = False

        Dim c1 As String = ""
        Dim c2 As String = ""
        Dim c3 As String = ""
        Dim rcount As Integer = 0
        Dim idx As Integer = 0

        Dim SumTotalLargeAmount As Decimal = 0
        Dim SumTotalSmallAmount As Decimal = 0
        Dim strCals As String = ""
        Dim strShopCals As String = ""
        Dim SumAmount As Decimal = 0.0

        Dim ColumnIndexStart As Integer = 0
        Dim ColumnIndexEnd As Integer = 0

        Dim rowAmount As Integer = 0
        Dim rowPrice As Decimal = 0
        Dim lresult As String = ""
        Dim lData As String = ""

        Dim lextra As Decimal = 0
        Dim lPrice As Decimal = 0


        Dim totalcount As Decimal = 0

        Dim rowStatus As String
        If objDocData.BatchStatus = -1 Then
            lbDocumentStatus.Text = "-"
        Else
            Dim listStatus As List(Of ListItem_Data) = Documents.Status(langID)
            If listStatus.Count > 0 Then
                For i As Integer = 0 To listStatus.Count - 1
                    If listStatus(i).Value = objDocData.BatchStatus Then
                        lbDocumentStatus.Text = listStatus(i).Text
                        Exit For
                    End If
                Next
            End If
        End If
        If objDocData.BatchStatus > 0 Then
            ShowYear(objDocData.BatchDate.Year)
            ShowMonth(objDocData.BatchDate.Month)
            ShowDay(objDocData.BatchDate.Day)
        End If
        If langID = 1 Then
            lbDocumentName.Text = "Batch" & objDocData.BatchTypeName
        ElseIf langID = 2 Then
            lbDocumentName.Text = "รอบ" & objDocData.BatchTypeName
        Else
            lbDocumentName.Text = "Batch" & objDocData.BatchTypeName
        End If

        lbDocumentNumber.Text = objDocData.BatchNumber

        If objDocData.BatchDate = Nothing Then
            RdoDocs_DdlDay.SelectedValue = Now().Day
            RdoDocs_DdlMonth.SelectedValue = Now().Month
            RdoDocs_DdlYear.SelectedValue = Now().Year
        Else
            RdoDocs_DdlDay.SelectedValue = objDocData.BatchDate.Day
            RdoDocs_DdlMonth.SelectedValue = objDocData.BatchDate.Month
            RdoDocs_DdlYear.SelectedValue = objDocData.BatchDate.Year
        End If
        txtNote.Text = objDocData.BatchNote
        If objDocData.BatchDeliveryDate = Nothing Then
            If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                RdoDues_DdlDay.SelectedValue = defaultDueDate.Day
                RdoDues_DdlMonth.SelectedValue = defaultDueDate.Month
                RdoDues_DdlYear.SelectedValue = defaultDueDate.Year

            Else
                RdoDues_DdlDay.SelectedValue = -1
                RdoDues_DdlMonth.SelectedValue = -1
                RdoDues_DdlYear.SelectedValue = -1
            End If
        Else
            RdoDues_DdlDay.SelectedValue = objDocData.BatchDeliveryDate.Day
            RdoDues_DdlMonth.SelectedValue = objDocData.BatchDeliveryDate.Month
            RdoDues_DdlYear.SelectedValue = objDocData.BatchDeliveryDate.Year
        End If

        Dim dtStockForTransfer As DataTable = New DataTable
        ' The stock period is the current month: on day 17 it covers days 1 to 17 of this month,
        ' whatever the batch date. Errors leave an empty table, so every stock shows 0.
        Dim fromDate As New DateTime(DateTime.Now.Year, DateTime.Now.Month, 1)
        Dim toDate As New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day)

        Try
            dtStockForTransfer = Documents.CurrentStock(objDB, objCnn, fromDate, toDate, objDocData.BatchInventoryID)

        Catch ex As Exception

        End Try

        chk1.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"


        '''' Document

        Dim documentCount As Integer = 0

        Dim docHtml = New StringBuilder()
        Dim matrixDataInDoroHtml = New StringBuilder()
        Dim matrixDataInDoroFooterHtml = New StringBuilder()
        Dim text1 As String = ""
        text1 &= "Create HTML :  " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

        '''' Material In Document
        Dim shopTotalLargeAmount As Decimal = 0
        Dim shopTotalSmallAmount As Decimal = 0
        Dim shopLargeAmount As Decimal = 0
        Dim shopSmallAmount As Decimal = 0
        Dim rowCycle As Integer = 1
        Dim shopTotalLargeAmountRow As Integer = 0
        Dim rowIndex As Integer = 0
        Dim columnIndex As Integer = 0
        Dim shopIDIndex As Integer = 0


        If docData.PrepareMatrixBatchData.MaterialInMatrixList.Count > 0 Then
            matrixDataInDoroHtml.Append("<table class=""adminlist"" cellspacing=""1"">")
            matrixDataInDoroHtml.Append("<thead>")
            matrixDataInDoroHtml.Append("<tr>")
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" style=""width: 20px; height: 25px;"">#</th>")
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" style=""width: 120px;"">" & lh6.Text & "</th>") 'Code
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" style=""width: 150px;"">" & lh7.Text & "</th>") 'Material Name
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"">" & lh8.Text & "</th>") 'Unit
            For i As Integer = 0 To docData.PrepareMatrixBatchData.InventoryListInBatch.Count - 1
                matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & docData.PrepareMatrixBatchData.InventoryListInBatch(i).InventoryName & "</th>")
            Next
            matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & lh9.Text & "</th>") 'Total

            If objDocData.BatchStatus < 2 Then
                matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & lh10.Text & "</th>") 'Sub Stock
                matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & lh11.Text & "</th>") 'Stock
            Else
                matrixDataInDoroHtml.Append("<th nowrap=""nowrap"" >" & lh11.Text & "</th>") 'Stock
            End If
            matrixDataInDoroHtml.Append("</tr>")
            matrixDataInDoroHtml.Append("</thead>")

            matrixDataInDoroHtml.Append("<tbody>")
            For i1 As Integer = 0 To docData.PrepareMatrixBatchData.MaterialInMatrixList.Count - 1
                matrixDataInDoroHtml.Append("<tr title=""" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialCode & ":" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialName & """>")
                matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & (i1 + 1) & "</td>")
                matrixDataInDoroHtml.Append("<td>" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialCode & "</td>")
                matrixDataInDoroHtml.Append("<td>" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialName & "</td>")
                matrixDataInDoroHtml.Append("<td>" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.UnitLargeName & "</td>")
                ' There is no status check here. Every amount is plain text, and a zero or
                ' negative amount is written as 0 rather than left blank, so every cell of the
                ' sheet has a value.
                For i11 As Integer = 0 To docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList.Count - 1
                    If docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount > 0.0 Then
                        matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialInInventoryList(i11).DisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                    Else
                        matrixDataInDoroHtml.Append("<td style=""text-align:center;"">0</td>")
                    End If
                Next
                matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).TotalDisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>") 'Total
                Dim strFilter As String = ""
                Dim currentStock As Decimal = 0
                Dim subCurrentStock As Decimal = 0

                strFilter = "productid=" & docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.MaterialID
                Dim dataStockRows() As DataRow = dtStockForTransfer.Select(strFilter)
                If dataStockRows.GetUpperBound(0) >= 0 Then
                    currentStock = CDec(dataStockRows(0).Item("qty"))
                    subCurrentStock = (currentStock * docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.UnitLargeRatio) / docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).MaterialData.UnitSmallRatio
                End If

                If objDocData.BatchStatus < 2 Then
                    matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & subCurrentStock.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>") 'SubStock
                    matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & (subCurrentStock - docData.PrepareMatrixBatchData.MaterialInMatrixList(i1).TotalDisplayAmount).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>") 'Stock
                Else
                    matrixDataInDoroHtml.Append("<td style=""text-align:center;"">" & subCurrentStock.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>") 'Stock
                End If
                matrixDataInDoroHtml.Append("</tr>")
            Next
            matrixDataInDoroHtml.Append("</tbody>")

        End If
        ' The closing table tag is appended outside the If, so an empty material list sends only
        ' that tag.
        matrixDataInDoroHtml.Append("</table>")

        ' The file name is the batch number plus the time as HHmmss, e.g. batch B12 at 14:30:05
        ' gives B12_143005.xls. The body is an HTML table sent as UTF-8 with a text/csv content
        ' type and an .xls name. Response.End then stops the page so nothing else is appended.
        Dim fileName As String = objDocData.BatchNumber & "_" & DateTime.Now.ToString("HHmmss")
        responseContext = HttpContext.Current
        responseContext.Response.ContentType = "text/csv"
        responseContext.Response.Charset = "utf-8"
        responseContext.Response.ContentEncoding = System.Text.Encoding.GetEncoding("utf-8")

        responseContext.Response.AppendHeader("Content-Disposition", "attachment; filename=" & fileName & ".xls")
        responseContext.Response.Write(matrixDataInDoroHtml.ToString())
        responseContext.Response.End()

    End Sub

    ''' <summary>
    ''' Fills the document-year list from Shops.DropDownListDate.Year. 0 adds every year; any other
    ''' value adds only the matching entry, so a year outside the list leaves it empty. Callers then
    ''' set SelectedValue, which must be one of the added items.
    ''' </summary>
    Sub ShowYear(ByVal selYear As Integer)
        RdoDocs_DdlYear.Items.Clear()
        Dim listYear As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)
        If listYear.Count > 0 Then
            Dim item As ListItem
            If selYear = 0 Then
                For i1 As Integer = 0 To listYear.Count - 1
                    item = New ListItem
                    item.Text = listYear(i1).Text
                    item.Value = listYear(i1).Value
                    RdoDocs_DdlYear.Items.Add(item)
                Next
            Else
                For i1 As Integer = 0 To listYear.Count - 1
                    If selYear = listYear(i1).Value Then
                        item = New ListItem
                        item.Text = listYear(i1).Text
                        item.Value = listYear(i1).Value
                        RdoDocs_DdlYear.Items.Add(item)
                        Exit For
                    End If
                Next
            End If

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds ddlPrint. Statuses 1, 2, 3, 4 and 99 get all five entries, Select plus p1 to p4
    ''' with values 0 to 4. Any other status gets Select, p1 and p2 when the setting is 1, or only
    ''' Select and p1 otherwise. The values match the cases in ddlPrint_SelectedIndexChanged.
    ''' </summary>
    Sub OptionPrint(ByVal docData As POSInventoryPOROModule.DocumentBatch_Data)
        Select Case docData.BatchStatus

            Case 1, 2, 3, 4, 99
                Dim text() As String = New String() {"-- Select --", p1, p2, p3, p4}
                Dim value() As Integer = New Integer() {0, 1, 2, 3, 4}
                ddlPrint.Items.Clear()
                For i As Integer = 0 To 4
                    Dim item As ListItem = New ListItem
                    item.Text = text(i)
                    item.Value = value(i)
                    ddlPrint.Items.Add(item)
                Next
            Case Else
                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                    Dim text() As String = New String() {"-- Select --", p1, p2, p3, p4}
                    Dim value() As Integer = New Integer() {0, 1, 2, 3, 4}
                    ddlPrint.Items.Clear()
                    For i As Integer = 0 To 2
                        Dim item As ListItem = New ListItem
                        item.Text = text(i)
                        item.Value = value(i)
                        ddlPrint.Items.Add(item)
                    Next
                Else

                    Dim text() As String = New String() {"-- Select --", p1, p2, p3, p4}
                    Dim value() As Integer = New Integer() {0, 1, 2, 3, 4}
                    ddlPrint.Items.Clear()
                    For i As Integer = 0 To 1
                        Dim item As ListItem = New ListItem
                        item.Text = text(i)
                        item.Value = value(i)
                        ddlPrint.Items.Add(item)
                    Next

                End If
        End Select
    End Sub
    ''' <summary>
    ''' The due-date lists are never narrowed: this and the two methods below always add the full
    ''' list, so any saved delivery date can be selected and changed.
    ''' </summary>
    Sub ShowDueYear()
        RdoDues_DdlYear.Items.Clear()
        Dim listYear As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)
        If listYear.Count > 0 Then
            Dim item As ListItem

            For i1 As Integer = 0 To listYear.Count - 1
                item = New ListItem
                item.Text = listYear(i1).Text
                item.Value = listYear(i1).Value
                RdoDues_DdlYear.Items.Add(item)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Same rule as ShowYear, for months: 0 adds all of them and any other value only the match.
    ''' </summary>
    Sub ShowMonth(ByVal selMonth As Integer)
        RdoDocs_DdlMonth.Items.Clear()
        Dim listMonth As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        If listMonth.Count > 0 Then
            Dim item As ListItem
            If selMonth = 0 Then
                For i1 As Integer = 0 To listMonth.Count - 1
                    item = New ListItem
                    item.Text = listMonth(i1).Text
                    item.Value = listMonth(i1).Value
                    RdoDocs_DdlMonth.Items.Add(item)
                Next
            Else
                For i1 As Integer = 0 To listMonth.Count - 1
                    If selMonth = listMonth(i1).Value Then
                        item = New ListItem
                        item.Text = listMonth(i1).Text
                        item.Value = listMonth(i1).Value
                        RdoDocs_DdlMonth.Items.Add(item)
                        Exit For
                    End If
                Next

            End If

        End If
    End Sub
    Sub ShowDueMonth()
        RdoDues_DdlMonth.Items.Clear()
        Dim listMonth As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        If listMonth.Count > 0 Then
            Dim item As ListItem
            For i1 As Integer = 0 To listMonth.Count - 1
                item = New ListItem
                item.Text = listMonth(i1).Text
                item.Value = listMonth(i1).Value
                RdoDues_DdlMonth.Items.Add(item)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Same rule as ShowYear, for days. A batch date's day missing from the list leaves it empty.
    ''' </summary>
    Sub ShowDay(ByVal selDay As Integer)
        RdoDocs_DdlDay.Items.Clear()
        Dim listDay As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        If listDay.Count > 0 Then
            Dim item As ListItem
            If selDay = 0 Then
                For i1 As Integer = 0 To listDay.Count - 1
                    item = New ListItem
                    item.Text = listDay(i1).Text
                    item.Value = listDay(i1).Value
                    RdoDocs_DdlDay.Items.Add(item)
                Next
            Else
                For i1 As Integer = 0 To listDay.Count - 1
                    If selDay = listDay(i1).Value Then
                        item = New ListItem
                        item.Text = listDay(i1).Text
                        item.Value = listDay(i1).Value
                        RdoDocs_DdlDay.Items.Add(item)
                        Exit For
                    End If
                Next

            End If
        End If
    End Sub
    Sub ShowDueDay()
        RdoDues_DdlDay.Items.Clear()
        Dim listDay As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        If listDay.Count > 0 Then
            Dim item As ListItem

            For i1 As Integer = 0 To listDay.Count - 1
                item = New ListItem
                item.Text = listDay(i1).Text
                item.Value = listDay(i1).Value
                RdoDues_DdlDay.Items.Add(item)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Sets confirm prompts on four buttons, then enables, disables and hides controls by batch
    ''' status. Status 0 allows only save and cancel, and -1 means no batch. Status 1 allows
    ''' editing, and 2, 3, 4 and 99 allow create, search, cancel, print and export. Any other status
    ''' only receives the prompts; disabled buttons stay visible unless display:none is added.
    ''' </summary>
    Sub DisableButton(ByVal docData As DocumentBatch_Data)

        ' Each confirm returns false when the user declines, which stops the postback. The message
        ' text goes between single quotes exactly as read from the language file.
        btnSave.Attributes("onclick") = "if (! confirm('" & msgSave & "')) return false;"
        btnAppove.Attributes("onclick") = "if (! confirm('" & msgApprove & "')) return false;"
        btnCancelDocment.Attributes("onclick") = "if (! confirm('" & msgCancel & "')) return false;"
        btnDelete.Attributes("onclick") = "if (! confirm('" & msgDelete & "')) return false;"

        Select Case docData.BatchStatus

            Case 0

                btnCreateDocument.Disabled = True
                btnSearchRequestDocument.Disabled = True
                btnSeachDocument.Disabled = True
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True
                btnExprotToExcel.Disabled = True
                ddlPrint.Enabled = False

                btnCreateDocument.Style.Add("display", "none")
                btnSeachDocument.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnSearchRequestDocument.Style.Add("display", "none")
                saveallmaterial.Style.Add("display", "none")
            ' With no batch, creation depends on StaffCanPODocument, and the date dropdowns and
            ' note are locked because there is nothing to edit.
            Case -1
                If objInv.StaffCanPODocument Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If
                btnSearchRequestDocument.Disabled = True
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True
                btnDelete.Disabled = True
                RdoDocs_DdlDay.Enabled = False
                RdoDocs_DdlMonth.Enabled = False
                RdoDocs_DdlYear.Enabled = False
                RdoDues_DdlDay.Enabled = False
                RdoDues_DdlMonth.Enabled = False
                RdoDues_DdlYear.Enabled = False
                txtNote.ReadOnly = True
                ddlPrint.Enabled = False

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")
                btnSearchRequestDocument.Style.Add("display", "none")
                saveallmaterial.Style.Add("display", "none")
            ' Only this state enables the request-document search and delete, matching the
            ' editable inputs ShowReport renders for status 1. Approve and cancel follow the staff
            ' permissions, and create is hidden even though it is enabled.
            Case 1
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSearchRequestDocument.Disabled = False
                btnSave.Disabled = False
                If objInv.StaffCanApproveDocument Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If
                If objInv.StaffCanCancelDocument Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If
                btnPrint.Disabled = False
                btnExprotToExcel.Disabled = False
                btnDelete.Disabled = False
                btnCreateDocument.Style.Add("display", "none")
            ' Finished states hide save, approve and request search and leave cancel, print and
            ' export available. ddlPrint is explicitly enabled here because case 0 and case -1
            ' disable it.
            Case 2, 3, 4, 99
                btnCreateDocument.Disabled = False
                btnSearchRequestDocument.Disabled = True
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = False
                btnExprotToExcel.Disabled = False
                btnDelete.Disabled = True
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnSearchRequestDocument.Style.Add("display", "none")
                saveallmaterial.Style.Add("display", "none")
                ddlPrint.Enabled = True
        End Select
    End Sub


    ''' <summary>
    ''' Sends the four parallel arrays from action 8 to Batch_UpdateMaterialAmountInMatrix together
    ''' with the prepared matrix. The module receives them in the order material, unit, shop,
    ''' amount, which differs from this method's parameter order. A failure or exception is logged
    ''' to SaveAllMaterials and returns False.
    ''' </summary>
    Function UpdateAmountOfMaterialInBatch(ByVal docData As RequestAndPrepareBatch_Data, ByVal shopId() As Integer, ByVal materialId() As Integer, ByVal materialUnitId() As Integer, ByVal newAmount() As Decimal, ByRef resultText As String) As Boolean
        Dim responseStockUse As String = ""
        Dim stockUse As New System.Text.StringBuilder()
        Try
            If Not objInv.Batch_UpdateMaterialAmountInMatrix(materialId, materialUnitId, shopId, newAmount, docData.PrepareMatrixBatchData, resultText) Then
                CLRUtility.Utilitys.WriteErrorLogFile(Server.MapPath("../LogFiles"), "SaveAllMaterials", resultText, "PackingDocument")
                Return False
            End If

            Return True
        Catch ex As Exception
            CLRUtility.Utilitys.WriteErrorLogFile(Server.MapPath("../LogFiles"), "SaveAllMaterials", ex.ToString(), "PackingDocument")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a cycle number to the first column of a block, e.g. cycle 1 gives 0, cycle 3 gives 10
    ''' and cycle 21 gives 100. Values outside 1 to 40 return 0.
    ''' </summary>
    Function SetColIndexStart(ByVal cycleIndex As Integer) As Integer
        Dim ColumnIndex As Integer = 0
        Select Case cycleIndex
            Case 1
                ColumnIndex = 0
            Case 2
                ColumnIndex = 5
            Case 3
                ColumnIndex = 10
            Case 4
                ColumnIndex = 15
            Case 5
                ColumnIndex = 20
            Case 6
                ColumnIndex = 25
            Case 7
                ColumnIndex = 30
            Case 8
                ColumnIndex = 35
            Case 9
                ColumnIndex = 40
            Case 10
                ColumnIndex = 45
            Case 11
                ColumnIndex = 50
            Case 12
                ColumnIndex = 55
            Case 13
                ColumnIndex = 60
            Case 14
                ColumnIndex = 65
            Case 15
                ColumnIndex = 70
            Case 16
                ColumnIndex = 75
            Case 17
                ColumnIndex = 80
            Case 18
                ColumnIndex = 85
            Case 19
                ColumnIndex = 90
            Case 20
                ColumnIndex = 95
            Case 21
                ColumnIndex = 100
            Case 22
                ColumnIndex = 110
            Case 23
                ColumnIndex = 115
            Case 24
                ColumnIndex = 120
            Case 25
                ColumnIndex = 125
            Case 26
                ColumnIndex = 130
            Case 27
                ColumnIndex = 135
            Case 28
                ColumnIndex = 140
            Case 29
                ColumnIndex = 145
            Case 30
                ColumnIndex = 150
            Case 31
                ColumnIndex = 155
            Case 32
                ColumnIndex = 160
            Case 33
                ColumnIndex = 165
            Case 34
                ColumnIndex = 170
            Case 35
                ColumnIndex = 175
            Case 36
                ColumnIndex = 180
            Case 37
                ColumnIndex = 185
            Case 38
                ColumnIndex = 190
            Case 39
                ColumnIndex = 195
            Case 40
                ColumnIndex = 200
        End Select
        Return ColumnIndex
    End Function

    ''' <summary>
    ''' Last column of the block: cycle n from 1 to 40 gives 5n − 1. For example, cycle 3 gives 14,
    ''' so together with SetColIndexStart(3) the block spans columns 10 to 14. Values outside 1 to
    ''' 40 return 0.
    ''' </summary>
    Function SetColIndexEnd(ByVal cycleIndex As Integer) As Integer
        Dim ColumnIndex As Integer = 0
        Select Case cycleIndex
            Case 1
                ColumnIndex = 4
            Case 2
                ColumnIndex = 9
            Case 3
                ColumnIndex = 14
            Case 4
                ColumnIndex = 19
            Case 5
                ColumnIndex = 24
            Case 6
                ColumnIndex = 29
            Case 7
                ColumnIndex = 34
            Case 8
                ColumnIndex = 39
            Case 9
                ColumnIndex = 44
            Case 10
                ColumnIndex = 49
            Case 11
                ColumnIndex = 54
            Case 12
                ColumnIndex = 59
            Case 13
                ColumnIndex = 64
            Case 14
                ColumnIndex = 69
            Case 15
                ColumnIndex = 74
            Case 16
                ColumnIndex = 79
            Case 17
                ColumnIndex = 84
            Case 18
                ColumnIndex = 89
            Case 19
                ColumnIndex = 94
            Case 20
                ColumnIndex = 99
            Case 21
                ColumnIndex = 104
            Case 22
                ColumnIndex = 109
            Case 23
                ColumnIndex = 114
            Case 24
                ColumnIndex = 119
            Case 25
                ColumnIndex = 124
            Case 26
                ColumnIndex = 129
            Case 27
                ColumnIndex = 134
            Case 28
                ColumnIndex = 139
            Case 29
                ColumnIndex = 144
            Case 30
                ColumnIndex = 149
            Case 31
                ColumnIndex = 154
            Case 32
                ColumnIndex = 159
            Case 33
                ColumnIndex = 164
            Case 34
                ColumnIndex = 169
            Case 35
                ColumnIndex = 174
            Case 36
                ColumnIndex = 179
            Case 37
                ColumnIndex = 184
            Case 38
                ColumnIndex = 189
            Case 39
                ColumnIndex = 194
            Case 40
                ColumnIndex = 199
        End Select
        Return ColumnIndex
    End Function


    ''' <summary>
    ''' Splits each checkbox value on the dash into two parallel integer arrays, e.g. 21-1 and 22-1
    ''' give {21, 22} and {1, 1}. All of them are then removed from docData in one module call.
    ''' </summary>
    Function RemoveRequestDocumentToBatch(ByVal docData As RequestAndPrepareBatch_Data, ByVal docParam() As String, ByRef resultText As String) As Boolean
        Dim isSuccess As Boolean = True

        Dim DocID() As Integer = New Integer() {}
        Dim DocShopID() As Integer = New Integer() {}
        For i As Integer = 0 To docParam.Length - 1
            Dim docIDStr As String = docParam(i)
            Dim arrDocIDStr() As String = docIDStr.Split("-")
            ReDim Preserve DocID(DocID.Length)
            DocID(DocID.Length - 1) = arrDocIDStr(0)
            ReDim Preserve DocShopID(DocShopID.Length)
            DocShopID(DocShopID.Length - 1) = arrDocIDStr(1)

        Next

        If Not objInv.RequestPrepareBatch_RemoveDocumentDataFromToBatch(DocID, DocShopID, docData, resultText) Then
            isSuccess = False
        Else
            isSuccess = True
        End If


        Return isSuccess
    End Function

    ''' <summary>
    ''' Adds documents two entries at a time, 0 and 1, then 2 and 3, and so on. The first failing
    ''' pair stops the loop and returns False with its message in resultText; pairs already added
    ''' are not undone here. An empty array returns True.
    ''' </summary>
    Function AddRequestDocumentToBatch(ByVal docData As RequestAndPrepareBatch_Data, ByVal docParam() As String, ByRef resultText As String) As Boolean
        Dim isSuccess As Boolean = True

        For i As Integer = 0 To docParam.Length - 1 Step 2
            If Not objInv.RequestPrepareBatch_AddDocumentDataInToBatch(docParam(i), docParam(i + 1), docData, resultText) Then
                isSuccess = False
                Exit For
            Else
                isSuccess = True
            End If
        Next


        Return isSuccess
    End Function

    ''' <summary>
    ''' Returns first and last name joined by two spaces, or an empty string when the lookup fails.
    ''' </summary>
    Function StaffInfo(ByVal staffId As Integer) As String
        Dim infoMsg As String = ""
        Dim staffData As Staff_Data

        Dim showstring As String = ""
        If Staffs.StaffInfo(objDB, objCnn, staffId, staffData, infoMsg) Then
            showstring = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            showstring = ""
        End If
        Return showstring
    End Function
    ''' <summary>
    ''' Creates a batch of the given type for InvId through the module, which fills docData. The new
    ''' IDs are copied into the hidden fields so the caller can redirect to them.
    ''' </summary>
    Function CreateNewDocument(ByVal documentTypeID As Integer, ByRef resultText As String) As Boolean
        If objInv.RequestPrepareBatch_NewDocumentBatch(documentTypeID, InvId, docData, resultText) Then
            hdfDocumentID.Value = docData.RequestBatchData.DocumentBatchID
            hdfDocumentShopID.Value = docData.RequestBatchData.DocumentShopID
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Saves dates and note into the batch already loaded in docData. DueDate is DateTime's default
    ''' when no due date was chosen.
    ''' </summary>
    Function SaveDocument(ByVal inventoryID As Integer, ByVal DocumentDate As Date, ByVal note As String, ByVal DueDate As Date, ByRef resultText As String) As Boolean
        If objInv.RequestPrepareBatch_SaveDocumentBatch(docData, inventoryID, DocumentDate, DueDate, "", note, resultText) Then
            hdfDocumentID.Value = docData.RequestBatchData.DocumentBatchID
            hdfDocumentShopID.Value = docData.RequestBatchData.DocumentShopID
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The hidden fields are refreshed from docData whether cancel succeeds or not, so the
    ''' following render or redirect points at the same batch.
    ''' </summary>
    Function CancelDocment(ByRef docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
        If objInv.RequestPrepareBatch_CancelDocumentBatch(staffID, docData, resultText) Then
            hdfDocumentID.Value = docData.RequestBatchData.DocumentBatchID
            hdfDocumentShopID.Value = docData.RequestBatchData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.RequestBatchData.DocumentBatchID
            hdfDocumentShopID.Value = docData.RequestBatchData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Start and end times are logged to ApproveDocument only when approval succeeds.
    ''' </summary>
    Function ApproveDocument(ByRef docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
        Dim text1 As String = ""
        text1 &= "StartTime : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & vbTab

        If objInv.RequestPrepareBatch_ApproveBatch(staffID, docData.RequestBatchData, docData, resultText) Then

            text1 &= Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & vbTab
            CLRUtility.Utilitys.WriteErrorLogFile(Server.MapPath("../LogFiles"), "ApproveDocument", text1, "PackingDocument")

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the module's verdict on whether stock covers the prepared matrix. dtMaterialInStock
    ''' is passed by reference for the module to fill.
    ''' </summary>
    Function CheckMaterialInSockForTransfer(ByVal docData As POSInventoryPOROModule.RequestAndPrepareBatch_Data, ByRef dtMaterialInStock As List(Of POSInventoryPOROModule.MaterialTransferAndCurrentAmount_Data)) As Boolean
        If objInv.Batch_CheckMaterialInStockEnoughForPrepareDocumentBatch(docData.PrepareMatrixBatchData, dtMaterialInStock) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Asks the module for this staff member's working batch of the page's DocumentTypeID and fills
    ''' the given header; foundDocument reports whether one exists. The hidden fields are set from
    ''' the header in both outcomes.
    ''' </summary>
    Function CheckDocument(ByVal StaffID As Integer, ByRef resultText As String, ByRef foundDocument As Boolean, ByRef docData As DocumentBatch_Data) As Boolean

        If objInv.Batch_SearchWorkingBatchForThisStaff(StaffID, DocumentTypeID, foundDocument, docData, resultText) Then
            hdfDocumentID.Value = docData.DocumentBatchID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentBatchID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Loads a batch and its matrix into docData by ID and shop ID, with an optional old pair given
    ''' as 0, 0 when unused. ShowReport, the export and all batch actions work on docData, so this
    ''' or CreateNewDocument must run first. The hidden fields are set from docData in both
    ''' outcomes.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        LoadTime = LoadTime & "Load Document : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
        If objInv.RequestPrepareBatch_LoadDocumentBatchDetail(DocID, ShopID, oldDocID, oldShopID, docData, resultText) Then
            hdfDocumentID.Value = docData.RequestBatchData.DocumentBatchID
            hdfDocumentShopID.Value = docData.RequestBatchData.DocumentShopID


            LoadTime = LoadTime & vbTab & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

            Return True
        Else
            hdfDocumentID.Value = docData.RequestBatchData.DocumentBatchID
            hdfDocumentShopID.Value = docData.RequestBatchData.DocumentShopID

            LoadTime = LoadTime & vbTab & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            Return False
        End If
    End Function


    ''' <summary>
    ''' Closes the connection that Page_Load opened for this request.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Creates a batch of the page's document type and redirects with Action 1 so the next request
    ''' loads it. On failure the message is shown above the working batch.
    ''' </summary>
    Protected Sub btnCreateDocument_ServerClick(sender As Object, e As EventArgs) Handles btnCreateDocument.ServerClick
        Dim resultText As String = ""



        If CreateNewDocument(DocumentTypeID, resultText) Then
            Response.Redirect("PackingManagement.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
        Else
            msgResponse.Text = resultText
            Dim foundDocument As Boolean = False
            Call CheckDocument(staffID, resultText, foundDocument, docData.RequestBatchData)
            Call DisableButton(docData.RequestBatchData)
            If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
            Else
                Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the document date from the posted dropdowns. An impossible date, such as day 31 in a
    ''' 30-day month, throws and the handler exits without a message or a re-render.
    ''' </summary>
    Protected Sub btnSave_ServerClick(sender As Object, e As EventArgs) Handles btnSave.ServerClick
        Dim DocDate As New DateTime
        Try
            DocDate = New DateTime(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
        Catch ex As Exception
            Exit Sub
        End Try
        Dim docID As Integer = 0
        Dim docShopID As Integer = 0
        Dim resultText As String = ""
        ' With no Action or Action 1, the batch IDs come from the posted hidden fields; otherwise
        ' they come from the query string. The batch is then reloaded so the save applies to
        ' current database data.
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            docID = hdfDocumentID.Value
            docShopID = hdfDocumentShopID.Value
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                docID = Request.QueryString("DocumentID")
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                docShopID = Request.QueryString("DocumentShopID")
            End If
        End If
        If LoadNewDocument(docShopID, docID, 0, 0, resultText) Then
            Dim DueDate As New DateTime
            Try
                ' All three due-date parts must differ from -1 to build a due date; otherwise
                ' DueDate stays at DateTime's default.
                If RdoDues_DdlDay.SelectedValue > -1 And RdoDues_DdlMonth.SelectedValue > -1 And RdoDues_DdlYear.SelectedValue > -1 Then
                    DueDate = New DateTime(RdoDues_DdlYear.SelectedValue, RdoDues_DdlMonth.SelectedValue, RdoDues_DdlDay.SelectedValue)
                End If
            Catch ex As Exception
                Exit Sub
            End Try
            If Not SaveDocument(InvId, DocDate, txtNote.Text, DueDate, resultText) Then
                msgResponse.Text = resultText
                Dim foundDocument As Boolean = False
                Call CheckDocument(staffID, resultText, foundDocument, docData.RequestBatchData)
                Call DisableButton(docData.RequestBatchData)
                Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
            Else
                Response.Redirect("PackingManagement.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)

            End If
        End If



    End Sub

    ''' <summary>
    ''' Uses the same ID rule as save: load the batch, cancel it, then redirect to Action 2. On
    ''' failure the message is shown above the working batch.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(sender As Object, e As EventArgs) Handles btnCancelDocment.ServerClick
        Dim resultText As String = ""

        Dim docID, docShopID As Integer

        docID = 0
        docShopID = 0
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            docID = hdfDocumentID.Value
            docShopID = hdfDocumentShopID.Value
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                docID = Request.QueryString("DocumentID")
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                docShopID = Request.QueryString("DocumentShopID")
            End If
        End If
        If LoadNewDocument(docShopID, docID, 0, 0, resultText) Then
            If Not CancelDocment(docData, resultText) Then
                msgResponse.Text = resultText
                Dim foundDocument As Boolean = False

                Call CheckDocument(staffID, resultText, foundDocument, docData.RequestBatchData)
                Call DisableButton(docData.RequestBatchData)
                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                Else
                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                End If
            Else
                Response.Redirect("PackingManagement.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the search popup with Action 6, carrying the current batch IDs and page context.
    ''' </summary>
    Protected Sub btnSeachDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSeachDocument.ServerClick
        Dim scriptText As String = ""
        scriptText = "window.open('SearchTranferOrRequestDocument.aspx?Action=6&RequestFormID=PackingManagement&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "&selInvID=1','_blank','toolbar=0,titlebar=0,fullscreen=1,scrollbars=1,location=0,statusbar=0,menubar=0,resizable=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", scriptText, True)
    End Sub


    ''' <summary>
    ''' Approves when the module finds enough stock. Otherwise it reads
    ''' AllowTranferWhenNoMaterialInStock from the property table, treating an empty table as 0, and
    ''' registers a popup listing stock for the batch. It approves anyway only when that flag is
    ''' non-zero, and a successful approval redirects to Action 2.
    ''' </summary>
    Protected Sub btnAppove_ServerClick(sender As Object, e As EventArgs) Handles btnAppove.ServerClick


        Dim resultText As String = ""

        Dim docID, docShopID As Integer

        docID = 0
        docShopID = 0
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            docID = hdfDocumentID.Value
            docShopID = hdfDocumentShopID.Value
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                docID = Request.QueryString("DocumentID")
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                docShopID = Request.QueryString("DocumentShopID")
            End If
        End If
        Dim dtMaterialInStock As List(Of MaterialTransferAndCurrentAmount_Data) = New List(Of MaterialTransferAndCurrentAmount_Data)
        If LoadNewDocument(docShopID, docID, 0, 0, resultText) Then
            If CheckMaterialInSockForTransfer(docData, dtMaterialInStock) Then

                If Not ApproveDocument(docData, resultText) Then
                    msgResponse.Text = resultText
                    Dim foundDocument As Boolean = False
                    Call CheckDocument(staffID, resultText, foundDocument, docData.RequestBatchData)
                    Call DisableButton(docData.RequestBatchData)
                    If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                    Else
                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                    End If
                Else
                    Response.Redirect("PackingManagement.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                End If

            Else

                Dim allowTransferWhenNoMaterialInStock As Integer = 0
                Dim dt As DataTable = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)


                If dt.Rows.Count > 0 Then
                    allowTransferWhenNoMaterialInStock = CInt(dt.Rows(0)("AllowTranferWhenNoMaterialInStock"))
                Else
                    allowTransferWhenNoMaterialInStock = 0
                End If

                Dim scriptText As String = ""
                scriptText = "window.open('MaterialInSockForTransfer.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=800,height=600')"
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", scriptText, True)
                If allowTransferWhenNoMaterialInStock <> 0 Then
                    If Not ApproveDocument(docData, resultText) Then
                        msgResponse.Text = resultText
                        Dim foundDocument As Boolean = False
                        Call CheckDocument(staffID, resultText, foundDocument, docData.RequestBatchData)
                        Call DisableButton(docData.RequestBatchData)
                        If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                            Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                        Else
                            Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                        End If
                    Else
                        Response.Redirect("PackingManagement.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                    End If
                End If

            End If

        End If


    End Sub

    ''' <summary>
    ''' Checked rows post their values under the shared name chk, and ASP.NET joins repeated form
    ''' values with commas, e.g. 21-1,22-1. Nothing happens when no box is checked. The batch is
    ''' loaded from the query IDs before removal, and success redirects to Action 2.
    ''' </summary>
    Protected Sub btnDelete_ServerClick(sender As Object, e As EventArgs) Handles btnDelete.ServerClick
        Dim chk As String = ""
        Dim arrchk() As String = New String() {}
        chk = Request.Form("chk")
        If chk <> "" Then
            If chk.IndexOf(",") >= 0 Then
                Dim StrT() As String
                StrT = chk.Split(",")
                For i As Integer = 0 To StrT.Length - 1
                    ReDim Preserve arrchk(arrchk.Length)
                    arrchk(arrchk.Length - 1) = StrT(i)
                Next
            Else
                ReDim Preserve arrchk(arrchk.Length)
                arrchk(arrchk.Length - 1) = chk
            End If
        End If

        Dim resultText As String = ""
        If arrchk.Count > 0 Then
            If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
                If RemoveRequestDocumentToBatch(docData, arrchk, resultText) Then
                    Response.Redirect("PackingManagement.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    Dim foundDocument As Boolean = False
                    Call CheckDocument(staffID, resultText, foundDocument, docData.RequestBatchData)
                    Call DisableButton(docData.RequestBatchData)
                    If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                    Else
                        Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                    End If
                End If
                Call DisableButton(docData.RequestBatchData)
                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                Else
                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                End If
            Else
                msgResponse.Text = resultText
                Dim foundDocument As Boolean = False
                Call CheckDocument(staffID, resultText, foundDocument, docData.RequestBatchData)
                Call DisableButton(docData.RequestBatchData)
                If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                Else
                    Call ShowReport(docData.RequestBatchData, FocusControl.Initail, 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves to the request-document search page with Action 5, carrying the current batch IDs and
    ''' page context.
    ''' </summary>
    Protected Sub btnSearchRequestDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSearchRequestDocument.ServerClick
        Response.Redirect("SearchRequestDocumentForAddInBatch.aspx?Action=5&RequestFormID=PackingManagement&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "&selInvID=1")
    End Sub

    ''' <summary>
    ''' Values match the entries built by OptionPrint. 1 opens the print search with hidden-field
    ''' IDs; 2 and 3 open the report and summary with query-string IDs encoded for URL and
    ''' JavaScript; 4 exports. Resetting to 0 lets the same choice raise the change event again.
    ''' </summary>
    Protected Sub ddlPrint_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlPrint.SelectedIndexChanged
        Dim scriptText As String = ""

        Select Case ddlPrint.SelectedValue
            Case 1
                scriptText = "window.open('SearchTranferOrRequestDocument.aspx?Action=10&RequestFormID=PackingManagement&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "&selInvID=1','_blank','toolbar=0,titlebar=0,scrollbars=1,location=0,statusbar=0,menubar=0,resizable=1,width=980,height=600')"
            Case 2

                scriptText = "window.open('Report/CRReportPrepareDocument.aspx?exAction=1&DocumentID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("DocumentID"))) & "&DocumentShopID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("DocumentShopID"))) & pms_url & "&selInvID=1','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Case 3

                scriptText = "window.open('PackingManagementSummary.aspx?DocumentID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("DocumentID"))) & "&DocumentShopID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("DocumentShopID"))) & pms_url & "&selInvID=1','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Case 4
                ' Uses the same ID rule as the buttons. PrepareDataForExport ends the response, so
                ' for this choice the reset and script below are never sent.
                Dim resultText As String = ""

                Dim docID, docShopID As Integer

                docID = 0
                docShopID = 0
                If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
                    docID = hdfDocumentID.Value
                    docShopID = hdfDocumentShopID.Value
                Else
                    If Not Request.QueryString("DocumentID") Is Nothing Then
                        docID = Request.QueryString("DocumentID")
                    End If
                    If Not Request.QueryString("DocumentShopID") Is Nothing Then
                        docShopID = Request.QueryString("DocumentShopID")
                    End If
                End If
                Dim dtMaterialInStock As List(Of MaterialTransferAndCurrentAmount_Data) = New List(Of MaterialTransferAndCurrentAmount_Data)
                If LoadNewDocument(docShopID, docID, 0, 0, resultText) Then
                    Call PrepareDataForExport(docData.RequestBatchData, FocusControl.Initail, 1)
                End If
        End Select

        ddlPrint.SelectedValue = 0
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", scriptText, True)

    End Sub

    ''' <summary>
    ''' Does the same as print option 4: reloads the batch and streams the matrix as an .xls
    ''' download.
    ''' </summary>
    Protected Sub btnExprotToExcel_ServerClick(sender As Object, e As EventArgs) Handles btnExprotToExcel.ServerClick
        Dim resultText As String = ""

        Dim docID, docShopID As Integer

        docID = 0
        docShopID = 0
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            docID = hdfDocumentID.Value
            docShopID = hdfDocumentShopID.Value
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                docID = Request.QueryString("DocumentID")
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                docShopID = Request.QueryString("DocumentShopID")
            End If
        End If
        Dim dtMaterialInStock As List(Of MaterialTransferAndCurrentAmount_Data) = New List(Of MaterialTransferAndCurrentAmount_Data)
        If LoadNewDocument(docShopID, docID, 0, 0, resultText) Then
            Call PrepareDataForExport(docData.RequestBatchData, FocusControl.Initail, 1)
        End If
    End Sub

    ''' <summary>
    ''' Opens the same print search popup as print option 1, using the hidden-field IDs.
    ''' </summary>
    Protected Sub btnPrint_ServerClick(sender As Object, e As EventArgs) Handles btnPrint.ServerClick

        Dim scriptText As String = ""
        scriptText = "window.open('SearchTranferOrRequestDocument.aspx?Action=10&RequestFormID=PackingManagement&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "&selInvID=1','_blank','toolbar=0,titlebar=0,scrollbars=1,location=0,statusbar=0,menubar=0,resizable=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", scriptText, True)

    End Sub

End Class
