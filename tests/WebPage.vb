''' <summary>
''' The page as a browser sees it: its HTML and its form's fields (disabled ones left out, as a browser
''' leaves them out), which a postback sends back with __VIEWSTATE and __EVENTVALIDATION among them.
''' </summary>
Public Class WebPage
    Public ReadOnly Url As String
    Public ReadOnly Html As String
    Public ReadOnly Fields As New NameValueCollection()

    Shared Sub New()
        ServicePointManager.MaxServicePointIdleTime = Threading.Timeout.Infinite
    End Sub

    Private Sub New(url As String, html As String)
        Me.Url = url
        Me.Html = html
        For Each input As Match In Regex.Matches(html, "<input\b[^>]*>")
            Dim type As String = Attribute(input.Value, "type")
            If Attribute(input.Value, "disabled") IsNot Nothing OrElse type = "submit" Then Continue For
            If type = "checkbox" AndAlso Attribute(input.Value, "checked") Is Nothing Then Continue For
            Fields(Attribute(input.Value, "name")) = If(Attribute(input.Value, "value"), If(type = "checkbox", "on", ""))
        Next
        For Each selectBox As Match In Regex.Matches(html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            If Attribute(selectBox.Groups(1).Value, "disabled") IsNot Nothing Then Continue For
            Dim selected As Match = Regex.Match(selectBox.Groups(2).Value, "<option\b[^>]*selected[^>]*>")
            If Not selected.Success Then selected = Regex.Match(selectBox.Groups(2).Value, "<option\b[^>]*>")
            Fields(Attribute(selectBox.Groups(1).Value, "name")) = Attribute(selected.Value, "value")
        Next
    End Sub

    Private Shared Function Attribute(tag As String, name As String) As String
        Dim found As Match = Regex.Match(tag, "\s" & name & "(?:=""([^""]*)"")?[\s/>]")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    ''' <summary>
    ''' The opening tag of the element with this id.
    ''' </summary>
    Public Function Tag(id As String) As String
        Return Regex.Match(Html, "<\w+\b[^>]*\sid=""" & id & """[^>]*>").Value
    End Function

    Public Function Text(id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "\sid=""" & id & """[^>]*>([^<]*)<").Groups(1).Value)
    End Function

    Public Function Value(id As String) As String
        Return If(Attribute(Tag(id), "value"), "")
    End Function

    Public Function IsDisabled(id As String) As Boolean
        Return Attribute(Tag(id), "disabled") IsNot Nothing
    End Function

    ''' <summary>
    ''' The texts of the audit grid's rows on its current page.
    ''' </summary>
    Public Function GridRows() As List(Of String)
        Dim grid As String = Html.Substring(Html.IndexOf("id=""RadGrid2"""))
        Return Regex.Matches(grid, "<tr>\s*<td\b(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().Select(Function(row) Regex.Replace(row.Groups(1).Value, "<[^>]*>|\s+", " ")).ToList()
    End Function

    Public Shared Function Open(url As String) As WebPage
        Return Send(url, Nothing)
    End Function

    ''' <summary>
    ''' Posts the form back to the page. Changes are pairs of a field's name and its new value; Nothing
    ''' leaves the field out (an unticked box). A clicked submit button is passed as one of them.
    ''' </summary>
    Public Function Post(eventTarget As String, eventArgument As String, ParamArray changes As String()) As WebPage
        Dim form As New NameValueCollection(Fields)
        form("__EVENTTARGET") = eventTarget
        form("__EVENTARGUMENT") = eventArgument
        For index As Integer = 0 To changes.Length - 1 Step 2
            form.Remove(changes(index))
            If changes(index + 1) IsNot Nothing Then form(changes(index)) = changes(index + 1)
        Next
        Dim action As String = Attribute(Regex.Match(Html, "<form\b[^>]*>").Value, "action")
        Return Send(New Uri(New Uri(Url), action).ToString(), String.Join("&", form.AllKeys.Select(Function(key) key & "=" & Uri.EscapeDataString(form(key)))))
    End Function

    Private Shared Function Send(url As String, body As String) As WebPage
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        ' Mono leaves a timer pending for each of these timeouts (and for the shared idle time, set once
        ' in Shared Sub New), and exits with status 1 when its timer thread is aborted mid-sort.
        request.Timeout = Threading.Timeout.Infinite
        request.ReadWriteTimeout = Threading.Timeout.Infinite
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        Try
            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                Return New WebPage(url, reader.ReadToEnd())
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Using reader As New StreamReader(ex.Response.GetResponseStream())
                Throw New Exception(ex.Message & ": " & Regex.Replace(reader.ReadToEnd(), "<[^>]*>|\s+", " "))
            End Using
        End Try
    End Function
End Class
