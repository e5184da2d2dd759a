<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''ทดสอบงานของหน้า TransferOutDocument.aspx ผ่าน HTTP กับเว็บที่รันอยู่
Public Class TransferOutDocumentTests
    ''' <summary>
    ''' xUnit builds a new class instance per test, so each test starts with its own cookie session.
    ''' </summary>
    Dim site As New Site

    ''' <summary>
    ''' Arguments alternate between key and value; an odd count throws on the last key. Integer
    ''' arguments such as due.Day arrive already converted to strings.
    ''' </summary>
    Private Shared Function Values(ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            dict(pairs(i)) = pairs(i + 1)
        Next
        Return dict
    End Function

    ''สร้างเอกสารใหม่ (Action=1) คืน URL
    Private Function CreateDocument(ByVal staffID As Integer) As String
        ' Opens the page for the staff and posts the create button. A 302 is required, and its
        ' Location is the new draft's URL.
        Dim url As String = Site.PageUrl(staffID, "")
        Dim r As Site.Reply = site.PostBack(url, site.GetPage(url), "btnCreateDocument")
        Assert.Equal(HttpStatusCode.Found, r.Status)
        Return r.Location
    End Function

    ''สร้างและบันทึกเอกสาร สถานะ wait คืน URL ของ Action=2
    Private Function WaitDocument(ByVal staffID As Integer, Optional ByVal extra As Dictionary(Of String, String) = Nothing) As String
        Dim url As String = CreateDocument(staffID)
        Dim form As Dictionary(Of String, String) = If(extra, New Dictionary(Of String, String))
        ' The to-inventory defaults to "2" because saving is refused without one; callers can
        ' override it through extra.
        If Not form.ContainsKey("ddlToInv") Then form("ddlToInv") = "2"
        Dim r As Site.Reply = site.PostBack(url, site.GetPage(url), "btnSave", form)
        Assert.Equal(HttpStatusCode.Found, r.Status)
        Return r.Location
    End Function

    Private Function LookUp(ByVal url As String, ByVal code As String) As String
        ' Posts the code box as the event target with the code typed, and returns the page that
        ' shows the material's name, units, stock and default amount.
        Return site.PostBack(url, site.GetPage(url), "txtCode", Values("txtCode", code)).Html
    End Function

    Private Function AddLine(ByVal url As String, ByVal code As String, ByVal amount As String, Optional ByVal unitID As String = Nothing) As Site.Reply
        Dim form As Dictionary(Of String, String) = Values("txtAmount", amount)
        If unitID IsNot Nothing Then form("ddlUnit") = unitID
        ' The lookup must come first so that the posted page already carries the material and its
        ' unit list. A 302 means the line was stored; a 200 carries a refusal message.
        Return site.PostBack(url, LookUp(url, code), "btnSaveMaterial", form)
    End Function

    ''สต๊อกปัจจุบันของคลังเอกสารในหน่วยตั้งต้นของวัตถุดิบ
    Private Function Stock(ByVal url As String, ByVal code As String) As Decimal
        ' The number after the stock label is parsed with the invariant culture, which accepts
        ' thousands separators, so "1,234.50" gives 1234.50.
        Return Decimal.Parse(Regex.Match(LookUp(url, code), "\(สต๊อกปัจจุบัน : ([\d.,]+) ").Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function Approve(ByVal url As String) As Site.Reply
        Return site.PostBack(url, site.GetPage(url), "btnAppove")
    End Function

    <Fact>
    Sub OpenPage_ShowsLabelsListsAndEmptyState()
        ' Role 1 has the right to create documents; role 2 lacks it, as the next test shows.
        Dim staff As Integer = Site.NewStaff(1)
        Dim html As String = site.GetPage(Site.PageUrl(staff, ""))
        Assert.Equal("Transfer Out Document", Site.Span(html, "lt"))
        Assert.Equal("Status", Site.Span(html, "lb1"))
        Assert.Equal("-", Site.Span(html, "lbDocumentStatus"))
        ' The English view lists Gregorian years, while the Thai view below lists Now.Year + 543.
        Assert.Contains(Now.Year.ToString, Site.Options(html, "RdoDocs_DdlYear"))
        Assert.Contains("December", Site.Options(html, "RdoDues_DdlMonth"))
        Assert.Equal({"Head Office Store", "Branch Kitchen", "Branch Bar"}, Site.Options(html, "ddlInv"))
        ' The to-inventory list leaves out the selected from-inventory (Head Office Store) and
        ' starts with a "Select:" prompt.
        Assert.Equal({"Select:", "Branch Kitchen", "Branch Bar"}, Site.Options(html, "ddlToInv"))
        Assert.Equal({"D01:Kitchen", "D02:Bar"}, Site.Options(html, "ddlDepatment"))
        Assert.Matches("id=""btnCreateDocument"" type=""button"" onclick", html)

        ' LangID 1 switches labels, month names and years to Thai.
        Dim thai As String = site.GetPage(Site.PageUrl(staff, "", 1))
        Assert.Equal("เอกสารโอนออก", Site.Span(thai, "lt"))
        Assert.Contains((Now.Year + 543).ToString, Site.Options(thai, "RdoDocs_DdlYear"))
        Assert.Contains("มกราคม", Site.Options(thai, "RdoDocs_DdlMonth"))
    End Sub

    <Fact>
    Sub OpenPage_RoleWithoutRightCannotCreate()
        Dim html As String = site.GetPage(Site.PageUrl(Site.NewStaff(2), "", roleID:=2))
        Assert.Matches("id=""btnCreateDocument""[^>]*disabled=""disabled""", html)
    End Sub

    <Fact>
    Sub OpenPage_ShowsWorkingDocumentAndCancelsDraft()
        Dim staff As Integer = Site.NewStaff(1)
        ' The document is saved to Wait so that opening the plain page afterwards shows it as the
        ' staff's working document.
        Dim waitUrl As String = WaitDocument(staff)
        Dim number As String = Site.Span(site.GetPage(waitUrl), "lbDocumentNumber")
        Dim html As String = site.GetPage(Site.PageUrl(staff, ""))
        Assert.Equal("Wait", Site.Span(html, "lbDocumentStatus"))
        Assert.Equal(number, Site.Span(html, "lbDocumentNumber"))

        ' The new draft is abandoned without saving. The next open shows it as cancelled, and the
        ' open after that shows the Wait document again.
        CreateDocument(staff)
        html = site.GetPage(Site.PageUrl(staff, ""))
        Assert.Equal("Cancel", Site.Span(html, "lbDocumentStatus"))
        Assert.Equal("Wait", Site.Span(site.GetPage(Site.PageUrl(staff, "")), "lbDocumentStatus"))
    End Sub

    <Fact>
    Sub Refuse_VisitorNotSignedInMissingParameterOrOtherStaffOrRole()
        ' A fresh Site has no session cookie, so it is sent to logout.aspx.
        Dim visitor As New Site
        Dim r As Site.Reply = visitor.Send(Site.PageUrl(1, ""))
        Assert.Equal(HttpStatusCode.Found, r.Status)
        Assert.Equal("logout.aspx", r.Location)
        Dim staff As Integer = Site.NewStaff(2)
        Dim url As String = Site.PageUrl(staff, "", roleID:=2)
        ' The untouched URL is accepted first, so each refusal below comes from the single change
        ' made to it.
        Assert.Equal(HttpStatusCode.OK, site.Send(url).Status)
        ' Each URL drops one parameter together with its trailing "&", for example removing
        ' "StaffRoleID=2&".
        Dim refused As List(Of String) = {"LangID", "StaffID", "StaffRoleID", "DocumentTypeID", "RequestDocumentTypeID"}.Select(Function(name) Regex.Replace(url, name & "=\d+&?", "")).ToList()
        ''พนักงานอื่น หรือ role อื่นจากของพนักงานที่เข้าสู่ระบบ
        refused.AddRange({Site.PageUrl(1, ""), Site.PageUrl(staff, "")})
        For Each refusedUrl As String In refused
            r = site.Send(refusedUrl)
            Assert.Equal(HttpStatusCode.Found, r.Status)
            Assert.Equal("logout.aspx", r.Location)
        Next
    End Sub

    <Fact>
    Sub Create_MakesDraftWithNumberAndToday()
        Dim url As String = CreateDocument(Site.NewStaff(1))
        Assert.Contains("Action=1&DocumentID=", url)
        Dim html As String = site.GetPage(url)
        Assert.Equal("Draft", Site.Span(html, "lbDocumentStatus"))
        ' The number is "TO" followed by six digits.
        Assert.Matches("^TO\d{6}$", Site.Span(html, "lbDocumentNumber"))
        Dim form As Dictionary(Of String, String) = Site.Fields(html)
        ' The document date is rebuilt from the day, month and year dropdowns and must equal
        ' today.
        Assert.Equal(Today, New Date(form("RdoDocs_DdlYear"), form("RdoDocs_DdlMonth"), form("RdoDocs_DdlDay")))
    End Sub

    <Fact>
    Sub Save_StoresHeaderAsWait()
        Dim due As Date = Today.AddDays(7)
        ' The due date is a week ahead, and the to-inventory is 3 instead of the default 2.
        Dim url As String = WaitDocument(Site.NewStaff(1), Values("ddlToInv", "3", "ddlDepatment", "D02", "txtNote", "for the bar",
            "RdoDues_DdlDay", due.Day, "RdoDues_DdlMonth", due.Month, "RdoDues_DdlYear", due.Year))
        Assert.Contains("Action=2", url)
        Dim html As String = site.GetPage(url)
        Dim form As Dictionary(Of String, String) = Site.Fields(html)
        Assert.Equal("Wait", Site.Span(html, "lbDocumentStatus"))
        Assert.Equal("3", form("ddlToInv"))
        Assert.Equal("D02", form("ddlDepatment"))
        Assert.Equal("for the bar", form("txtNote"))
        Assert.Equal(due, New Date(form("RdoDues_DdlYear"), form("RdoDues_DdlMonth"), form("RdoDues_DdlDay")))
    End Sub

    <Fact>
    Sub Save_RefusesMissingToInventoryAndDayNotInMonth()
        Dim staff As Integer = Site.NewStaff(1)
        Dim url As String = WaitDocument(staff)
        ' A to-inventory of 0 is refused with a 200 and a message. Reloading shows nothing was
        ' stored: the inventory is still 2 and the note is empty.
        Dim r As Site.Reply = site.PostBack(url, site.GetPage(url), "btnSave", Values("ddlToInv", "0", "txtNote", "changed"))
        Assert.Equal(HttpStatusCode.OK, r.Status)
        Assert.Equal("Please select the to-inventory", Site.Span(r.Html, "msgResponse"))
        Dim form As Dictionary(Of String, String) = Site.Fields(site.GetPage(url))
        Assert.Equal("2", form("ddlToInv"))
        Assert.Equal("", form("txtNote"))

        url = CreateDocument(staff)
        ' Two impossible dates are tried: day 30 of February as the document date, and day 31 of
        ' April as the due date. A valid to-inventory is set each time so that only the date rule
        ' can fail, and the document stays Draft.
        For Each dates In {Values("RdoDocs_DdlDay", "30", "RdoDocs_DdlMonth", "2"), Values("RdoDues_DdlDay", "31", "RdoDues_DdlMonth", "4", "RdoDues_DdlYear", Now.Year)}
            dates("ddlToInv") = "2"
            r = site.PostBack(url, site.GetPage(url), "btnSave", dates)
            Assert.Equal("This day is not in the month", Site.Span(r.Html, "msgResponse"))
        Next
        Assert.Equal("Draft", Site.Span(site.GetPage(url), "lbDocumentStatus"))
    End Sub

    <Fact>
    Sub LookUp_ShowsMaterialUnitsStockAndAmount()
        Dim url As String = WaitDocument(Site.NewStaff(1))
        ' M003 has the units Bottle and Box. The default unit value 3 is selected, the stock is
        ' shown in that unit, and the amount starts at 1.00.
        Dim html As String = LookUp(url, "M003")
        Assert.StartsWith("Milk", Site.Span(html, "lbMaterialName"))
        Assert.Equal({"Bottle", "Box"}, Site.Options(html, "ddlUnit"))
        Assert.Equal("3", Site.Fields(html)("ddlUnit"))
        Assert.Matches("\(สต๊อกปัจจุบัน : [\d.,]+ Bottle\)", html)
        Assert.Equal("1.00", Site.Fields(html)("txtAmount"))

        ' An unknown code shows a red "No Data" label and disables the save button.
        html = LookUp(url, "NOPE")
        Assert.Equal("No Data&nbsp;&nbsp;&nbsp;", Site.Span(html, "lbMaterialName"))
        Assert.Matches("id=""lbMaterialName"" style=""color:Red;""", html)
        Assert.Matches("id=""btnSaveMaterial""[^>]*disabled=""disabled""", html)
    End Sub

    <Fact>
    Sub AddLine_StoresAndListsLine()
        Dim url As String = WaitDocument(Site.NewStaff(1))
        Assert.Equal(HttpStatusCode.Found, AddLine(url, "M001", "2").Status)
        ' Unit "4" is Box for M003. Lines are listed in the order added, with amounts to two
        ' decimals.
        Assert.Equal(HttpStatusCode.Found, AddLine(url, "M003", "1", "4").Status)
        Dim html As String = site.GetPage(url)
        Assert.Equal({"M001|2.00|Kilogram", "M003|1.00|Box"}, Site.Lines(html))
        Assert.Contains(">Flour<", html)

        ' A zero amount is refused, and the line count stays at 2.
        Dim r As Site.Reply = AddLine(url, "M002", "0")
        Assert.Equal("The amount must be more than 0", Site.Span(r.Html, "msgResponse"))
        Assert.Equal(2, Site.Lines(site.GetPage(url)).Count)
    End Sub

    <Fact>
    Sub EditLine_ShowsLineInEditRowAndStoresChange()
        Dim url As String = WaitDocument(Site.NewStaff(1))
        AddLine(url, "M001", "2")
        AddLine(url, "M002", "5")
        Dim html As String = site.GetPage(url)
        ' The second Action=3 link (index 1) belongs to the second line, M002. HtmlDecode turns
        ' "&amp;" back into "&".
        Dim editUrl As String = WebUtility.HtmlDecode(Regex.Matches(html, "href=""(TransferOutDocument.aspx\?Action=3[^""]*)""")(1).Groups(1).Value)
        Assert.Contains("ModeEdit=1&DocDetailID=", editUrl)

        html = site.GetPage(editUrl)
        Dim form As Dictionary(Of String, String) = Site.Fields(html)
        Assert.Equal("M002", form("txtCode"))
        Assert.Equal("5.00", form("txtAmount"))
        ' While a line is in the edit row, it is missing from the listed lines.
        Assert.Equal({"M001|2.00|Kilogram"}, Site.Lines(html))
        ' Cancelling the edit redirects back to the Action=2 view.
        Dim r As Site.Reply = site.PostBack(editUrl, html, "btnCancelMaterial")
        Assert.Contains("Action=2", r.Location)

        ' Saving from the edit row with amount 3 and unit 2 (Bag) replaces the M002 line instead
        ' of adding one.
        r = site.PostBack(editUrl, html, "btnSaveMaterial", Values("txtAmount", "3", "ddlUnit", "2"))
        Assert.Equal(HttpStatusCode.Found, r.Status)
        Assert.Equal({"M001|2.00|Kilogram", "M002|3.00|Bag"}, Site.Lines(site.GetPage(url)))
    End Sub

    <Fact>
    Sub DeleteLines_RemovesCheckedLines()
        Dim url As String = WaitDocument(Site.NewStaff(1))
        AddLine(url, "M001", "1")
        AddLine(url, "M002", "2")
        AddLine(url, "M003", "3")
        Dim html As String = site.GetPage(url)
        ' Fields skips checkboxes, so nothing is checked and the delete is refused.
        Dim r As Site.Reply = site.PostBack(url, html, "btnDelete")
        Assert.Equal("Please select the material lines to delete", Site.Span(r.Html, "msgResponse"))

        ' Each line's checkbox value is its line ID. Posting the first and third IDs joined by a
        ' comma, as a form field repeated under one name is read, leaves only M002.
        Dim ids = Regex.Matches(html, "name=""chk"" value=""(\d+)""").Select(Function(m) m.Groups(1).Value).ToList()
        r = site.PostBack(url, html, "btnDelete", Values("chk", ids(0) & "," & ids(2)))
        Assert.Equal(HttpStatusCode.Found, r.Status)
        Assert.Equal({"M002|2.00|Kilogram"}, Site.Lines(site.GetPage(url)))
    End Sub

    <Fact>
    Sub Approve_LowersStockOfFromInventory()
        Dim staff As Integer = Site.NewStaff(1)
        Dim url As String = WaitDocument(staff)
        ' Stock is read before the line is added, so the approval must lower it by exactly the one
        ' unit in the line.
        Dim before As Decimal = Stock(url, "M002")
        AddLine(url, "M002", "1")
        Dim r As Site.Reply = Approve(url)
        Assert.Equal(HttpStatusCode.Found, r.Status)
        Dim html As String = site.GetPage(url)
        Assert.Equal("Approve", Site.Span(html, "lbDocumentStatus"))
        ' Names are shown as first name, two spaces, then last name, so the new staff appears as
        ' "Test  Staff" plus the staff number.
        Assert.Contains("Approve by: </span><span>Test  Staff" & staff, html)
        Assert.Equal(before - 1, Stock(url, "M002"))
    End Sub

    <Fact>
    Sub Approve_ShortStockFollowsProperty()
        Dim url As String = WaitDocument(Site.NewStaff(1))
        ' An amount of 100000 is more than the stock. With the property off, approval returns a
        ' 200 that opens the stock window and leaves the document at Wait.
        AddLine(url, "M001", "100000")
        Dim r As Site.Reply = Approve(url)
        Assert.Equal(HttpStatusCode.OK, r.Status)
        Assert.Contains("window.open('MaterialInSockForTransfer.aspx?Action=1", r.Html)
        Assert.Equal("Wait", Site.Span(site.GetPage(url), "lbDocumentStatus"))
        Try
            Site.Scalar("UPDATE property SET AllowTranferWhenNoMaterialInStock=1")
            Assert.Equal(HttpStatusCode.Found, Approve(url).Status)
            Assert.Equal("Approve", Site.Span(site.GetPage(url), "lbDocumentStatus"))
        Finally
            ' The property is reset in Finally so that later tests see the short-stock refusal
            ' again, even if an assertion fails.
            Site.Scalar("UPDATE property SET AllowTranferWhenNoMaterialInStock=0")
        End Try
    End Sub

    <Fact>
    Sub Approve_RefusesFutureDateAndDocumentWithoutLines()
        Dim url As String = WaitDocument(Site.NewStaff(1))
        ' With no lines, approval only raises an alert.
        Dim r As Site.Reply = Approve(url)
        Assert.Contains("alert('Please add materials before approving the document')", r.Html)

        Dim tomorrow As Date = Today.AddDays(1)
        ' A document dated tomorrow, with a line added, is refused for its date alone and stays at
        ' Wait.
        url = WaitDocument(Site.NewStaff(1), Values("RdoDocs_DdlDay", tomorrow.Day, "RdoDocs_DdlMonth", tomorrow.Month, "RdoDocs_DdlYear", tomorrow.Year))
        AddLine(url, "M002", "1")
        r = Approve(url)
        Assert.Equal("The document date is after today: it can not be approved", Site.Span(r.Html, "msgResponse"))
        Assert.Equal("Wait", Site.Span(site.GetPage(url), "lbDocumentStatus"))
    End Sub

    <Fact>
    Sub Cancel_MarksCancelledAndGivesStockBack()
        Dim staff As Integer = Site.NewStaff(1)
        Dim url As String = WaitDocument(staff)
        ' Approving lowers M003 by 2, and cancelling the approved document must bring the stock
        ' back to its starting value.
        Dim before As Decimal = Stock(url, "M003")
        AddLine(url, "M003", "2")
        Approve(url)
        Assert.Equal(before - 2, Stock(url, "M003"))
        Dim r As Site.Reply = site.PostBack(url, site.GetPage(url), "btnCancelDocment")
        Assert.Equal(HttpStatusCode.Found, r.Status)
        Dim html As String = site.GetPage(url)
        Assert.Equal("Cancel", Site.Span(html, "lbDocumentStatus"))
        Assert.Contains("Cancel by: </span><span>Test  Staff" & staff, html)
        Assert.Equal(before, Stock(url, "M003"))
    End Sub

    <Fact>
    Sub FromRequest_CopiesRequestLinesAndInventory()
        Dim staff As Integer = Site.NewStaff(1)
        ' Action=4 builds a new draft from request document 2. Its to-inventory and lines are
        ' copied, and RefDocumentID points back to 2. Each line is checked as code:amount:unit ID,
        ' for example "M001:10.0000:1".
        Dim r As Site.Reply = site.Send(Site.PageUrl(staff, "&Action=4&DocumentID=2&DocumentShopID=2&DocumentStatus=2&RefDocumentShopID=2"))
        Assert.Equal(HttpStatusCode.Found, r.Status)
        Assert.Contains("Action=2", r.Location)
        Dim html As String = site.GetPage(r.Location)
        Assert.Equal("Draft", Site.Span(html, "lbDocumentStatus"))
        Assert.Equal("2", Site.Fields(html)("ddlToInv"))
        Dim id As Integer = Site.Fields(html)("hdfDocumentID")
        Assert.Equal(2, Site.Scalar("SELECT RefDocumentID FROM document WHERE DocumentID=@p0", id))
        Assert.Equal("M001:10.0000:1,M003:1.0000:4", CStr(Site.Scalar("SELECT GROUP_CONCAT(m.MaterialCode, ':', d.Amount, ':', d.UnitLargeID ORDER BY d.DocDetailID) FROM docdetail d " &
            "INNER JOIN material m ON m.MaterialID=d.MaterialID WHERE d.DocumentID=@p0", id)))

        ' The same request with status 1 in the URL is refused with the status-changed message.
        r = site.Send(Site.PageUrl(staff, "&Action=4&DocumentID=2&DocumentShopID=2&DocumentStatus=1&RefDocumentShopID=2"))
        Assert.Equal(HttpStatusCode.OK, r.Status)
        Assert.Equal("The status of the request document has changed", Site.Span(r.Html, "msgResponse"))
    End Sub

    <Fact>
    Sub LoadDocument_ShowsLinesAndNamesAndCopiesOldLines()
        Dim staff As Integer = Site.NewStaff(1)
        Dim oldUrl As String = WaitDocument(staff)
        AddLine(oldUrl, "M001", "4")
        Dim oldForm As Dictionary(Of String, String) = Site.Fields(site.GetPage(oldUrl))
        ' A different, newly signed-in staff opens the old document through Action=2 and sees its
        ' lines and the original staff as creator and updater.
        Dim html As String = site.GetPage(Site.PageUrl(Site.NewStaff(1), "&Action=2&DocumentID=" & oldForm("hdfDocumentID") & "&DocumentShopID=1"))
        Assert.Equal({"M001|4.00|Kilogram"}, Site.Lines(html))
        Assert.Contains("Created by: </span><span>Test  Staff" & staff, html)
        Assert.Contains("Updated by: </span><span>Test  Staff" & staff, html)

        ' NewStaff signed in as the other staff, so the original staff signs in again before
        ' creating.
        site.SignIn(staff)
        Dim newUrl As String = CreateDocument(staff)
        ' The OldDocumentID parameters copy the old lines into the new document, which keeps its
        ' own ID.
        html = site.GetPage(newUrl & "&OldDocumentID=" & oldForm("hdfDocumentID") & "&OldDocumentShopID=1")
        Assert.Equal({"M001|4.00|Kilogram"}, Site.Lines(html))
        Assert.NotEqual(oldForm("hdfDocumentID"), Site.Fields(html)("hdfDocumentID"))
    End Sub

    <Fact>
    Sub ChangeFromInventory_ListsOtherInventories()
        Dim url As String = CreateDocument(Site.NewStaff(1))
        ' Choosing inventory 2 as the source lists the other two inventories as destinations.
        Dim r As Site.Reply = site.PostBack(url, site.GetPage(url), "ddlInv", Values("ddlInv", "2"))
        Assert.Equal({"Select:", "Head Office Store", "Branch Bar"}, Site.Options(r.Html, "ddlToInv"))
    End Sub

    <Fact>
    Sub HelperWindows_OpenWithDocumentIds()
        Dim url As String = WaitDocument(Site.NewStaff(1))
        Dim html As String = site.GetPage(url)
        Dim ids As String = "DocumentID=" & Site.Fields(html)("hdfDocumentID") & "&DocumentShopID=1"
        ' Each pair is a button name and the start of the window.open URL it must emit. All
        ' buttons are posted from the same page HTML.
        For Each pair In {({"btnSeachDocument", "SearchTranferOrRequestDocument.aspx?RequestFormID=TransferOutDocument&" & ids & "&selInvID=1&selToInvID=2"}),
                          ({"btnSearchRequestDocument", "SearchTranferOrRequestDocument.aspx?Action=4&RequestFormID=TransferDocument&" & ids & "&selInvID=1&selToInvID=2"}),
                          ({"btnSearchMaterial", "SearchMaterials.aspx?Action=2&RequestFormID=TransferOutDocument&" & ids}),
                          ({"btnCreateDocumentfromTemplate", "SearchDocumentTemplate.aspx?Action=5&RequestFormID=TransferOutDocument&" & ids & "&selInvID=1&selToInvID=2"}),
                          ({"btnPrint", "Report/CrDocRequestAndTransfer.aspx?docID=" & Site.Fields(html)("hdfDocumentID") & "&docShopID=1&docTypeID=6"})}
            Assert.Contains("window.open('" & pair(1), site.PostBack(url, html, pair(0)).Html)
        Next
        ' A quote placed in the Action value comes back URL-encoded as %27 inside the window.open
        ' script.
        Dim quoted As String = url.Replace("Action=2", "Action=2'")
        Assert.Contains("window.open('SearchMaterials.aspx?Action=2%27&", site.PostBack(quoted, site.GetPage(quoted), "btnSearchMaterial").Html)
        Try
            ' With the print property at 0, the print button opens the other report page; Finally
            ' restores 1.
            Site.Scalar("UPDATE property SET PrintDefaultCystalOrPrintOtherCystal=0")
            Assert.Contains("window.open('Report/CRReportTransferDocument.aspx?viewRPT=3&" & ids & "&selInvID=1&selToInvID=2", site.PostBack(url, html, "btnPrint").Html)
        Finally
            Site.Scalar("UPDATE property SET PrintDefaultCystalOrPrintOtherCystal=1")
        End Try
    End Sub

    <Fact>
    Sub BakeryTransfer_ShowsBakeryTitle()
        ' RequestDocumentTypeID 1002 shows the Thai bakery title even with LangID 2.
        Dim html As String = site.GetPage(Site.PageUrl(Site.NewStaff(1), "", 2, 1002))
        Assert.Equal("เอกสารโอนเบเกอรี", Site.Span(html, "lt"))
    End Sub
End Class
