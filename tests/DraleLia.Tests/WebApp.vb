Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>Starts the program with start.sh unless it runs already (test.sh starts it) and drives its pages over HTTP.</summary>
Public Class WebApp
    ''' <summary>
    ''' The flag is shared by all instances, so at most one start is attempted per test run.
    ''' </summary>
    Private Shared started As Boolean
    Private ReadOnly cookies As New CookieContainer()
    Public Property Html As String = ""
    Public Property Url As Uri

    ''' <summary>
    ''' The port comes from WEB_PORT and falls back to 8088.
    ''' </summary>
    Public Shared ReadOnly Property BaseUrl As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("WEB_PORT"), "8088") & "/"

    Public Sub New()
        ' The lock stops parallel test classes from starting the program twice. A server already
        ' listening is reused, and start.sh must exit 0 or the constructor throws.
        SyncLock GetType(WebApp)
            If Not started AndAlso Not Listening() Then
                Dim run = Process.Start(New ProcessStartInfo("bash", "start.sh detach") With {
                    .WorkingDirectory = Root, .UseShellExecute = False})
                run.WaitForExit()
                If run.ExitCode <> 0 Then Throw New Exception("start.sh failed")
                started = True
            End If
        End SyncLock
    End Sub

    Private Shared Function Listening() As Boolean
        Try
            ' A refused connection raises SocketException and means that nothing listens yet.
            Using c As New Sockets.TcpClient("127.0.0.1", New Uri(BaseUrl).Port)
                Return True
            End Using
        Catch ex As Sockets.SocketException
            Return False
        End Try
    End Function

    Public Function [Get](path As String) As String
        ' The path is resolved against BaseUrl, and a body of Nothing makes Send use GET.
        Return Send(New Uri(New Uri(BaseUrl), path), Nothing)
    End Function

    ''' <summary>Posts the page's form back with its view state and fields; names match the whole name or its last part after "$".
    ''' With upload the form goes as multipart/form-data, carrying Content as the file Name in the file field Field.</summary>
    Public Function Submit(Optional fields As Dictionary(Of String, String) = Nothing, Optional button As String = Nothing,
                           Optional eventTarget As String = Nothing, Optional eventArgument As String = "",
                           Optional upload As (Field As String, Name As String, Content As String) = Nothing) As String
        ' Values are gathered as a browser would send them: all named inputs except buttons, and
        ' only the checked checkboxes and radios. A checked box with no value sends "on".
        Dim values As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attr(m.Value, "name"), type = If(Attr(m.Value, "type"), "text").ToLower()
            If name Is Nothing OrElse type = "submit" OrElse type = "button" OrElse type = "image" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not m.Value.Contains("checked") Then Continue For
            values(name) = If(Attr(m.Value, "value"), If(type = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Value, "name")
            If name IsNot Nothing Then values(name) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' A select sends its selected option, or failing that its first option.
        For Each m As Match In Regex.Matches(Html, "<select\b[^>]*>.*?</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Value, "name")
            Dim opt = Regex.Match(m.Value, "<option[^>]*selected[^>]*>", RegexOptions.IgnoreCase)
            If Not opt.Success Then opt = Regex.Match(m.Value, "<option[^>]*>", RegexOptions.IgnoreCase)
            If name IsNot Nothing AndAlso opt.Success Then values(name) = Attr(opt.Value, "value")
        Next
        ' The caller's fields come last and override the page's values. Keys are resolved by
        ' FieldName, so "txtname" replaces "ctl00$Main$txtname", and unknown keys are added as
        ' given.
        If fields IsNot Nothing Then
            For Each f In fields
                values(FieldName(f.Key, values.Keys)) = f.Value
            Next
        End If
        ' Only the named button is sent, as when clicked; First throws if the page has no such
        ' input.
        If button IsNot Nothing Then
            Dim b = Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase).Cast(Of Match)().
                Select(Function(m) m.Value).First(Function(i) NameMatches(Attr(i, "name"), button))
            values(Attr(b, "name")) = If(Attr(b, "value"), "")
        End If
        ' These hidden fields carry postbacks raised by links and grids instead of buttons.
        If eventTarget IsNot Nothing Then
            values("__EVENTTARGET") = eventTarget
            values("__EVENTARGUMENT") = eventArgument
        End If
        Dim form = Regex.Match(Html, "<form\b[^>]*>", RegexOptions.IgnoreCase).Value
        ' The action of the first form is used, or the current address if it has none; both are
        ' resolved against Url.
        Dim action = WebUtility.HtmlDecode(If(Attr(form, "action"), Url.PathAndQuery))
        ' The default tuple has Field set to Nothing, so an upload happens only when one is
        ' passed. The file part is written last, after the other fields, and ends with the closing
        ' boundary.
        If upload.Field IsNot Nothing Then
            Dim boundary = Guid.NewGuid().ToString("N"), field = FieldName(upload.Field, values.Keys)
            values.Remove(field)
            Dim parts = values.Select(Function(v) "--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & v.Key & """" & vbCrLf & vbCrLf & v.Value & vbCrLf)
            Return Send(New Uri(Url, action), String.Concat(parts) & "--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & field & """; filename=""" & upload.Name & """" & vbCrLf &
                        "Content-Type: application/octet-stream" & vbCrLf & vbCrLf & upload.Content & vbCrLf & "--" & boundary & "--" & vbCrLf, "multipart/form-data; boundary=" & boundary)
        End If
        ' Values of Nothing are sent as empty.
        Dim body = String.Join("&", values.Select(Function(v) Uri.EscapeDataString(v.Key) & "=" & Uri.EscapeDataString(If(v.Value, ""))))
        Return Send(New Uri(Url, action), body)
    End Function

    ''' <summary>The code the page's captcha shows (its image is an SVG with the characters as text).</summary>
    Public Function CaptchaCode() As String
        ' The SVG comes from a base64 data URI in an img source, and its text elements are joined
        ' in document order.
        Dim svg = Encoding.UTF8.GetString(Convert.FromBase64String(Regex.Match(Html, "src=""data:image/svg\+xml;base64,([^""]+)""").Groups(1).Value))
        Return String.Concat(Regex.Matches(svg, "<text[^>]*>([^<]*)</text>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
    End Function

    ''' <summary>
    ''' "ctl00$Main$btnSave" matches "btnSave", but "btnSaveAll" does not.
    ''' </summary>
    Private Shared Function NameMatches(name As String, key As String) As Boolean
        Return name IsNot Nothing AndAlso (name = key OrElse name.EndsWith("$" & key))
    End Function

    Private Shared Function FieldName(key As String, names As IEnumerable(Of String)) As String
        Dim found = names.FirstOrDefault(Function(n) NameMatches(n, key))
        Return If(found, key)
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        ' Only quoted values, double or single, are read; the value is HTML-decoded.
        Dim m = Regex.Match(tag, "\b" & name & "\s*=\s*(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return WebUtility.HtmlDecode(If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value))
    End Function

    Private Function Send(target As Uri, body As String, Optional contentType As String = "application/x-www-form-urlencoded") As String
        Dim request = CType(WebRequest.Create(target), HttpWebRequest)
        ' The shared container keeps the session cookie across all requests of one instance.
        request.CookieContainer = cookies
        request.Timeout = 120000
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = contentType
            Dim bytes = Encoding.UTF8.GetBytes(body)
            Using s = request.GetRequestStream() : s.Write(bytes, 0, bytes.Length) : End Using
        End If
        Dim response As HttpWebResponse
        Try
            ' Error statuses such as 500 arrive as WebException with a response, which is read
            ' like any page so that Html shows it; failures without a response propagate.
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            ' ResponseUri is the address after redirects, which the tests check to see where a
            ' submit led.
            Url = response.ResponseUri
            Html = New StreamReader(response.GetResponseStream(), Encoding.UTF8).ReadToEnd()
        End Using
        Return Html
    End Function
End Class
