' Test support shared by the Visual Basic parts' tests: a browser-like client of the running site (cookies,
' forms and postbacks) and direct access to its database.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports MySqlConnector

Namespace Global.DnnSite.Tests
    ''' <summary>
    ''' One instance acts as a single browser: a cookie jar plus the last response; Submit and
    ''' PostMultipart rebuild the form from Html, so a page must be fetched first. The shared
    ''' members reach the site and its database without an instance.
    ''' </summary>
    Public Class SiteClient
        Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8081")
        Public Shared ReadOnly SiteDir As String = If(Environment.GetEnvironmentVariable("SITE_DIR"), "")
        ''' <summary>
        ''' Allow User Variables lets SQL text use @ variables that are not bound as parameters.
        ''' </summary>
        Public Shared ReadOnly ConnectionString As String = "Server=127.0.0.1;Port=" & If(Environment.GetEnvironmentVariable("DB_PORT"), "3307") & ";Database=dnn;User ID=dnn;Password=dnn;Allow User Variables=true"

        ''' <summary>
        ''' Shared by every request of this instance, so a session set by Login carries over to
        ''' later calls.
        ''' </summary>
        Private ReadOnly cookies As New CookieContainer()
        ''' <summary>
        ''' Html, Url, Status, Headers and Body describe the last response; Html is set only when a
        ''' response is not followed as a redirect.
        ''' </summary>
        Public Property Html As String
        Public Property Url As String
        Public Property Status As Integer
        Public Property Headers As WebHeaderCollection
        Public Property Body As Byte()
        ''' <summary>The User-Agent header sent, as a browser's (none when Nothing).</summary>
        Public Property UserAgent As String

        ''' <summary>
        ''' Loads the login page first so Submit has its hidden fields, then posts with cmdLogin;
        ''' returns Me so a call can be chained onto New SiteClient().
        ''' </summary>
        Public Function Login(user As String, password As String) As SiteClient
            [Get]("/Login.aspx")
            Submit("cmdLogin", New Dictionary(Of String, String) From {{"txtUsername", user}, {"txtPassword", password}})
            Return Me
        End Function

        Public Function [Get](address As String) As String
            Return Send("GET", address, Nothing, Nothing)
        End Function

        ''' <summary>Posts the current page's form back with the given fields changed; eventTarget is a button's name or a __doPostBack target.</summary>
        Public Function Submit(eventTarget As String, Optional changes As IDictionary(Of String, String) = Nothing, Optional asButton As Boolean = True) As String
            ' Starts from every field the current page's form would post, with the changes
            ' applied.
            Dim fields As Dictionary(Of String, String) = Changed(changes)
            If eventTarget IsNot Nothing Then
                ' With asButton False the post imitates __doPostBack; an image input is sent as
                ' name.x and name.y coordinates, as a browser sends clicks on one; any other
                ' button sends its name and value.
                If Not asButton Then
                    fields("__EVENTTARGET") = eventTarget
                    fields("__EVENTARGUMENT") = ""
                ElseIf Regex.IsMatch(Html, "<input[^>]*type=""image""[^>]*name=""" & Regex.Escape(eventTarget) & """") Then
                    fields(eventTarget & ".x") = "1"
                    fields(eventTarget & ".y") = "1"
                Else
                    fields(eventTarget) = ButtonValue(eventTarget)
                End If
            End If
            Dim body As New StringBuilder()
            For Each f As KeyValuePair(Of String, String) In fields
                ' Fields are joined in the dictionary's enumeration order, with keys and values
                ' URL-encoded.
                body.Append(If(body.Length = 0, "", "&")).Append(HttpUtility.UrlEncode(f.Key)).Append("="c).Append(HttpUtility.UrlEncode(f.Value))
            Next
            Return Send("POST", FormAction(), "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(body.ToString()))
        End Function

        ''' <summary>Posts the current page's form as multipart (file uploads) with one file.</summary>
        Public Function PostMultipart(eventTarget As String, changes As IDictionary(Of String, String), fileField As String, fileName As String, content As Byte()) As String
            Dim fields As Dictionary(Of String, String) = Changed(changes)
            ' The event target is always sent as a plain button's name and value here, never as
            ' __EVENTTARGET or image coordinates.
            If eventTarget IsNot Nothing Then fields(eventTarget) = ButtonValue(eventTarget)
            ' A new GUID on each call makes a boundary that the field values are unlikely to
            ' contain.
            Dim boundary As String = "----dnn" & Guid.NewGuid().ToString("N")
            Dim ms As New MemoryStream()
            Dim write As Action(Of String) = Sub(s)
                                                 Dim b As Byte() = Encoding.UTF8.GetBytes(s)
                                                 ms.Write(b, 0, b.Length)
                                             End Sub
            For Each f As KeyValuePair(Of String, String) In fields
                write("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & f.Key & """" & vbCrLf & vbCrLf & f.Value & vbCrLf)
            Next
            ' The file part comes after all the fields, and its bytes are written raw, without any
            ' text encoding.
            write("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
            ms.Write(content, 0, content.Length)
            ' The closing boundary carries a trailing "--" to end the body.
            write(vbCrLf & "--" & boundary & "--" & vbCrLf)
            Return Send("POST", FormAction(), "multipart/form-data; boundary=" & boundary, ms.ToArray())
        End Function

        ''' <summary>Sends a body of its own (an XML-RPC call, a handler's post) to an address.</summary>
        Public Function Post(address As String, contentType As String, content As Byte()) As String
            Return Send("POST", address, contentType, content)
        End Function

        Private Function Changed(changes As IDictionary(Of String, String)) As Dictionary(Of String, String)
            Dim fields As Dictionary(Of String, String) = FormFields(Html)
            If changes IsNot Nothing Then
                For Each c As KeyValuePair(Of String, String) In changes
                    ' A Nothing value removes the field, for example to leave a checkbox
                    ' unchecked; any other value replaces or adds it.
                    If c.Value Is Nothing Then fields.Remove(c.Key) Else fields(c.Key) = c.Value
                Next
            End If
            Return fields
        End Function

        Private Function FormAction() As String
            ' Uses the first form's action, HTML-decoded so that &amp; in its query becomes &;
            ' with no action, the post goes back to the current Url.
            Dim action As Match = Regex.Match(Html, "<form[^>]*action=""([^""]*)""")
            Dim target As String = If(action.Success, HttpUtility.HtmlDecode(action.Groups(1).Value), Url)
            If Not target.StartsWith("/") AndAlso Not target.StartsWith("http") Then target = New Uri(New Uri(Url), target).PathAndQuery
            Return target
        End Function

        Private Function ButtonValue(name As String) As String
            ' Takes the first input with that name; returns "" when there is none or it has no
            ' value attribute.
            Dim m As Match = Regex.Match(Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>")
            If Not m.Success Then Return ""
            Dim v As Match = Regex.Match(m.Value, "value=""([^""]*)""")
            Return If(v.Success, HttpUtility.HtmlDecode(v.Groups(1).Value), "")
        End Function

        Private Function Send(method As String, address As String, contentType As String, content As Byte()) As String
            ' At most ten requests in all, the first plus up to nine redirects; if every one
            ' redirects, the loop ends and throws.
            For hops As Integer = 0 To 9
                Dim req As HttpWebRequest = CType(WebRequest.Create(If(address.StartsWith("http"), address, BaseUrl & address)), HttpWebRequest)
                req.Method = method
                req.CookieContainer = cookies
                ' Redirects are followed by hand so that each hop's cookies land in the container
                ' and a POST can be turned into a GET.
                req.AllowAutoRedirect = False
                req.UserAgent = UserAgent
                ' 300000 ms is five minutes per request.
                req.Timeout = 300000
                If content IsNot Nothing Then
                    req.ContentType = contentType
                    Using s As Stream = req.GetRequestStream()
                        s.Write(content, 0, content.Length)
                    End Using
                End If
                Dim res As HttpWebResponse
                Try
                    res = CType(req.GetResponse(), HttpWebResponse)
                Catch ex As WebException When ex.Response IsNot Nothing
                    res = CType(ex.Response, HttpWebResponse)
                End Try
                Using res
                    Dim ms As New MemoryStream()
                    res.GetResponseStream().CopyTo(ms)
                    ' Status, Headers, Body and Url are overwritten on every hop, redirects
                    ' included.
                    Status = CInt(res.StatusCode)
                    Headers = res.Headers
                    Body = ms.ToArray()
                    Url = res.ResponseUri.ToString()
                    Dim location As String = res.Headers("Location")
                    If Status >= 300 AndAlso Status < 400 AndAlso location IsNot Nothing Then
                        ' Absolute and root-relative locations are used as they stand (Send adds
                        ' BaseUrl to the latter); any other is resolved against the response's
                        ' URI, and the next hop is a GET with no body.
                        address = If(location.StartsWith("http") OrElse location.StartsWith("/"), location, New Uri(res.ResponseUri, location).ToString())
                        method = "GET"
                        content = Nothing
                        Continue For
                    End If
                    ' The body is decoded as UTF-8 whatever charset the response declares.
                    Html = Encoding.UTF8.GetString(Body)
                    Return Html
                End Using
            Next
            Throw New InvalidOperationException("Too many redirects")
        End Function

        ''' <summary>The fields a browser would post from the page's form.</summary>
        Public Shared Function FormFields(page As String) As Dictionary(Of String, String)
            ' Skips what a browser would not post: inputs with no name; submit, image, button and
            ' file inputs; disabled inputs; and unchecked checkboxes and radios. A checkbox with
            ' no value posts "on", and a later field with the same name overwrites an earlier one.
            Dim fields As New Dictionary(Of String, String)()
            For Each m As Match In Regex.Matches(page, "<input[^>]*>", RegexOptions.IgnoreCase)
                Dim tag As String = m.Value
                Dim name As String = Attr(tag, "name"), type As String = If(Attr(tag, "type"), "text").ToLowerInvariant()
                ' Disabled inputs are detected only in the exact form disabled="disabled".
                If name Is Nothing OrElse type = "submit" OrElse type = "image" OrElse type = "button" OrElse type = "file" OrElse tag.Contains("disabled=""disabled""") Then Continue For
                If (type = "checkbox" OrElse type = "radio") AndAlso Not tag.Contains("checked") Then Continue For
                fields(name) = If(Attr(tag, "value"), If(type = "checkbox", "on", ""))
            Next
            For Each m As Match In Regex.Matches(page, "<textarea([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Dim name As String = Attr(m.Groups(1).Value, "name")
                Dim text As String = m.Groups(2).Value
                ' Drops one leading line break (CRLF, or else leading LF characters), as HTML
                ' parsing does with a textarea's content.
                If name IsNot Nothing Then fields(name) = HttpUtility.HtmlDecode(If(text.StartsWith(vbCrLf), text.Substring(2), text.TrimStart(ChrW(10))))
            Next
            For Each m As Match In Regex.Matches(page, "<select([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Dim name As String = Attr(m.Groups(1).Value, "name")
                ' Any select whose attributes contain "disabled" is skipped.
                If name Is Nothing OrElse m.Groups(1).Value.Contains("disabled") Then Continue For
                Dim options As MatchCollection = Regex.Matches(m.Groups(2).Value, "<option([^>]*)>", RegexOptions.IgnoreCase)
                For Each o As Match In options
                    ' Takes the first option marked selected; with none, a dropdown (no size
                    ' attribute) posts its first option, and a list box posts nothing.
                    If o.Groups(1).Value.Contains("selected") Then
                        fields(name) = Attr(o.Groups(1).Value, "value")
                        Exit For
                    End If
                Next
                If Not fields.ContainsKey(name) AndAlso options.Count > 0 AndAlso Not m.Groups(1).Value.Contains("size=") Then fields(name) = Attr(options(0).Groups(1).Value, "value")
            Next
            Return fields
        End Function

        Private Shared Function Attr(tag As String, name As String) As String
            ' Matches only when whitespace precedes the name and the value is in double quotes,
            ' ignoring case; the name is placed into the pattern unescaped. Returns Nothing when
            ' absent, so callers can supply defaults with If().
            Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""", RegexOptions.IgnoreCase)
            Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(1).Value), Nothing)
        End Function

        ''' <summary>The value of a &lt;select&gt; option by its text on the current page.</summary>
        Public Function OptionValue(selectName As String, text As String) As String
            ' Compares each option's decoded, trimmed text exactly; when the select is missing,
            ' the failed match's group is empty, so the result is Nothing.
            Dim sel As Match = Regex.Match(Html, "<select[^>]*name=""" & Regex.Escape(selectName) & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
            For Each o As Match In Regex.Matches(sel.Groups(1).Value, "<option[^>]*value=""([^""]*)""[^>]*>([^<]*)</option>")
                If HttpUtility.HtmlDecode(o.Groups(2).Value).Trim() = text Then Return HttpUtility.HtmlDecode(o.Groups(1).Value)
            Next
            Return Nothing
        End Function

        ''' <summary>The page (tabid) the installer made for a module definition, and the module on it.</summary>
        Public Shared Function PageOf(definitionFriendlyName As String) As Integer()
            Using c As New MySqlConnection(ConnectionString)
                c.Open()
                ' Picks the definition's lowest TabModuleID; with no row, Read returns False and
                ' GetInt32 throws.
                Dim cmd As New MySqlCommand("SELECT tm.TabID, tm.ModuleID FROM TabModules tm JOIN Modules m ON m.ModuleID = tm.ModuleID JOIN ModuleDefinitions d ON d.ModuleDefID = m.ModuleDefID WHERE d.FriendlyName = @n ORDER BY tm.TabModuleID LIMIT 1", c)
                cmd.Parameters.AddWithValue("@n", definitionFriendlyName)
                Using r As MySqlDataReader = cmd.ExecuteReader()
                    r.Read()
                    Return New Integer() {r.GetInt32(0), r.GetInt32(1)}
                End Using
            End Using
        End Function

        Public Shared Function Sql(text As String, ParamArray values As Object()) As Object
            Using c As New MySqlConnection(ConnectionString)
                c.Open()
                Dim cmd As New MySqlCommand(text, c)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Function
    End Class
End Namespace
