Imports MySql.Data.MySqlClient

''ไคลเอนต์ HTTP ของเว็บที่รันอยู่ (start.sh) และฐานข้อมูลของเว็บ
Public Class Site
    Public Const BaseUrl As String = "http://127.0.0.1:8080/"
    Public Const ConnectionString As String = "server=127.0.0.1;port=3306;database=inventory;uid=inventory;pwd=inventory;SslMode=None"
    ''' <summary>
    ''' A single client per Site instance, so the session cookie set by SignIn is sent with every
    ''' later request from the same instance.
    ''' </summary>
    Dim client As HttpClient

    Public Class Reply
        Public Status As HttpStatusCode
        Public Location As String
        Public Html As String
    End Class

    Public Sub New()
        ' Redirects are not followed, so callers see the 302 status and its Location instead of
        ' the target page.
        client = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer})
        client.BaseAddress = New Uri(BaseUrl)
    End Sub

    ''เข้าสู่ระบบเป็นพนักงาน staffID ที่ stubs/logout.aspx
    Public Sub SignIn(ByVal staffID As Integer)
        ' The integer staffID becomes the form value; the cookies from the reply are kept in the
        ' handler's container.
        Send("logout.aspx", New Dictionary(Of String, String) From {{"user", staffID}})
    End Sub

    ''URL ของหน้าแบบที่ส่วนอื่นของโปรแกรมเปิด
    Public Shared Function PageUrl(ByVal staffID As Integer, ByVal extra As String, Optional ByVal langID As Integer = 2, Optional ByVal requestTypeID As Integer = 17, Optional ByVal roleID As Integer = 1) As String
        ' The extra text is appended raw, so it must start with "&". For example, PageUrl(5, "")
        ' gives LangID=2, StaffID=5, StaffRoleID=1, DocumentTypeID=6, RequestDocumentTypeID=17 and
        ' InvenID=1.
        Return "TransferOutDocument.aspx?LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & roleID & "&DocumentTypeID=6&RequestDocumentTypeID=" & requestTypeID & "&InvenID=1" & extra
    End Function

    Public Function Send(ByVal url As String, Optional ByVal form As Dictionary(Of String, String) = Nothing) As Reply
        Dim response As HttpResponseMessage
        ' A GET is sent without a form, and a form-urlencoded POST is sent with one. Both block on
        ' .Result.
        If form Is Nothing Then
            response = client.GetAsync(url).Result
        Else
            response = client.PostAsync(url, New FormUrlEncodedContent(form)).Result
        End If
        Dim location As String = Nothing
        If response.Headers.Location IsNot Nothing Then
            ' The leading slash is trimmed so a Location can be passed back to Send relative to
            ' BaseUrl, or compared with "logout.aspx".
            location = response.Headers.Location.OriginalString.TrimStart("/"c)
        End If
        Return New Reply With {.Status = response.StatusCode, .Location = location, .Html = response.Content.ReadAsStringAsync().Result}
    End Function

    Public Function GetPage(ByVal url As String) As String
        Dim r As Reply = Send(url)
        ' Any redirect or error status fails the calling test here.
        Assert.Equal(HttpStatusCode.OK, r.Status)
        Return r.Html
    End Function

    ''post-back ของ control target ด้วยค่าของฟอร์มในหน้า html แทนที่ด้วย values
    Public Function PostBack(ByVal url As String, ByVal html As String, ByVal target As String, Optional ByVal values As Dictionary(Of String, String) = Nothing) As Reply
        ' Imitates a WebForms post-back: every field currently on the page, hidden state included,
        ' is sent back. The event target is set to the control, and the given values override
        ' fields of the same name.
        Dim form As Dictionary(Of String, String) = Fields(html)
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        If values IsNot Nothing Then
            For Each pair In values
                form(pair.Key) = pair.Value
            Next
        End If
        Return Send(url, form)
    End Function

    Public Shared Function Fields(ByVal html As String) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        ' Checkbox inputs are skipped, so they post as unchecked unless the caller adds them. An
        ' input without a value attribute gets "" because the failed match's group is empty, and a
        ' later duplicate name overwrites an earlier one.
        For Each m As Match In Regex.Matches(html, "<input[^>]*>")
            Dim name As Match = Regex.Match(m.Value, "name=""([^""]*)""")
            If name.Success AndAlso Not m.Value.Contains("type=""checkbox""") Then
                form(name.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        ' A select counts only when an option carries exactly selected="selected" before value;
        ' with no such option the field is left out of the form.
        For Each m As Match In Regex.Matches(html, "<select name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim selected As Match = Regex.Match(m.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If selected.Success Then form(m.Groups(1).Value) = WebUtility.HtmlDecode(selected.Groups(1).Value)
        Next
        For Each m As Match In Regex.Matches(html, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value).Trim()
        Next
        Return form
    End Function

    Public Shared Function Span(ByVal html As String, ByVal id As String) As String
        ' The id goes into the pattern unescaped. The lazy match stops at the first closing span,
        ' and "" is returned when nothing matches.
        Return Regex.Match(html, "id=""" & id & """[^>]*>(.*?)</span>", RegexOptions.Singleline).Groups(1).Value
    End Function

    Public Shared Function Options(ByVal html As String, ByVal id As String) As List(Of String)
        Dim list As String = Regex.Match(html, "<select name=""" & id & """.*?</select>", RegexOptions.Singleline).Value
        ' Returns the option texts, not their values, in page order.
        Return Regex.Matches(list, "<option[^>]*>([^<]*)</option>").Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ''รายการวัตถุดิบที่แสดง: รหัส|จำนวน|หน่วย
    Public Shared Function Lines(ByVal html As String) As List(Of String)
        ' Tied to the exact row markup. The left-aligned cell, possibly a link, gives the code;
        ' the next cell is skipped; then the amount and unit cells follow, for example
        ' "M001|2.00|Kilogram".
        Return Regex.Matches(html, "<td style=""text-align:left;"">(?:<a[^>]*>)?([^<]*)(?:</a>)?</td> <td[^>]*>[^<]*</td><td[^>]*>([^<]*)</td><td[^>]*>([^<]*)</td>").
            Select(Function(m) m.Groups(1).Value & "|" & m.Groups(2).Value & "|" & m.Groups(3).Value).ToList()
    End Function

    Public Shared Function Scalar(ByVal sql As String, ParamArray values() As Object) As Object
        Using cnn As New MySqlConnection(ConnectionString)
            cnn.Open()
            Dim cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''พนักงานใหม่ของ role ให้แต่ละเทสต์มีเอกสารที่ทำงานอยู่ของตัวเอง และเข้าสู่ระบบเป็นพนักงานนั้น
    Public Function NewStaff(ByVal roleID As Integer) As Integer
        ' The new ID is the current MAX(StaffID) + 1, so a maximum of 40 gives staff 41 with names
        ' 'Test' and 'Staff41'. The second query reads it back, which relies on the tests running
        ' one at a time.
        Scalar("INSERT INTO staffs SELECT MAX(StaffID) + 1, @p0, 'Test', CONCAT('Staff', MAX(StaffID) + 1) FROM staffs", roleID)
        Dim staffID As Integer = Scalar("SELECT MAX(StaffID) FROM staffs")
        SignIn(staffID)
        Return staffID
    End Function
End Class
