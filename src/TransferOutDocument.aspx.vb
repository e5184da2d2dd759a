Imports System.Data.SqlClient
Imports System.Xml

Imports pRoMiSeLanguage
Imports ClsWebInventory
Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule

Partial Public Class Inventory_TransferOutDocument
    Inherits System.Web.UI.Page
    ''ประกาศตัวแปรกลาง
    Dim objDB As New CDBUtil
    ''' <summary>
    ''' Shared connection for every query on the page. Page_Load replaces this instance with the one
    ''' returned by objDB.EstablishConnection, and Page_Unload closes it at the end of each request,
    ''' so nothing may use it across requests.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Current transfer document for this request. Page_Load creates an empty instance, then
    ''' LoadNewDocument, CheckDocument and CreateNewDocument let objInv fill it, while ShowReport,
    ''' DisableButton and the button handlers read it. Each helper that changes rows reloads it
    ''' first, so it reflects the stored document rather than postback state.
    ''' </summary>
    Dim docData As Document_Data
    Dim xUtilsFunc As New UtilityFunction
    ''' <summary>
    ''' Number formats for the chosen language, filled by FormatParam in Page_Load.
    ''' MaterialQtyFormat is used when amounts are written into the grid and txtAmount, and
    ''' CurrencyFormat for the current stock figure shown beside the material name.
    ''' </summary>
    Dim formatObject As New FormatClass
    ''' <summary>
    ''' Decimal zero kept as a field so it can be formatted with MaterialQtyFormat when a material
    ''' code is not found and txtAmount is reset.
    ''' </summary>
    Dim Zero As Decimal = 0

    ''' <summary>
    ''' Inventory document service built in Page_Load once staff, inventory and language are known.
    ''' Every load, save, approve, cancel and detail change, and every permission check such as
    ''' StaffCanApproveDocument, goes through this instance.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Culture for number formatting. Page_Load swaps it for en-US, so amounts written to the page
    ''' always use a period as the decimal separator, whatever the server's culture.
    ''' </summary>
    Dim InvC As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    ''/////////////////////
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0 '' default
    '' parameter
    Dim langID As Integer = 2 ' default
    ''' <summary>
    ''' These defaults are only placeholders. Page_Load overwrites langID, staffID and staffRoleID
    ''' from the query string, or redirects to logout when a value is missing or not numeric.
    ''' </summary>
    Dim staffID As Integer = 2 ' default
    Dim staffRoleID As Integer = 2 ' default
    ''''''''''''''''''''''''''''''''''''
    ''ภาษา
    Dim ListLangData As New List(Of Language_Data)

    ''' <summary>
    ''' Query string tail appended to every redirect and popup URL, so each following request
    ''' carries the same language, staff, role, document type and inventory values. It begins with
    ''' an ampersand, so it must follow a URL that already has a first parameter after the question
    ''' mark.
    ''' </summary>
    Dim pms_url As String = ""
    ''' <summary>
    ''' Confirmation texts from section 5 of the language file. DisableButton embeds the first four
    ''' in client confirm dialogs, and btnAppove shows msgCheckMaterial when the document has no
    ''' material rows. All of them stay empty if SetLanguage fails before reaching them.
    ''' </summary>
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckMaterial As String = ""

    ''' <summary>
    ''' Document type values used when calling objInv and building the popups; Page_Load replaces
    ''' both from the query string. A RequestDocumentTypeID of 1002 swaps the page title text.
    ''' </summary>
    Dim DocumentTypeID As Integer = 6
    Dim RequestDocumentTypeID As Integer = 17
    ''' <summary>
    ''' Page_Load sets this to 0 when InvenID is 1 and to 1 for any other inventory; it is only
    ''' passed on through pms_url.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Gates document loading on first render and the material search popup. When False, Page_Load
    ''' stops before any document is loaded and btnSearchMaterial opens nothing.
    ''' </summary>
    Dim checkConHQ As Boolean = True

    ''''''''''''''''''''''''''''''''''
    Dim IPServer As String = ""
    Dim DBName As String = ""

    ''' <summary>
    ''' Property settings loaded once per request in Page_Load. btnPrint reads
    ''' PrintDefaultCystalOrPrintOtherCystal from it to pick which report page opens.
    ''' </summary>
    Dim ReceiveSetting As New PropertyValue_Data

    ''' <summary>
    ''' Names the control that triggered a refresh. Initail marks a first render, where ShowReport
    ''' resets edit-row selection; Amount moves focus to ddlUnit and Unit moves it to
    ''' btnSaveMaterial. The values are only compared, never stored.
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
    ''' Authenticates the request, reads and checks the query string parameters, builds objInv and
    ''' the language texts. On first render it fills the dropdowns and loads a document according to
    ''' Action: 1 a newly created document, 2 an existing one, 3 a row being edited, 4 a document
    ''' created from a selected request. Each branch ends in DisableButton then ShowReport, and a
    ''' failed load falls back to the staff's working document through CheckDocument.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If User.Identity.IsAuthenticated = True Then
            ''กรณี response double click
            Call Documents.ClickOnceButton(Me.Page, btnSaveMaterial)
            '' connect database
            objCnn = objDB.EstablishConnection
            ''''''''''''''''''''''''''''''''''''''''
            ''Parameter
            If Not Request.QueryString("LangID") Is Nothing And IsNumeric(Request.QueryString("LangID")) = True Then
                langID = CType(Request.QueryString("LangID"), Integer)
            Else
                ' Every required parameter follows the same pattern: present and numeric, or the
                ' request goes to logout. Response.Redirect with only a URL ends the response, so
                ' later lines do not run for a rejected request.
                Response.Redirect("../logout.aspx")
            End If
            If Not Request.QueryString("StaffID") Is Nothing And IsNumeric(Request.QueryString("StaffID")) = True Then
                staffID = CType(Request.QueryString("StaffID"), Integer)
            Else
                Response.Redirect("../logout.aspx")
            End If
            If Not Request.QueryString("StaffRoleID") Is Nothing And IsNumeric(Request.QueryString("StaffRoleID")) = True Then
                staffRoleID = CType(Request.QueryString("StaffRoleID"), Integer)
            Else
                Response.Redirect("../logout.aspx")
            End If
            ''พนักงานและ role ต้องเป็นของบัญชีที่เข้าสู่ระบบ
            Dim signedInStaff As New Staff_Data
            ' OrElse stops at the first failing test, so the database lookup is skipped when the
            ' name already differs. For example, a user signed in as 15 who requests StaffID=16 is
            ' sent to logout before StaffInfo is called; a matching name with a different role is
            ' also rejected.
            If User.Identity.Name <> staffID.ToString OrElse Staffs.StaffInfo(objDB, objCnn, staffID, signedInStaff, "") = False OrElse signedInStaff.StaffRoleID <> staffRoleID Then
                Response.Redirect("../logout.aspx")
            End If
            ''''''''''''''''''''''''''''''''''''''''
            If Not Request.QueryString("DocumentTypeID") Is Nothing And IsNumeric(Request.QueryString("DocumentTypeID")) = True Then
                ' DocumentTypeID decides which inventories ShopInfo and ToShopInfo list and which
                ' working document CheckDocument searches for.
                DocumentTypeID = CType(Request.QueryString("DocumentTypeID"), Integer)
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Not Request.QueryString("RequestDocumentTypeID") Is Nothing And IsNumeric(Request.QueryString("RequestDocumentTypeID")) = True Then
                RequestDocumentTypeID = CType(Request.QueryString("RequestDocumentTypeID"), Integer)
            Else
                Response.Redirect("../logout.aspx")
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''
            ''Parameter all page
            pms_url = ("&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID"))
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim mgs As String = ""
            Dim ListShop As New List(Of Shop_Data)
            '' set default database
            Call Shops.ClearCurrentStaffAccessDocument(objDB, objCnn, 0, DocumentTypeID)
            ' Both calls run on every request, postbacks included, before any document is loaded,
            ' and both use the connection opened above.
            Call Shops.InventoryDefault(objDB, objCnn, staffRoleID, ListShop, mgs)

            ' InvenID serves as the user's own inventory. It seeds ddlInv's selection in ShopInfo,
            ' is the fallback when ddlInv reports -1 in CreateNewDocument, and is passed to the
            ' objInv constructor below. The value 1 is treated specially here and on first render.
            InvId = CType(Request.QueryString("InvenID"), Integer)
            If Request.QueryString("InvenID") = 1 Then
                headHQOrBranch = 0
            Else
                headHQOrBranch = 1
            End If
            ReceiveSetting = Shops.GetPropertyValue(objDB, objCnn)
            pms_url &= "&headHQOrBranch=" & headHQOrBranch
            '''''''''''''''''''''''''''''''''''''''''''
            docData = New Document_Data
            ' This must come after staffID, InvId and langID are final, because objInv receives
            ' them here. The permission flags read by DisableButton come from this instance.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

            ' SetLanguage runs on every request, postbacks included, because the button handlers
            ' call DisableButton on failure and it needs the confirm messages loaded here.
            Call SetLanguage()

            Call xUtilsFunc.FormatParam(formatObject, langID, objCnn)
            InvC = New System.Globalization.CultureInfo("en-US")

            ' Dropdown contents and the loaded document are built only on the first request. On
            ' postbacks the click handlers reload the document themselves.
            If Me.Page.IsPostBack = False Then
                ''''''''''''''''''''''''''''''''''''''''''
                Call ShowYear(0)
                ' ShowYear(0) lists every year so today's year can be selected. The due-date lists
                ' get -1 selected, which btnSave reads as no due date.
                RdoDocs_DdlYear.SelectedValue = Now.Year
                Call ShowDueYear()
                RdoDues_DdlYear.SelectedValue = -1

                Call ShowMonth(0)
                RdoDocs_DdlMonth.SelectedValue = Now.Month
                Call ShowDueMonth()
                RdoDues_DdlMonth.SelectedValue = -1

                Call ShowDay(0)
                RdoDocs_DdlDay.SelectedValue = Now.Day
                Call ShowDueDay()
                RdoDues_DdlDay.SelectedValue = -1
                ''''''''''''''''''''''''''''''''''''''''''
                If InvId = 1 Then
                    ' Inventory 1 calls ShopInfo with 0, and other inventories pass their own id;
                    ' either way ShopInfo ends by selecting InvId in ddlInv.
                    Call ShopInfo(0)
                Else
                    Call ShopInfo(InvId) ''ปกติ
                End If
                '' department
                Call getDepatment()
                ' ToShopInfo reads ddlInv.SelectedValue, so the source inventory must be selected
                ' before the destination list is built.
                ddlInv.SelectedValue = InvId
                Call ToShopInfo(0, InvId)
                ''''''''''''''''''''''''''''''''''''''''
                If checkConHQ = True Then
                    'เรียกข้อมูลเอกสารมาแสดง
                    If Not Request.QueryString("Action") Is Nothing Then
                        If IsNumeric(Request.QueryString("Action")) = True Then
                            ' Action 1 arrives from btnCreateDocument's redirect with the new ids.
                            ' A DocumentID of 0 or less means nothing was created, so the staff's
                            ' working document is looked up instead.
                            If Request.QueryString("Action") = 1 Then
                                ''call and new doc
                                If Request.QueryString("DocumentID") > 0 Then
                                    ' On a failed load the message is dropped here, unlike Action
                                    ' 2 and 3, which show it. CheckDocument then supplies whatever
                                    ' working document the staff member has.
                                    If LoadNewDocument(CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentID"), Integer), CType(Request.QueryString("OldDocumentShopID"), Integer), CType(Request.QueryString("OldDocumentID"), Integer), mgs) = True Then
                                        Call DisableButton(docData)
                                        Call ShowReport(docData, FocusControl.Initail)
                                    Else
                                        '' found document can edit (In case of Admin Edit To Wait,Cancel)
                                        Dim foundCanEdit As Boolean = False
                                        ' CheckDocument cancels a draft it finds, so an abandoned
                                        ' new document does not survive this path.
                                        Call CheckDocument(staffID, mgs, foundCanEdit, docData)
                                        Call DisableButton(docData)
                                        Call ShowReport(docData, FocusControl.Initail)
                                    End If
                                Else
                                    '' found working document
                                    Dim foundWorking As Boolean = False
                                    Call CheckDocument(staffID, mgs, foundWorking, docData)
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                End If
                            ElseIf Request.QueryString("Action") = 2 Then
                                ''call and load doc
                                If LoadNewDocument(CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentID"), Integer), CType(Request.QueryString("OldDocumentShopID"), Integer), CType(Request.QueryString("OldDocumentID"), Integer), mgs) = True Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                    ' With ModeEdit nothing gets focus. Without it, the cursor
                                    ' goes to the material code box, ready for the next entry.
                                    If Not Request.QueryString("ModeEdit") Is Nothing Then
                                    Else
                                        txtCode.Focus()
                                    End If
                                Else
                                    msgResponse.Text = mgs
                                    '' found document can edit (In case of Admin Edit To Wait,Cancel)
                                    Dim foundCanEdit As Boolean = False
                                    Call CheckDocument(staffID, mgs, foundCanEdit, docData)
                                    Call DisableButton(docData)

                                    Call ShowReport(docData, FocusControl.Initail)
                                End If

                            ElseIf Request.QueryString("Action") = 3 Then
                                ''edit material
                                If Not Request.QueryString("ModeEdit") Is Nothing Then
                                    ''call and load doc
                                    If LoadNewDocument(CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentID"), Integer), 0, 0, mgs) = True Then
                                        ' Action 3 passes 0 for the old ids, because only the
                                        ' current document is needed while one row is edited.
                                        ' ShowReport then reads DocDetailID from the query string
                                        ' to pick that row.
                                        Call DisableButton(docData)
                                        Call ShowReport(docData, FocusControl.Initail)
                                    Else
                                        msgResponse.Text = mgs
                                        '' found document can edit (In case of Admin Edit To Wait,Cancel)
                                        Dim foundCanEdit As Boolean = False
                                        Call CheckDocument(staffID, mgs, foundCanEdit, docData)
                                        Call DisableButton(docData)

                                        Call ShowReport(docData, FocusControl.Initail)
                                    End If
                                End If
                            ElseIf Request.QueryString("Action") = 4 Then
                                ''selDoc
                                If CreateNewDocument(CType(Request.QueryString("DocumentID"), Integer), CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentStatus"), Integer), CType(Request.QueryString("RefDocumentShopID"), Integer), mgs) = True Then
                                    ' Creating from a request document ends in a redirect to
                                    ' Action 2 with the new ids, so a browser refresh reloads the
                                    ' document instead of creating it again.
                                    Call Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                Else
                                    msgResponse.Text = mgs
                                    '' found document can edit (In case of Admin Edit To Wait,Cancel)
                                    Dim foundCanEdit As Boolean = False
                                    Call CheckDocument(staffID, mgs, foundCanEdit, docData)
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                End If
                            End If
                        End If
                        ''''''''''''''''''''''''''''''''''''''''
                    Else
                        '' found working document
                        Dim foundWorking As Boolean = False
                        Call CheckDocument(staffID, mgs, foundWorking, docData)
                        Call DisableButton(docData)
                        Call ShowReport(docData, FocusControl.Initail)
                    End If
                Else
                    Exit Sub
                End If


            End If
            '' ถ้าเป็นเอกสารโอนเบเกอรี
            If RequestDocumentTypeID = 1002 Then
                ' This replaces the title text set by SetLanguage. It sits outside the
                ' first-render block, so it applies on postbacks too.
                lt.Text = "เอกสารโอนเบเกอรี"
            End If
        Else
            Response.Redirect("../logout.aspx")
        End If
    End Sub

#Region "Procedure"

    ''' <summary>
    ''' Pulls texts for screen 10004 from Resources\Language02.xml in four sections: buttons,
    ''' labels, headers and messages. Each list is read by fixed position, so reordering entries in
    ''' the file changes which control gets which text. Any exception, such as a list shorter than
    ''' an index, is swallowed and stops the remaining assignments, leaving those controls with
    ''' their markup text.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim xmlfile As String
            Dim iTotalMenu As Integer = 0
            ''ภาษา
            xmlfile = "Language02.xml"
            Dim resPath As String = Request.PhysicalApplicationPath
            resPath &= "\Resources\"
            resPath &= xmlfile
            ' The arguments are screen 10004, section 1, -1 and the current language; the later
            ' calls change only the section number.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 1, -1, langID, resPath)
            btnCreateDocument.InnerText = ListLangData(0).Lang
            btnSeachDocument.InnerText = ListLangData(1).Lang
            btnSave.InnerText = ListLangData(2).Lang
            btnAppove.InnerText = ListLangData(3).Lang
            btnCancelDocment.InnerText = ListLangData(4).Lang
            btnPrint.InnerText = ListLangData(5).Lang
            btnSaveMaterial.InnerText = ListLangData(6).Lang
            btnCancelMaterial.InnerText = ListLangData(7).Lang
            btnDelete.InnerText = ListLangData(8).Lang
            btnSearchRequestDocument.InnerText = ListLangData(9).Lang
            btnCreateDocumentfromTemplate.InnerText = ListLangData(10).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 2, -1, langID, resPath)
            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            lb8.Text = ListLangData(7).Lang
            ' Positions 8 to 10 of section 2 are skipped; after the eight labels only positions 11
            ' and 12 are used.
            lt.Text = ListLangData(11).Lang
            lbDept.Text = ListLangData(12).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 3, -1, langID, resPath)
            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang
            lh3.Text = ListLangData(2).Lang
            lh4.Text = ListLangData(3).Lang


            ''''
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 5, -1, langID, resPath)
            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang

            ' Position 4 of section 5 is not read here.
            msgCheckMaterial = ListLangData(5).Lang
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Renders the whole screen state from objDocData: status label, inventory and date selections,
    ''' department, note, detail rows as HTML strings and the staff footer. When a row is being
    ''' edited or a material came back from the search popup, it also fills the entry controls.
    ''' actionBy decides edit-row selection on initial renders and where focus lands afterward.
    ''' </summary>
    Sub ShowReport(ByVal objDocData As Document_Data, ByVal actionBy As FocusControl)
        Dim strStatus As String = ""
        Dim materialName As String = ""
        Dim materialCode As String = ""
        Dim materialUseName As String = ""
        Dim qty As Decimal

        Dim cRowIndex As Integer = 0 'print class for row
        Dim check As Integer = 0
        Dim msg As String = ""
        Dim strStyleColor As String = ""
        Dim strText As String = ""

        Dim foundEditMaterial As Boolean = False
        Dim indexEditRow As Integer = 0
        Dim editMaterialCode As String = ""
        Dim editMaterialUnitID As Integer = 0
        Dim editAmount As Decimal = 0
        ''''''''''''''''''''''''''''''''''''''
        ''แสดงสถานะ Document
        If objDocData.DocumentStatus = -1 Then
            lbDocumentStatus.Text = "-"
        Else
            Dim ListStatus As List(Of ListItem_Data) = Documents.Status(langID)
            If ListStatus.Count > 0 Then
                For i As Integer = 0 To ListStatus.Count - 1
                    If ListStatus(i).Value = objDocData.DocumentStatus Then
                        lbDocumentStatus.Text = ListStatus(i).Text
                        Exit For
                    End If
                Next
            End If
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''
        If objDocData.DocumentStatus > 0 Then
            Call ShopInfo(objDocData.DocumentShopID)
            Call ShowYear(objDocData.DocumentDate.Year)
            Call ShowMonth(objDocData.DocumentDate.Month)
            Call ShowDay(objDocData.DocumentDate.Day)
            ' Both lists must have items before a value is selected. And evaluates both counts.
            If ddlInv.Items.Count > 0 And ddlToInv.Items.Count > 0 Then
                ddlInv.SelectedValue = objDocData.DocumentInventoryID
                ddlToInv.SelectedValue = objDocData.DocumentToInventoryID
            End If
        Else
            If ddlInv.Items.Count > 0 And ddlToInv.Items.Count > 0 Then
                ddlInv.SelectedValue = objDocData.DocumentInventoryID
                ddlToInv.SelectedValue = objDocData.DocumentToInventoryID
            End If
        End If
        ''''''''''''''''''''''''''''''''''''''''''''
        lbDocumentName.Text = objDocData.DocumentTypeName
        lbDocumentNumber.Text = objDocData.DocumentNumber
        ' A Date equal to Nothing is the default date value, meaning no date was stored, so
        ' today's values are selected instead.
        If objDocData.DocumentDate = Nothing Then
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = objDocData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = objDocData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = objDocData.DocumentDate.Year
        End If
        ''department
        ddlDepatment.SelectedValue = objDocData.InvoiceRef ''set value
        txtNote.Text = objDocData.DocumentNote
        '''
        If objDocData.DueDate = Nothing Then
            RdoDues_DdlDay.SelectedValue = -1
            RdoDues_DdlMonth.SelectedValue = -1
            RdoDues_DdlYear.SelectedValue = -1
        Else
            RdoDues_DdlDay.SelectedValue = objDocData.DueDate.Day
            RdoDues_DdlMonth.SelectedValue = objDocData.DueDate.Month
            RdoDues_DdlYear.SelectedValue = objDocData.DueDate.Year
        End If

        ' While a row is edited (Action 3), delete is hidden and cancel-material is shown. Every
        ' other Action, including 1 and 4, shows save and delete. With no Action at all, the
        ' buttons keep their markup visibility.
        If Not Request.QueryString("Action") Is Nothing Then
            If Request.QueryString("Action") = 2 Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            ElseIf Request.QueryString("Action") = 3 Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = False
                btnCancelMaterial.Visible = True
            Else
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            End If
        End If
        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"
        ' Rows before the edited row go into cStringTR1 and rows after it into cStringTR2. The
        ' edited row itself is not written; its values go to the entry controls instead. With no
        ' edited row, every row lands in cStringTR1.
        Dim cStringTR1 As New System.Text.StringBuilder
        Dim cStringTR2 As New System.Text.StringBuilder
        Dim cStringTFT As New System.Text.StringBuilder

        ' With no rows there is nothing to delete, so the delete button is disabled.
        If objDocData.DocDetailList.Count > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If

        If objDocData.DocDetailList.Count > 0 Then
            ' indexEditRow picks the row to edit by DocDetailID. When a material was just picked
            ' from search (selMaterial) on an initial render, it is -1 so no row is held out. With
            ' ModeEdit it comes from DocDetailID in the query string; otherwise it stays 0.
            If Not Request.QueryString("selMaterial") Is Nothing Then
                Select Case actionBy
                    Case FocusControl.Initail
                        indexEditRow = -1
                    Case Else
                        If Not Request.QueryString("ModeEdit") Is Nothing Then
                            indexEditRow = CType(Request.QueryString("DocDetailID"), Integer)
                        End If
                End Select
            Else
                If Not Request.QueryString("ModeEdit") Is Nothing Then
                    indexEditRow = CType(Request.QueryString("DocDetailID"), Integer)
                End If
            End If
            For i As Integer = 0 To objDocData.DocDetailList.Count - 1
                ' This compares against DocDetailID, not the list position; the position i is kept
                ' separately in hdfIndexList.
                If indexEditRow = objDocData.DocDetailList(i).DocDetailID Then

                    foundEditMaterial = True

                    '' MaterialCode 
                    editMaterialCode = objDocData.DocDetailList(i).MaterialCode
                    editMaterialUnitID = objDocData.DocDetailList(i).UnitID
                    editAmount = objDocData.DocDetailList(i).Amount

                    check = -1
                    ' hdfIndexList holds the list position, which btnSaveMaterial passes as
                    ' indexList to UpdateMaterialInDocDetial. For example, editing the third row
                    ' stores 2.
                    hdfIndexList.Value = i
                Else
                    If objDocData.DocumentStatus = 1 Then
                    End If
                    ' check becomes -1 once the edited row has been passed, which switches all
                    ' later rows to cStringTR2.
                    If check > -1 Then
                        ''คนละรายการ แสงแบบปกติ
                        If cRowIndex = 0 Then
                            cStringTR1.Append("<tr class=""row1""" & strStyleColor & ">")
                            cRowIndex = 1
                        Else
                            cStringTR1.Append("<tr class=""row0""" & strStyleColor & ">")
                            cRowIndex = 0
                        End If
                        ' The number shown is the list position plus one, so the edited row's
                        ' number is missing from the table.
                        cStringTR1.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")
                        ' Every row check box is named chk and carries its DocDetailID as value.
                        ' btnDelete reads the checked values from Request.Form("chk") as one
                        ' comma-separated string.
                        cStringTR1.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & objDocData.DocDetailList(i).DocDetailID & """></td>")
                        If objDocData.DocumentStatus = 1 Then
                            ' Only documents in status 1 (wait) get an edit link on the code. The
                            ' link reloads the page with Action 3, ModeEdit and the row's
                            ' DocDetailID.
                            cStringTR1.Append("<td style=""text-align:left;""><a href=""TransferOutDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & objDocData.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & objDocData.DocDetailList(i).MaterialCode & "</a></td>")
                        Else
                            cStringTR1.Append("<td style=""text-align:left;"">" & objDocData.DocDetailList(i).MaterialCode & "</td>")
                        End If
                        cStringTR1.Append(" <td style=""text-align:left;"">" & objDocData.DocDetailList(i).MaterialName & "</td>")
                        ' Amounts use MaterialQtyFormat with InvC, so the decimal separator is a
                        ' period.
                        cStringTR1.Append("<td style=""text-align:center;"">" & objDocData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        cStringTR1.Append("<td style=""text-align:left;"">" & objDocData.DocDetailList(i).UnitName & "</td>")
                        cStringTR1.Append("<td></td>")
                        cStringTR1.Append("</tr>")
                    Else
                        '' แถวที่คลิ๊ก Edit
                        If cRowIndex = 0 Then
                            cStringTR2.Append("<tr class=""row1""" & strStyleColor & ">")
                            cRowIndex = 1
                        Else
                            cStringTR2.Append("<tr class=""row0""" & strStyleColor & ">")
                            cRowIndex = 0
                        End If
                        ' The cells are the same as in the branch above, but written into
                        ' cStringTR2 so they follow the edited row.
                        cStringTR2.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")
                        cStringTR2.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & objDocData.DocDetailList(i).DocDetailID & """></td>")
                        If objDocData.DocumentStatus = 1 Then
                            cStringTR2.Append("<td style=""text-align:left;""><a href=""TransferOutDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & objDocData.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & objDocData.DocDetailList(i).MaterialCode & "</a></td>")
                        Else
                            cStringTR2.Append("<td style=""text-align:left;"">" & objDocData.DocDetailList(i).MaterialCode & "</td>")
                        End If
                        cStringTR2.Append(" <td style=""text-align:left;"">" & objDocData.DocDetailList(i).MaterialName & "</td>")
                        cStringTR2.Append("<td style=""text-align:center;"">" & objDocData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        cStringTR2.Append("<td style=""text-align:left;"">" & objDocData.DocDetailList(i).UnitName & "</td>")
                        cStringTR2.Append("<td></td>")
                        cStringTR2.Append("</tr>")

                    End If
                End If
            Next
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''
        cStringTFT.Append("<tfoot>")
        cStringTFT.Append("<tr style=""height:25px;"">")
        cStringTFT.Append("<td colspan=""7"">")
        cStringTFT.Append("<div class=""pagination"">")
        ' The footer lists creator, updater, approver and canceller only for IDs above 0.
        ' StaffInfo returns an empty name when the lookup fails, which leaves an empty span after
        ' the label.
        If objDocData.InsertStaffID > 0 Then
            cStringTFT.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(objDocData.InsertStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.UpdateStaffID > 0 Then
            cStringTFT.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(objDocData.UpdateStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.ApproveDocStaffID > 0 Then
            cStringTFT.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(objDocData.ApproveDocStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.CancelStaffID > 0 Then
            cStringTFT.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(objDocData.CancelStaffID) & "</span> &nbsp;&nbsp;")
        End If

        cStringTFT.Append("</div>")
        cStringTFT.Append("</td>")
        cStringTFT.Append("</tr>")
        cStringTFT.Append("</tfoot>")

        ' This uses the page-level docData: the entry row trEdit stays hidden unless that document
        ' is in status 1 (wait).
        If Not docData.DocumentStatus = 1 Then
            trEdit.Style.Add("display", "none")
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        tr1.Text = cStringTR1.ToString
        tr2.Text = cStringTR2.ToString
        ft.Text = cStringTFT.ToString
        ''''''''''''''''''''''''''''''''''''''''''''
        If foundEditMaterial = True Then
            Dim dt As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(docData, editMaterialCode, msg)
            If dt.Count > 0 Then
                btnSaveMaterial.Disabled = False ''foundMaterial
                txtCode.Text = editMaterialCode
                txtAmount.Text = editAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = dt(0).MaterialName
                lbMaterialName.ForeColor = Drawing.Color.Black
                UnitName(docData, FocusControl.Price, indexEditRow, dt(0).MaterialID, editMaterialUnitID, CType(Request.QueryString("DocumentShopID"), Integer))
            End If
            ' Focus follows the control that triggered the refresh; Action 2 and 3 both send it to
            ' btnSaveMaterial.
            Select Case actionBy
                Case FocusControl.Amount
                    ddlUnit.Focus()
                Case FocusControl.Unit
                    If Not Request.QueryString("Action") Is Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If
            End Select
        Else
            ' A material chosen in the search popup comes back as selMaterial with MaterialCode.
            ' On initial render it fills the entry controls with the default AddAmount and the
            ' material's default unit, since UnitName gets -1 as unit.
            If Not Request.QueryString("selMaterial") Is Nothing And actionBy = FocusControl.Initail Then
                Dim dt As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(docData, Request.QueryString("MaterialCode"), msg)
                If dt.Count > 0 Then
                    btnSaveMaterial.Disabled = False ''foundMaterial
                    '''
                    txtCode.Text = Request.QueryString("MaterialCode")
                    lbMaterialName.Text = dt(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black ''foundMaterial
                    txtAmount.Text = dt(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)

                    UnitName(docData, FocusControl.Code, indexEditRow, dt(0).MaterialID, -1, CType(Request.QueryString("DocumentShopID"), Integer))
                    If IsNumeric(txtAmount.Text) = True Then
                        qty = CType(txtAmount.Text, Decimal)
                    End If
                Else
                    ' An unknown code disables saving, shows No Data in red, zeroes the amount and
                    ' resets the unit list with material 0.
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red ''noFoundMaterial
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    UnitName(docData, FocusControl.Code, -1, 0, -1, CType(Request.QueryString("DocumentShopID"), Integer))
                End If
            Else
                Select Case actionBy
                    Case FocusControl.Amount
                        ddlUnit.Focus()
                    Case FocusControl.Unit
                        If Not Request.QueryString("Action") Is Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                End Select
            End If
        End If
    End Sub
#Region "Dropdowlist"
    ''' <summary>
    ''' selYear 0 lists every year from DropDownListDate.Year(langID, 3). Any other value lists only
    ''' the matching year, so the dropdown holds one entry the user cannot change; a year not in the
    ''' source list leaves it empty.
    ''' </summary>
    Sub ShowYear(ByVal selYear As Integer)
        RdoDocs_DdlYear.Items.Clear()
        Dim ListYear As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)
        If ListYear.Count > 0 Then
            Dim itm As ListItem
            If selYear = 0 Then
                For i As Integer = 0 To ListYear.Count - 1
                    itm = New ListItem
                    itm.Text = ListYear(i).Text
                    itm.Value = ListYear(i).Value

                    RdoDocs_DdlYear.Items.Add(itm)
                Next
            Else
                For i As Integer = 0 To ListYear.Count - 1
                    ' Exit For keeps at most one entry, even if the source repeats a value.
                    If selYear = ListYear(i).Value Then
                        itm = New ListItem
                        itm.Text = ListYear(i).Text
                        itm.Value = ListYear(i).Value

                        RdoDocs_DdlYear.Items.Add(itm)
                        Exit For
                    End If
                Next
            End If

        End If
    End Sub
    ''' <summary>
    ''' The due-date lists always hold every entry, because the due date stays editable; Page_Load
    ''' then selects -1 among them.
    ''' </summary>
    Sub ShowDueYear()
        RdoDues_DdlYear.Items.Clear()
        Dim ListYear As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)
        If ListYear.Count > 0 Then

            For i As Integer = 0 To ListYear.Count - 1
                Dim itm As New ListItem
                itm.Text = ListYear(i).Text
                itm.Value = ListYear(i).Value

                RdoDues_DdlYear.Items.Add(itm)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as ShowYear, for months: 0 lists all of them and any other value keeps only the
    ''' match.
    ''' </summary>
    Sub ShowMonth(ByVal selMonth As Integer)
        RdoDocs_DdlMonth.Items.Clear()
        Dim ListMonth As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        If ListMonth.Count > 0 Then
            Dim itm As ListItem
            If selMonth = 0 Then
                For i As Integer = 0 To ListMonth.Count - 1
                    itm = New ListItem
                    itm.Text = ListMonth(i).Text
                    itm.Value = ListMonth(i).Value

                    RdoDocs_DdlMonth.Items.Add(itm)
                Next
            Else
                For i As Integer = 0 To ListMonth.Count - 1
                    If selMonth = ListMonth(i).Value Then
                        itm = New ListItem
                        itm.Text = ListMonth(i).Text
                        itm.Value = ListMonth(i).Value

                        RdoDocs_DdlMonth.Items.Add(itm)
                        Exit For
                    End If
                Next
            End If

        End If
    End Sub
    Sub ShowDueMonth()
        RdoDues_DdlMonth.Items.Clear()
        Dim ListMonth As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        If ListMonth.Count > 0 Then

            For i As Integer = 0 To ListMonth.Count - 1
                Dim itm As New ListItem
                itm.Text = ListMonth(i).Text
                itm.Value = ListMonth(i).Value

                RdoDues_DdlMonth.Items.Add(itm)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for days; ShowReport calls it with the stored day of a saved document.
    ''' </summary>
    Sub ShowDay(ByVal selDay As Integer)
        RdoDocs_DdlDay.Items.Clear()
        Dim ListDay As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        If ListDay.Count > 0 Then
            Dim itm As ListItem
            If selDay = 0 Then
                For i As Integer = 0 To ListDay.Count - 1
                    itm = New ListItem
                    itm.Text = ListDay(i).Text
                    itm.Value = ListDay(i).Value

                    RdoDocs_DdlDay.Items.Add(itm)
                Next
            Else
                For i As Integer = 0 To ListDay.Count - 1
                    If selDay = ListDay(i).Value Then
                        itm = New ListItem
                        itm.Text = ListDay(i).Text
                        itm.Value = ListDay(i).Value

                        RdoDocs_DdlDay.Items.Add(itm)
                        Exit For
                    End If
                Next
            End If

        End If
    End Sub
    ''' <summary>
    ''' Fills the due-day list, then also refills ddlInv, using document type 39 for the inventory
    ''' names or the inventory view for InvId and the role when none come back. In Page_Load,
    ''' ShopInfo runs after this and clears ddlInv again, so on first render these entries are
    ''' replaced.
    ''' </summary>
    Sub ShowDueDay()
        RdoDues_DdlDay.Items.Clear()
        Dim ListDay As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        If ListDay.Count > 0 Then
            Dim itm As ListItem
            For i As Integer = 0 To ListDay.Count - 1
                itm = New ListItem
                itm.Text = ListDay(i).Text
                itm.Value = ListDay(i).Value

                RdoDues_DdlDay.Items.Add(itm)
            Next
        End If

        Dim ShopList As New List(Of Shop_Data)
        Dim ListInv As New List(Of ListInventory_Data) '' new store
        Dim mgs As String = ""

        ''''''''''''''''''''' New Store

        objInv.ListInventoryName(staffRoleID, 39, ListInv, mgs)
        If ListInv.Count > 0 Then
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To ListInv.Count - 1
                    ' Insert at position i keeps the service's order. The value is then set on the
                    ' item just inserted, because Insert with a string creates an item whose value
                    ' equals its text.
                    ddlInv.Items.Insert(i, ListInv(i).InventoryName)
                    ddlInv.Items(i).Value = ListInv(i).InventoryID
                Next
            End If
        Else
            ''''''''''''''

            ShopList = Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To ShopList.Count - 1
                    ddlInv.Items.Insert(i, ShopList(i).ProductLevelName)
                    ddlInv.Items(i).Value = ShopList(i).ProductLevelID
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Fills the department list with non-deleted rows, showing code:name and keeping the code as
    ''' value; ShowReport selects the document's InvoiceRef in it.
    ''' </summary>
    Sub getDepatment()
        Dim sql As String = ""
        Dim dt As New DataTable

        sql = "SELECT departmentcode,CONCAT(departmentcode,':',departmentname) AS NAME FROM department WHERE deleted=0"
        dt = objDB.List(sql, objCnn)
        ddlDepatment.DataTextField = "NAME"
        ddlDepatment.DataValueField = "departmentcode"
        ddlDepatment.DataSource = dt
        ddlDepatment.DataBind()

    End Sub

    ''From Inv.
    Sub ShopInfo(ByVal selShop As Integer)
        Dim ShopList As New List(Of Shop_Data)
        Dim ListInv As New List(Of ListInventory_Data) '' new store
        Dim mgs As String = ""

        ''''''''''''''''''''' New Store

        objInv.ListInventoryName(staffRoleID, DocumentTypeID, ListInv, mgs)
        If ListInv.Count > 0 Then
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To ListInv.Count - 1
                    ddlInv.Items.Insert(i, ListInv(i).InventoryName)
                    ddlInv.Items(i).Value = ListInv(i).InventoryID
                Next
            End If
        Else
            ''''''''''''''

            ShopList = Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                ' The fallback list uses ProductLevelName as text and ProductLevelID as value.
                For i As Integer = 0 To ShopList.Count - 1
                    ddlInv.Items.Insert(i, ShopList(i).ProductLevelName)
                    ddlInv.Items(i).Value = ShopList(i).ProductLevelID
                Next
            End If
        End If


        If ddlInv.Items.Count > 0 Then
            ' Selecting InvId needs it to be among the listed values; this check only guards the
            ' empty list.
            ddlInv.SelectedValue = InvId
        End If
    End Sub


    ''' <summary>
    ''' Builds the destination list from whatever ddlInv currently has selected, so ddlInv must be
    ''' filled and selected first. Position 0 is a Select: entry with value 0, and the service's
    ''' inventories follow at position i + 1; with two inventories the list ends up with three
    ''' items.
    ''' </summary>
    Sub ToShopInfo(ByVal selShop As Integer, ByVal fromInvID As Integer)
        Dim ShopList As New List(Of Shop_Data)
        Dim ListInv As New List(Of ListInventory_Data) '' new store
        Dim mgs As String = ""

        ''''''''''''''''''''' New Store

        objInv.ListInventoryViewForSelectInventory(ddlInv.SelectedValue, DocumentTypeID, ListInv, mgs)
        ddlToInv.Items.Clear()
        ddlToInv.Items.Insert(0, "Select:")
        ddlToInv.Items(0).Value = 0
        For i As Integer = 0 To ListInv.Count - 1
            ddlToInv.Items.Insert(i + 1, ListInv(i).InventoryName)
            ddlToInv.Items(i + 1).Value = ListInv(i).InventoryID
        Next


    End Sub
#End Region
    ''' <summary>
    ''' Sets the client confirm prompts, then enables, disables or hides buttons and inputs by
    ''' document status: 0 draft, -1 no document, 1 waiting, and 2, 3, 4 or 99 for approved,
    ''' completed or cancelled states. A status outside these keeps the markup defaults. Approve and
    ''' cancel also depend on the objInv permission flags.
    ''' </summary>
    Sub DisableButton(ByVal docData As Document_Data)
        ' The message text is placed inside a single-quoted JavaScript string. Returning false
        ' from the onclick stops the postback when the user declines.
        btnSave.Attributes("onclick") = "if (! confirm('" & msgSave & "')) return false;"
        btnAppove.Attributes("onclick") = "if (! confirm('" & msgApprove & "')) return false;"
        btnCancelDocment.Attributes("onclick") = "if (! confirm('" & msgCancel & "')) return false;"
        btnDelete.Attributes("onclick") = "if (! confirm('" & msgDelete & "')) return false;"

        Select Case docData.DocumentStatus
            ' A draft can only be saved or cancelled. Create, search, approve and print are
            ' disabled and, apart from the request search, also hidden.
            Case 0 ''draft(new record)
                btnCreateDocument.Disabled = True
                btnSearchRequestDocument.Disabled = True
                btnSeachDocument.Disabled = True
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True

                btnCreateDocument.Style.Add("display", "none")
                btnSeachDocument.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")
                ddlDepatment.Enabled = True
            ' With no document, only creating (when StaffCanPODocument allows it) and searching
            ' are possible. ShopInfo restores ddlInv to InvId, and every header input is locked
            ' until a document exists.
            Case -1 ''norecord
                If objInv.StaffCanPODocument = True Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If
                btnSearchRequestDocument.Disabled = False

                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True  ''ปิดการใช้งาน copy 1/03/2011(ควรกดได้เมื่อเอกสารเป็น approve แล้ว) 
                btnPrint.Disabled = True

                ''''''''''''''''''''''''
                Call ShopInfo(InvId)
                ddlInv.Enabled = False

                ddlToInv.Enabled = False
                '''''' 
                RdoDocs_DdlDay.Enabled = False
                RdoDocs_DdlMonth.Enabled = False
                RdoDocs_DdlYear.Enabled = False
                RdoDues_DdlDay.Enabled = False
                RdoDues_DdlMonth.Enabled = False
                RdoDues_DdlYear.Enabled = False
                txtNote.ReadOnly = True
                ''''''''''''''''''''''''''''''

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none") ''ปิดการใช้งาน copy 1/03/2011(ควรกดได้เมื่อเอกสารเป็น approve แล้ว) 
                btnPrint.Style.Add("display", "none")
                ddlDepatment.Enabled = False
            ' While a document waits, save and print are available, and approve and cancel follow
            ' StaffCanApproveDocument and StaffCanCancelDocument. The source inventory is fixed.
            Case 1 ''wait
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSearchRequestDocument.Disabled = False
                btnSave.Disabled = False
                If objInv.StaffCanApproveDocument = True Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If
                If objInv.StaffCanCancelDocument = True Then ''สิทธิ์ผู้ใช้สามารถยกเลิกได้
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If
                btnPrint.Disabled = False
                btnPrint.Style.Add("display", "")
                ddlInv.Enabled = False
                ddlDepatment.Enabled = True
            ' Finished documents are read-only: save and approve are hidden. Cancel is enabled
            ' just below, then decided again by StaffCanCancelDocument.
            Case 2, 3, 4, 99 ''approve''complete''cancel
                btnCreateDocument.Disabled = False
                btnSearchRequestDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = False

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                If objInv.StaffCanCancelDocument = True Then ''สิทธิ์ผู้ใช้สามารถยกเลิกได้
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If
                ddlDepatment.Enabled = False
                ddlInv.Enabled = False
        End Select
    End Sub
    ''' <summary>
    ''' Fills ddlUnit with the units available for materialID and selects selUnitID when it is above
    ''' -1, or the material's default unit otherwise. It appends the current stock, converted into
    ''' that unit, to lbMaterialName and stores material, unit and detail row in hidden fields for
    ''' btnSaveMaterial. Callers must set lbMaterialName.Text first, because this appends to it.
    ''' </summary>
    Sub UnitName(ByVal docData As Document_Data, ByVal actionby As FocusControl, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer)
        Dim ListMaterialQty As New List(Of MaterialUnitForDocDetail_Data)
        Dim cShowText As String = ""
        Dim strText As String = ""
        ''''''''''''''''''''''''''''''''''''''
        Dim LinkText As String = ""
        ddlUnit.Items.Clear()
        ''''''''''''''''''''''''''''''''''''''''
        Dim selectDefault As Integer = 0
        Dim defaultPrice As Decimal = 0
        Dim materialQty As Decimal = 0
        Dim _materialQty As Decimal = 0
        Dim dtCurrentStock As New DataTable
        Dim filter As String = ""


        ' Stock is computed over the current month so far, from its first day up to today.
        Dim StartDate As New Date(Date.Now.Year, Date.Now.Month, 1)
        Dim EndDate As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''ตรวจสอบ มีจำนวนสินค้าคงเหลือในสต็อคเพียงพอหรือไม่
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Try
            ' Throw rethrows with the original stack trace, so a stock lookup failure reaches the
            ' caller.
            dtCurrentStock = Documents.CreateDummyCurrentStockByMaterial(objDB, objCnn, StartDate, EndDate, docData.DocumentShopID, materialID)
        Catch ex As Exception
            Throw
        End Try

        filter = ""
        _materialQty = 0
        materialQty = 0
        strText = ""
        ' This is a DataTable.Select filter expression; for material 57 it reads productid=57.
        filter = "productid=" & materialID
        ''''''''''''''''''''''''''''''''''''''''''''''''''
        ''หาจำนวนสต๊อกปัจจุบันของวัตถุชนิดนั้น
        Dim stockRows() As DataRow = dtCurrentStock.Select(filter)
        ' GetUpperBound(0) is -1 for an empty result, so the first matching row's qty is used only
        ' when one exists; otherwise stock stays 0.
        If stockRows.GetUpperBound(0) >= 0 Then
            _materialQty = stockRows(0).Item("qty")
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''

        ListMaterialQty = objInv.GetMaterialUnitNameForAddUpdateDocDetail(docData, editDocDetailID, materialID, False, ShopID)
        If ListMaterialQty.Count > 0 Then
            For i As Integer = 0 To ListMaterialQty.Count - 1
                Dim itm As New ListItem
                itm.Text = ListMaterialQty(i).UnitLargeName
                itm.Value = ListMaterialQty(i).UnitLargeID
                ddlUnit.Items.Add(itm)

                ' An explicit selUnitID above -1 takes priority over the IsDefault flag. If
                ' several units match, the last one processed wins.
                If selUnitID > -1 Then
                    If ListMaterialQty(i).UnitLargeID = selUnitID Then
                        selectDefault = ListMaterialQty(i).UnitLargeID
                        defaultPrice = ListMaterialQty(i).DefaultPrice
                        ' Stock is scaled by UnitLargeRatio over UnitSmallRatio; for example, 24
                        ' with ratios 1 and 12 gives 2. A UnitSmallRatio of 0 raises
                        ' DivideByZeroException.
                        materialQty = (_materialQty * ListMaterialQty(i).UnitLargeRatio) / ListMaterialQty(i).UnitSmallRatio
                        strText = "<b><span style=""color:blue;"">(สต๊อกปัจจุบัน : " & materialQty.ToString(formatObject.CurrencyFormat, InvC) & " " & ListMaterialQty(i).UnitLargeName & ")</span></b>"
                    End If
                Else
                    If ListMaterialQty(i).IsDefault = True Then
                        selectDefault = ListMaterialQty(i).UnitLargeID
                        defaultPrice = ListMaterialQty(i).DefaultPrice
                        materialQty = (_materialQty * ListMaterialQty(i).UnitLargeRatio) / ListMaterialQty(i).UnitSmallRatio
                        strText = "<b><span style=""color:blue;"">(สต๊อกปัจจุบัน : " & materialQty.ToString(formatObject.CurrencyFormat, InvC) & " " & ListMaterialQty(i).UnitLargeName & ")</span></b>"
                    End If
                End If

            Next
        Else
            ' Without units, the list gets a single -- entry with value -1.
            ddlUnit.Items.Insert(0, "--")
            ddlUnit.Items(0).Value = -1
        End If

        ' When nothing matched, selectDefault stays 0, the list keeps its first item selected and
        ' hdfMaterialUnitID receives 0.
        If selectDefault > 0 Then
            ddlUnit.SelectedValue = selectDefault
        End If
        ''
        lbMaterialName.Text = lbMaterialName.Text + "&nbsp;&nbsp;&nbsp;" + strText

        ' btnSaveMaterial reads hdfMaterialID; the unit actually saved comes from ddlUnit.
        hdfMaterialID.Value = materialID
        hdfMaterialUnitID.Value = selectDefault
        hdfDocDetailID.Value = editDocDetailID

    End Sub

    ''' <summary>
    ''' Runs when the code text changes. It reloads the document from the query string ids, then
    ''' looks up the typed code and fills name, default amount, units and stock. On a failed load it
    ''' falls back to CheckDocument and a full redraw.
    ''' </summary>
    Sub InitailMaterialInControl(ByVal actionBy As FocusControl)
        Dim qty As Decimal = 0
        Dim rsltText As String = ""

        If LoadNewDocument(CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentID"), Integer), CType(Request.QueryString("OldDocumentShopID"), Integer), CType(Request.QueryString("OldDocumentID"), Integer), rsltText) = True Then
            Call DisableButton(docData)
            ' txtCode_TextChanged passes Code, so that call always takes the lookup branch; only
            ' an Initail call with ModeEdit redraws the table instead.
            If Not Request.QueryString("ModeEdit") Is Nothing And actionBy = FocusControl.Initail Then
                Call ShowReport(docData, FocusControl.Initail)
            Else
                Dim dt As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(docData, txtCode.Text, rsltText)
                If dt.Count > 0 Then
                    btnSaveMaterial.Disabled = False ''foundMaterial
                    lbMaterialName.Text = dt(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black ''foundMaterial
                    ' The default amount comes from the material's AddAmount, formatted with
                    ' MaterialQtyFormat and InvC.
                    txtAmount.Text = dt(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    UnitName(docData, FocusControl.Code, -1, dt(0).MaterialID, -1, CType(Request.QueryString("DocumentShopID"), Integer))
                    If IsNumeric(txtAmount.Text) = True Then
                        qty = CType(txtAmount.Text, Decimal)
                    End If
                Else
                    '''''''''''''''''
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red ''noFoundMaterial
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    UnitName(docData, FocusControl.Code, -1, 0, -1, CType(Request.QueryString("DocumentShopID"), Integer))
                    ''''''''''''''''
                End If
            End If
        Else
            msgResponse.Text = rsltText
            '' found document can edit (In case of Admin Edit To Wait,Cancel)
            Dim foundCanEdit As Boolean = False
            Call CheckDocument(staffID, rsltText, foundCanEdit, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)
        End If
    End Sub

    ''' <summary>
    ''' Works like InitailMaterialInControl but keeps the user's amount and selected unit.
    ''' updateRows chooses whether the code comes from txtCode or from the materialCode argument.
    ''' </summary>
    Sub SetMaterialInControl(ByVal focusControls As FocusControl, ByVal materialCode As String, ByVal updateRows As Boolean)
        Dim searchMaterialCode As String = ""
        Dim qty As Decimal = 0
        Dim rsltText As String = ""
        searchMaterialCode = ""
        qty = 0
        If updateRows = False Then
            searchMaterialCode = txtCode.Text
        Else
            searchMaterialCode = materialCode
        End If

        ' txtAmount must hold a number here; empty or non-numeric text makes CType throw
        ' InvalidCastException.
        qty = CType(txtAmount.Text, Decimal)

        If LoadNewDocument(CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentID"), Integer), CType(Request.QueryString("OldDocumentShopID"), Integer), CType(Request.QueryString("OldDocumentID"), Integer), rsltText) = True Then
            Call DisableButton(docData)
            If Not Request.QueryString("ModeEdit") Is Nothing Then
                Call ShowReport(docData, focusControls)
            Else
                Dim dt As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(docData, searchMaterialCode, rsltText)
                If dt.Count > 0 Then
                    btnSaveMaterial.Disabled = False ''foundMaterial
                    lbMaterialName.Text = dt(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black ''foundMaterial
                    txtAmount.Text = qty.ToString(formatObject.MaterialQtyFormat, InvC)
                    ' Passing ddlUnit's current value keeps the unit the user picked when the list
                    ' is rebuilt.
                    UnitName(docData, focusControls, -1, dt(0).MaterialID, CType(ddlUnit.SelectedValue, Integer), CType(Request.QueryString("DocumentShopID"), Integer))
                    If IsNumeric(txtAmount.Text) = True Then
                        qty = CType(txtAmount.Text, Decimal)
                    End If
                Else
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red ''noFoundMaterial
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)

                    UnitName(docData, focusControls, -1, 0, CType(ddlUnit.SelectedValue, Integer), CType(Request.QueryString("DocumentShopID"), Integer))
                End If
                Select Case focusControls
                    Case FocusControl.Amount
                        ddlUnit.Focus()
                    Case FocusControl.Unit
                        btnSaveMaterial.Focus()
                End Select
            End If
        Else
            msgResponse.Text = rsltText
            '' found document can edit (In case of Admin Edit To Wait,Cancel)
            Dim foundCanEdit As Boolean = False
            Call CheckDocument(staffID, rsltText, foundCanEdit, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)
        End If

    End Sub
#End Region
#Region "Function"
    ''' <summary>
    ''' Each detail helper reloads docData from the query string ids before changing it, so objInv
    ''' works on the stored document. A failed load returns False with LoadNewDocument's message in
    ''' resultText.
    ''' </summary>
    Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentID"), Integer), CType(Request.QueryString("OldDocumentShopID"), Integer), CType(Request.QueryString("OldDocumentID"), Integer), resultText) = True Then
            If objInv.AddDocDetailForTransferRequest(docData, materialId, Amount, UnitId, resultText) = False Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' indexList is the list position taken from hdfIndexList, not a DocDetailID.
    ''' </summary>
    Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentID"), Integer), CType(Request.QueryString("OldDocumentShopID"), Integer), CType(Request.QueryString("OldDocumentID"), Integer), resultText) = True Then
            If objInv.UpdateDocDetailForTransferRequest(docData, indexList, materialId, Amount, UnitId, resultText) = False Then
                Return False
            Else
                Return True
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' docDetailId holds the DocDetailIDs of the checked rows.
    ''' </summary>
    Function DeleteMaterialInDocDetail(ByVal docDetailId() As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(CType(Request.QueryString("DocumentShopID"), Integer), CType(Request.QueryString("DocumentID"), Integer), CType(Request.QueryString("OldDocumentShopID"), Integer), CType(Request.QueryString("OldDocumentID"), Integer), resultText) = True Then
            If objInv.DeleteDocDetail(docDetailId, docData, resultText) = True Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns an empty list when the code is not found; callers test Count before using the first
    ''' entry.
    ''' </summary>
    Function SearchMaterialByCodeAndName(ByVal docData As Document_Data, ByVal searchCode As String, ByRef resultText As String) As List(Of ListMaterialDetail_Data)
        Dim resultList As New List(Of ListMaterialDetail_Data)
        objInv.Material_GetMaterialByCode(searchCode, docData, resultList, resultText)
        Return resultList
    End Function
    ''' <summary>
    ''' Returns first and last name separated by two spaces, or an empty string when the staff
    ''' lookup fails.
    ''' </summary>
    Function StaffInfo(ByVal staffId As Integer) As String
        Dim rsltText As String = ""
        Dim objStaff As Staff_Data = Nothing

        If Staffs.StaffInfo(objDB, objCnn, staffId, objStaff, rsltText) = True Then
            Return objStaff.StaffFirstName & "  " & objStaff.StaffLastName

        Else
            Return ""
        End If

    End Function

#End Region
#Region "Buttom Function"
    ''' <summary>
    ''' The source inventory comes from ddlInv unless it reports -1, in which case InvId is used.
    ''' The hidden ids are written on success and failure alike, so the redirect or fallback that
    ''' follows reads whatever objInv left in docData.
    ''' </summary>
    Function CreateNewDocument(ByRef resultText As String) As Boolean
        Dim selInvID As Integer = 0

        If ddlInv.SelectedValue = -1 Then
            selInvID = InvId
        Else
            selInvID = ddlInv.SelectedValue
        End If
        If objInv.NewTransferDocument(DocumentTypeID, selInvID, docData, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function
    ''' <summary>
    ''' Overload used by Action 4: creates the transfer from a selected request document, identified
    ''' by id, shop, status and the reference shop.
    ''' </summary>
    Function CreateNewDocument(ByVal documentId As Integer, ByVal documentShopId As Integer, ByVal documentStatusId As Integer, ByVal refDocumentShopID As Integer, ByRef resultText As String) As Boolean
        Dim selInvID As Integer = 0
        If ddlInv.SelectedValue = -1 Then
            selInvID = InvId
        Else
            selInvID = ddlInv.SelectedValue
        End If
        If objInv.NewTransferDocument(DocumentTypeID, selInvID, documentId, documentShopId, documentStatusId, refDocumentShopID, docData, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If

    End Function

    ''' <summary>
    ''' invoiceNo carries the department code. objInv receives DueDate before invoiceNo, the reverse
    ''' of this function's parameter order.
    ''' </summary>
    Function SaveDocument(ByVal inventoryID As Integer, ByVal toventoryID As Integer, ByVal DocumentDate As Date, ByVal note As String, ByVal invoiceNo As String, ByVal DueDate As Date, ByRef resultText As String) As Boolean
        If objInv.SaveTransferOrRequestDocumentDataIntoDB(docData, inventoryID, toventoryID, DocumentDate, note, DueDate, invoiceNo, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    Function CancelDocment(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
        If objInv.CancelDocument(docData, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Approval first asks objInv whether the document date is valid. A rejected date returns False
    ''' without touching the hidden ids; otherwise the date returned by the check is the one
    ''' approved with.
    ''' </summary>
    Function ApproveDocument(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
        Dim newDocumentDate As Date
        If CheckApproveDateDocument(docData, newDocumentDate, resultText) = True Then
            If objInv.ApproveTransferDocumentData(docData, newDocumentDate, resultText) = True Then
                hdfDocumentID.Value = docData.DocumentID
                hdfDocumentShopID.Value = docData.DocumentShopID
                Return True
            Else
                hdfDocumentID.Value = docData.DocumentID
                hdfDocumentShopID.Value = docData.DocumentShopID
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' On failure newDocumentDate is reset to the document's own date; on success it keeps the
    ''' value objInv returned.
    ''' </summary>
    Function CheckApproveDateDocument(ByRef docData As Document_Data, ByRef newDocumentDate As Date, ByRef resultText As String) As Boolean

        If objInv.Document_CheckValidDateForApproveDocument(docData, newDocumentDate, resultText) = False Then
            newDocumentDate = docData.DocumentDate
            Return False 'if return = false, can edit date from to approve
        Else
            If docData.DocumentDate = newDocumentDate Then
                newDocumentDate = docData.DocumentDate
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' dtMaterialInStock receives the transfer and current amounts per material. btnAppove uses the
    ''' result to choose between approving directly and showing the shortage popup.
    ''' </summary>
    Function CheckMaterialInSockForTransfer(ByVal docData As Document_Data, ByRef dtMaterialInStock As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
        If objInv.CheckMaterialInStockEnoughForTransferDocument(docData, dtMaterialInStock) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks up this staff member's working document of the page's type. A draft it finds (status
    ''' 0) is cancelled and rendered, so returning to the page discards an unsaved new document.
    ''' Either way the hidden ids mirror docData, and callers still run DisableButton and ShowReport
    ''' themselves.
    ''' </summary>
    Function CheckDocument(ByVal StaffID As Integer, ByRef resultText As String, ByRef foundDocument As Boolean, ByRef docData As Document_Data) As Boolean
        If objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, foundDocument, docData, resultText) = True Then
            If docData.DocumentStatus = 0 Then
                objInv.CancelDocument(docData, resultText)
                Call ShowReport(docData, FocusControl.Initail)
            End If
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' objInv.LoadDocumentDetail takes the document id before the shop id, the reverse of this
    ''' function's parameters. The old ids name a source document and are 0 when none applies. The
    ''' hidden fields are updated on both outcomes.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        If objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docData, resultText) = True Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Closes the shared connection once per request, after rendering.
    ''' </summary>
    Protected Overloads Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' On success the page redirects to Action 1 with the new ids, where Page_Load loads and
    ''' renders the document. On failure it shows the message and falls back to the staff's working
    ''' document.
    ''' </summary>
    Protected Sub btnCreateDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateDocument.ServerClick
        Dim mgs As String = ""
        Dim foundCanEdit As Boolean

        If CreateNewDocument(mgs) = True Then
            Response.Redirect("TransferOutDocument.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            ''call and new doc 
        Else
            msgResponse.Text = mgs
            Call CheckDocument(staffID, mgs, foundCanEdit, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)
        End If
    End Sub
    ''' <summary>
    ''' Validates the chosen dates, picks the document ids that apply from Action, reloads that
    ''' document and saves the header fields; success redirects to Action 2.
    ''' </summary>
    Protected Sub btnSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.ServerClick
        ''วันที่ที่ไม่มีในเดือนนั้น (เช่น 30 ก.พ.) บันทึกไม่ได้
        If RdoDocs_DdlDay.SelectedValue > Date.DaysInMonth(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue) Or (RdoDues_DdlDay.SelectedValue > -1 And RdoDues_DdlMonth.SelectedValue > -1 And RdoDues_DdlYear.SelectedValue > -1 AndAlso RdoDues_DdlDay.SelectedValue > Date.DaysInMonth(RdoDues_DdlYear.SelectedValue, RdoDues_DdlMonth.SelectedValue)) Then
            ' Example: day 30 in month 2 of a non-leap year exceeds DaysInMonth 28 and is
            ' rejected. The due date is checked only when all three lists are above -1, and
            ' AndAlso keeps DaysInMonth from ever receiving -1.
            msgResponse.Text = "This day is not in the month"
            Exit Sub
        End If
        ' The date is built only after validation, so the constructor never receives an impossible
        ' day.
        Dim documentDate As New Date(CType(RdoDocs_DdlYear.SelectedValue, Integer), CType(RdoDocs_DdlMonth.SelectedValue, Integer), CType(RdoDocs_DdlDay.SelectedValue, Integer))
        Dim mgs As String = ""
        Dim msgError_Validate(2) As String
        Dim foundCanEdit As Boolean
        ''''''''''''''''''''''''''''''''''''''''''''
        Dim DoceID As Integer = 0
        Dim DocShopID As Integer = 0
        Dim dueDate As Date
        '1 create,2 approve,3 move to complete
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            ''call and new doc
            DoceID = CType(hdfDocumentID.Value, Integer)
            DocShopID = CType(hdfDocumentShopID.Value, Integer)
        Else
            ''call and load doc
            If Not Request.QueryString("DocumentID") Is Nothing Then
                DoceID = CType(Request.QueryString("DocumentID"), Integer)
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                DocShopID = CType(Request.QueryString("DocumentShopID"), Integer)
            End If
        End If
        If LoadNewDocument(DocShopID, DoceID, 0, 0, mgs) = True Then
            '1 create,2 approve,3 move to complete
            If RdoDues_DdlDay.SelectedValue > -1 And RdoDues_DdlMonth.SelectedValue > -1 And RdoDues_DdlYear.SelectedValue > -1 Then
                ' Otherwise dueDate keeps the default Date, which ShowReport later treats as no
                ' due date.
                dueDate = New Date(CType(RdoDues_DdlYear.SelectedValue, Integer), CType(RdoDues_DdlMonth.SelectedValue, Integer), CType(RdoDues_DdlDay.SelectedValue, Integer))
            End If
            ' Apostrophes and equals signs are removed from the note before saving, and the
            ' department code travels as invoiceNo.
            If SaveDocument(CType(ddlInv.SelectedValue, Integer), CType(ddlToInv.SelectedValue, Integer), documentDate, txtNote.Text.Replace("'", "").Replace("=", ""), ddlDepatment.SelectedValue, dueDate, mgs) = False Then
                msgResponse.Text = mgs
                Call CheckDocument(staffID, mgs, foundCanEdit, docData)
                Call DisableButton(docData)
                Call ShowReport(docData, FocusControl.Initail)
            Else
                Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same id resolution and reload as btnSave, then cancels. Success redirects to Action
    ''' 2 so the cancelled status is shown.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelDocment.ServerClick
        Dim mgs As String = ""
        Dim foundCanEdit As Boolean
        ''''''''''''''''''''''''''''''
        Dim DoceID As Integer = 0
        Dim DocShopID As Integer = 0
        ''''''''''''''''''''''''''''''
        ''1 create,2 approve,3 move to complete
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            ''call and new doc
            DoceID = CType(hdfDocumentID.Value, Integer)
            DocShopID = CType(hdfDocumentShopID.Value, Integer)
        Else
            ''call and load doc
            If Not Request.QueryString("DocumentID") Is Nothing Then
                DoceID = CType(Request.QueryString("DocumentID"), Integer)
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                DocShopID = CType(Request.QueryString("DocumentShopID"), Integer)
            End If
        End If
        ''''''''''''''''''
        If LoadNewDocument(DocShopID, DoceID, 0, 0, mgs) = True Then
            '1 create,2 approve,3 move to complete
            If CancelDocment(docData, mgs) = False Then
                msgResponse.Text = mgs
                Call CheckDocument(staffID, mgs, foundCanEdit, docData)
                Call DisableButton(docData)
                Call ShowReport(docData, FocusControl.Initail)
            Else
                Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Opens the document search in a new window. Every popup on the page registers its script
    ''' under the key KEY, and ASP.NET registers a given type and key only once per request.
    ''' </summary>
    Protected Sub btnSeachDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeachDocument.ServerClick
        Dim script As String = ""

        script = "window.open('SearchTranferOrRequestDocument.aspx?RequestFormID=TransferOutDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub
    ''' <summary>
    ''' Code box postbacks only refresh the entry controls; see InitailMaterialInControl.
    ''' </summary>
    Protected Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.TextChanged
        Call InitailMaterialInControl(FocusControl.Code)
    End Sub
#Region "Button Material Function"
    ''' <summary>
    ''' Action 2 adds the entered material as a new row, and Action 3 updates the row at
    ''' hdfIndexList; a non-numeric amount is sent as 0. Success redirects to Action 2 without
    ''' ModeEdit, so the table is redrawn with no row held out. Any other exception's message goes
    ''' to msgResponse.
    ''' </summary>
    Protected Sub btnSaveMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveMaterial.ServerClick
        Dim msg As String = ""
        Dim qty As Decimal = 0
        Dim retailPrice As Decimal = 0
        Dim volume As Decimal = 0
        Dim defalutPrice As Decimal = 0

        Try
            If IsNumeric(txtAmount.Text) = True Then
                qty = CType(txtAmount.Text, Decimal)
            End If

            ' Any Action other than 2 or 3 does nothing.
            If Request.QueryString("Action") = 2 Then
                If AddMaterialInDocDetial(CType(hdfMaterialID.Value, Integer), qty, CType(ddlUnit.SelectedValue, Integer), msg) = True Then
                    Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)

                Else
                    msgResponse.Text = msg
                    Dim foundCanEdit As Boolean
                    Call CheckDocument(staffID, msg, foundCanEdit, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If

            ElseIf Request.QueryString("Action") = 3 Then
                If UpdateMaterialInDocDetial(CType(hdfIndexList.Value, Integer), CType(hdfMaterialID.Value, Integer), qty, CType(ddlUnit.SelectedValue, Integer), msg) = True Then
                    Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = msg
                    Dim foundCanEdit As Boolean
                    Call CheckDocument(staffID, msg, foundCanEdit, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If

            Else
                Exit Sub
            End If
        Catch ex As Exception
            msgResponse.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Leaves edit mode by reloading as Action 2 without ModeEdit.
    ''' </summary>
    Protected Sub btnCancelMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelMaterial.ServerClick
        Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
    End Sub
    ''' <summary>
    ''' Approves only documents with at least one row. When stock covers the transfer it approves
    ''' directly. Otherwise it opens the shortage popup, and still approves when the property
    ''' table's AllowTranferWhenNoMaterialInStock is non-zero.
    ''' </summary>
    Protected Sub btnAppove_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAppove.ServerClick
        Dim mgs As String = ""
        Dim foundCanEdit As Boolean
        '''''''''''''''
        Dim DoceID As Integer = 0
        Dim DocShopID As Integer = 0
        '''''''''''''''''
        Dim dt As New DataTable
        Dim sql As String = ""
        ''''''''''''''''''
        '1 create,2 approve,3 move to complete
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            ''call and new doc
            DoceID = CType(hdfDocumentID.Value, Integer)
            DocShopID = CType(hdfDocumentShopID.Value, Integer)
        Else
            ''call and load doc
            If Not Request.QueryString("DocumentID") Is Nothing Then
                DoceID = CType(Request.QueryString("DocumentID"), Integer)
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                DocShopID = CType(Request.QueryString("DocumentShopID"), Integer)
            End If
        End If

        Dim dtMaterialInStock As New List(Of MaterialTransferAndCurrentAmount_Data)
        If LoadNewDocument(DocShopID, DoceID, 0, 0, mgs) = True Then
            If docData.DocDetailList.Count > 0 Then
                '1 create,2 approve,3 move to complete
                ''''''''''''''''''''''''''''''
                ''New apporveDocument
                If CheckMaterialInSockForTransfer(docData, dtMaterialInStock) = True Then
                    ''material stock enough
                    If ApproveDocument(docData, mgs) = False Then
                        msgResponse.Text = mgs
                        Call CheckDocument(staffID, mgs, foundCanEdit, docData)
                        Call DisableButton(docData)
                        Call ShowReport(docData, FocusControl.Initail)
                    Else
                        Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)

                    End If

                Else
                    ''material not enough
                    Dim dt2 As New DataTable

                    Dim allow As Integer = 0
                    ' The flag is read from the first property row; no rows counts as not allowed.
                    dt2 = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)
                    If dt2.Rows.Count > 0 Then
                        allow = dt2.Rows(0)("AllowTranferWhenNoMaterialInStock")
                    Else
                        allow = 0
                    End If


                    Dim script As String = ""
                    ' The popup script is emitted only if the page renders, that is, when approval
                    ' is not allowed or fails; a successful approval redirects first.
                    script = "window.open('MaterialInSockForTransfer.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=800,height=600')"
                    Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)

                    If Not allow = 0 Then

                        If ApproveDocument(docData, mgs) = False Then
                            msgResponse.Text = mgs
                            Call CheckDocument(staffID, mgs, foundCanEdit, docData)
                            Call DisableButton(docData)
                            Call ShowReport(docData, FocusControl.Initail)
                        Else
                            Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)

                        End If
                    End If
                End If

            Else
                ' Apostrophes are stripped from msgCheckMaterial so it cannot end the JavaScript
                ' string early.
                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & msgCheckMaterial.Replace("'", "") & "');", True)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts the checked row values into an Integer array of DocDetailIDs and deletes them while
    ''' in Action 2 or 3, then redirects to Action 2.
    ''' </summary>
    Protected Sub btnDelete_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.ServerClick
        Dim vResults() As String
        Dim vResults_Id() As Integer

        Dim chkList As String = ""
        Dim rsltText As String = ""
        chkList = Request.Form("chk")


        Dim resultValue As String = ""

        ''''''''''''''
        If chkList <> "" Then
            resultValue = chkList
            ' For example, "12,15" splits into two items, and each is converted to Integer on
            ' assignment, giving {12, 15}. A single value skips Split.
            If resultValue.IndexOf(",") >= 0 Then

                vResults = resultValue.Split(",")
                ' ReDim to -1 gives an empty array; each ReDim Preserve to the current Length then
                ' adds one slot at the end.
                ReDim vResults_Id(-1)
                For i As Integer = 0 To vResults.Length - 1

                    ReDim Preserve vResults_Id(vResults_Id.Length)
                    vResults_Id(vResults_Id.Length - 1) = vResults(i)

                Next
            Else
                ReDim vResults_Id(-1)

                ReDim Preserve vResults_Id(vResults_Id.Length)
                vResults_Id(vResults_Id.Length - 1) = resultValue
            End If

        Else
            ReDim vResults_Id(-1)

            ReDim Preserve vResults_Id(vResults_Id.Length)
        End If
        If vResults_Id.Count > 0 Then
            If Request.QueryString("Action") = 2 Then
                If DeleteMaterialInDocDetail(vResults_Id, rsltText) = True Then
                    Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = rsltText
                    Dim foundCanEdit As Boolean
                    Call CheckDocument(staffID, rsltText, foundCanEdit, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If

            ElseIf Request.QueryString("Action") = 3 Then
                If DeleteMaterialInDocDetail(vResults_Id, rsltText) = True Then
                    Response.Redirect("TransferOutDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = rsltText
                    Dim foundCanEdit As Boolean
                    Call CheckDocument(staffID, rsltText, foundCanEdit, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If
            End If
        End If
    End Sub
#End Region

    Protected Sub ddlInv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlInv.SelectedIndexChanged
        ' Rebuilds the destination list whenever the source inventory changes; ToShopInfo reads
        ' ddlInv itself.
        Call ToShopInfo(0, CType(ddlInv.SelectedValue, Integer))
    End Sub

    ''' <summary>
    ''' Opens the request document search with Action=4 and RequestFormID TransferDocument;
    ''' Page_Load's Action 4 branch creates a transfer from a selected request.
    ''' </summary>
    Protected Sub btnSearchRequestDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchRequestDocument.ServerClick
        Dim script As String = ""

        script = "window.open('SearchTranferOrRequestDocument.aspx?Action=4&RequestFormID=TransferDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub

    Protected Sub btnPrint_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.ServerClick
        Dim script As String = ""
        Dim printFlag As Integer = 1
        ' Setting 1 opens CrDocRequestAndTransfer with the document type. Any other value opens
        ' CRReportTransferDocument with viewRPT=3 and both inventory selections.
        If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
            script = "window.open('Report/CrDocRequestAndTransfer.aspx?docID=" _
        & hdfDocumentID.Value & "&docShopID=" & hdfDocumentShopID.Value _
        & "&docTypeID=" & DocumentTypeID _
        & pms_url _
        & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Else
            script = "window.open('Report/CRReportTransferDocument.aspx?viewRPT=3&DocumentID=" _
          & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value _
          & "&selInvID=" & ddlInv.SelectedValue _
          & "&selToInvID=" & ddlToInv.SelectedValue _
          & pms_url _
          & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        End If


        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub

    Protected Sub btnSearchMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchMaterial.ServerClick

        If checkConHQ = True Then
            Dim script As String = ""
            ' The current Action is URL-encoded because it is copied from the query string into
            ' the popup URL.
            script = "window.open('SearchMaterials.aspx?Action=" & Server.UrlEncode(Request.QueryString("Action")) & "&RequestFormID=TransferOutDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
        End If
    End Sub

    Protected Sub btnCreateDocumentfromTemplate_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateDocumentfromTemplate.ServerClick
        Dim script As String = ""
        ' Opens the template search with Action=5 and the current source and destination
        ' selections.
        script = "window.open('SearchDocumentTemplate.aspx?Action=5&RequestFormID=TransferOutDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"

        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub
End Class
