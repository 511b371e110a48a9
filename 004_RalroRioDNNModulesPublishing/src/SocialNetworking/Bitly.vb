Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml

Namespace SocialNetworking

    Public Class Bitly
        ''' <summary>
        ''' Returns the shortened URL when the service answers with status_code "200" and a data/url
        ''' element, and otherwise some form of the original URL. Any exception, whether from the
        ''' settings, the network or the XML parsing, is swallowed by the empty Catch.
        ''' </summary>
        Public Shared Function GetBitLyShortURL(ByVal url As String, ByVal PortalID As Integer) As String
            Dim ShortURL As String = url
            Try
                If (url.StartsWith("www.")) Then
                    url = "http://" & url
                End If
                Dim gs As RalroRio.DNN.Modules.Publishing.DAL.ControllerGlobalSettings = New RalroRio.DNN.Modules.Publishing.DAL.ControllerGlobalSettings
                Dim BitLyAPIKey As String = gs.GetGlobalSettingLogical(PortalID, Common.GlobalSettingsKeys.BitlyAPIKey)
                Dim BitLyLogin As String = gs.GetGlobalSettingLogical(PortalID, Common.GlobalSettingsKeys.BitlyLogin)
                Dim fmtBitLyURL As String = gs.GetGlobalSettingLogical(PortalID, Common.GlobalSettingsKeys.BitlyURL)
                ' The template from settings takes {0} as login, {1} as API key and {2} as the
                ' target URL, encoded by oAuth.EncodeForUrl so it survives as one query value.
                Dim BitLyURL As String = String.Format(fmtBitLyURL, BitLyLogin, BitLyAPIKey, oAuth.EncodeForUrl(url))

                ' XmlTextReader fetches the URL itself. DTD processing is prohibited, so a reply
                ' that carries a DTD throws and ends in the outer Catch.
                Using reader As XmlTextReader = New XmlTextReader(BitLyURL)
                reader.DtdProcessing = DtdProcessing.Prohibit
                Dim resultBuilder As New StringBuilder
                Dim resultWriter As StringWriter = New StringWriter(resultBuilder)
                'This table writes our the XML so we can read it as a string.
                Dim xmlWriter As XmlTextWriter = New XmlTextWriter(resultWriter)
                ' Copies the reply node by node into resultBuilder, so it can be reloaded as an
                ' XmlDocument and searched by tag name.
                While reader.Read()
                    xmlWriter.WriteNode(reader, True)
                End While

                Dim xmlResult As XmlDocument = New XmlDocument
                xmlResult.LoadXml(resultBuilder.ToString)
                If xmlResult.HasChildNodes Then
                    Dim response As XmlNodeList = xmlResult.GetElementsByTagName("response")
                    If response Is Nothing Then Return ""
                    ' Only the first "response" element is read. Among its direct children,
                    ' status_code gives the status and data gives the container of url. If there
                    ' is no data child, the response element itself is searched for url.
                    If response.Count > 0 Then
                        Dim xNode As XmlNode = response(0)
                        Dim xNode_data As XmlNode = xNode
                        Dim statusCode As String = ""
                        For Each xN As XmlNode In xNode.ChildNodes
                            If xN.Name = "status_code" Then
                                statusCode = xN.FirstChild.Value
                            End If
                            If xN.Name = "data" Then
                                xNode_data = xN
                            End If
                        Next
                        ' If the status is 200 but no url child exists, ShortURL keeps the
                        ' original input. Any other status, or a missing status_code, returns the
                        ' possibly prefixed url.
                        If statusCode = "200" Then
                            For Each xData As XmlNode In xNode_data.ChildNodes
                                If xData.Name = "url" Then
                                    ShortURL = xData.FirstChild.Value
                                End If
                            Next
                        Else
                            Return url
                        End If

                    End If

                End If
                End Using
            Catch ex As Exception
            End Try
            Return ShortURL
        End Function
    End Class


    Public Class oAuth

        ''' <summary>
        ''' Alphabet for CreateNonce: 62 letters and digits, so every nonce is safe in a header
        ''' without escaping.
        ''' </summary>
        Private Const ALPHANUMERIC As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        Private Const SignatureMethod As String = "HMAC-SHA1"
        Private Const oAuthVersion As String = "1.0"

        'Create current timestamp
        Public Shared Function CreateTimestamp() As Long

            Dim UtcDateTime As DateTime = DateTime.UtcNow
            Dim epochDateTime As New DateTime(1970, 1, 1)
            ' Seconds since 1970-01-01 in UTC. CType from Double to Long rounds to the nearest
            ' whole second instead of truncating.
            Dim timestamp As Long = CType((UtcDateTime - epochDateTime).TotalSeconds, Long)
            Return timestamp

        End Function

        'Create cryptographic nonce
        Public Shared Function CreateNonce() As String

            Dim nonceStr As New StringBuilder()
            Dim nonceRandom As New System.Security.Cryptography.RNGCryptoServiceProvider()

            ' Runs for i = 0 to 12, giving a 13-character nonce.
            For i As Integer = 0 To 12

                Dim buffer(3) As Byte
                nonceRandom.GetBytes(buffer)
                ' Four random bytes are read as an unsigned 32-bit number and reduced mod 62 to
                ' index the alphabet; for example, 4000000000 mod 62 = 36 gives "K".
                Dim index As Integer = CInt(BitConverter.ToUInt32(buffer, 0) Mod CUInt(ALPHANUMERIC.Length))
                nonceStr.Append(ALPHANUMERIC(index))

            Next

            Return nonceStr.ToString()

        End Function

        'Normalize url
        Public Shared Function NormalizeUrl(url As String) As String

            Dim parsedUri As Uri
            ' A relative or unparsable URL is returned unchanged.
            If Uri.TryCreate(url, UriKind.Absolute, parsedUri) Then

                Dim p As String = ""

                If (parsedUri.Scheme.Equals("http") And parsedUri.Port <> 80) _
                Or (parsedUri.Scheme.Equals("https") And parsedUri.Port <> 443) _
                Or (parsedUri.Scheme.Equals("ftp") And parsedUri.Port <> 21) Then _
                    p = ":" & parsedUri.Port

                ' Query and fragment are dropped here. Query values reach the signature as
                ' parameters instead, through NormalizeRequestParameters.
                url = parsedUri.Scheme & "://" & parsedUri.Host & p & parsedUri.AbsolutePath

            End If

            Return url

        End Function

        'Normalize request parameters
        Public Shared Function NormalizeRequestParameters(parameters As NameValueCollection) As String

            Dim sb As New StringBuilder()
            Dim p As New List(Of NameValuePair)

            Dim nvp As NameValuePair

            ' Values are encoded with EncodeForUrl, but names are used as they are. A key holding
            ' several values is read back comma-joined, so "a=1&a=2" becomes the single pair
            ' a=1%2C2.
            For Each k As String In parameters.AllKeys

                Dim v As String = EncodeForUrl(parameters(k))

                nvp = New NameValuePair
                nvp.Name = k
                nvp.Value = v

                ' List.Contains uses NameValuePair.Equals, so only a repeat of both name and value
                ' is rejected.
                If p.Contains(nvp) Then Throw New ArgumentException("Cannot add duplicate parameters")

                p.Add(nvp)

            Next

            ' String.CompareOrdinal uses raw character codes rather than the current culture's rules,
            ' and that is the order the signature base receives.
            p.Sort(New Comparison(Of NameValuePair)(AddressOf MySortFunction))

            For Each nvp In p
                sb.Append(nvp.Name & "=" & nvp.Value)
                ' IndexOf also relies on NameValuePair.Equals. Because duplicates were rejected
                ' above, each pair's index is unique, so "&" goes between pairs and never after
                ' the last one.
                If p.IndexOf(nvp) < p.Count - 1 Then sb.Append("&")
            Next

            Return sb.ToString()

        End Function

        'Sort name/value pairs
        Public Shared Function MySortFunction(left As NameValuePair, right As NameValuePair) As Integer

            ' Pairs sort by name first and by value only when names tie, both ordinally. For
            ' example, "oauth_nonce" sorts before "status", and "Z" sorts before "a".
            If left.Name.Equals(right.Name) Then
                Return String.CompareOrdinal(left.Value, right.Value)
            Else
                Return String.CompareOrdinal(left.Name, right.Name)
            End If

        End Function

        'Concat request elements
        Public Shared Function ConcatenateRequestElements(method As String, url As String, parameters As String) As String

            ' Both parts are escaped again even though the parameter values are already encoded,
            ' as the OAuth signature base requires. For example, "status=a%20b" becomes
            ' "status%3Da%2520b".
            url = Uri.EscapeDataString(url)
            parameters = Uri.EscapeDataString(parameters)

            Dim sb As New StringBuilder()
            sb.Append(method.ToUpper()).Append("&")
            sb.Append(url).Append("&")
            sb.Append(parameters)

            Return sb.ToString()

        End Function

        'Create request signature
        Public Shared Function CreateSignature(signatureBase As String, consumerSecret As String, tokenSecret As String) As String

            ' With no token secret, the key is the escaped consumer secret followed by a bare "&".
            If tokenSecret Is Nothing Then tokenSecret = String.Empty

            consumerSecret = Uri.EscapeDataString(consumerSecret)
            tokenSecret = Uri.EscapeDataString(tokenSecret)

            Dim signatureKey As String = consumerSecret & "&" & tokenSecret
            Dim key As Byte() = Text.Encoding.UTF8.GetBytes(signatureKey)

            Dim hmac As New System.Security.Cryptography.HMACSHA1(key)

            ' Every part of the base except the method comes out of Uri.EscapeDataString, so it is
            ' ASCII and the ASCII encoding loses nothing.
            Dim data As Byte() = Text.ASCIIEncoding.ASCII.GetBytes(signatureBase)
            Dim hash As Byte() = hmac.ComputeHash(data)

            Dim signatureString As String = Convert.ToBase64String(hash)
            ' Base64 can contain "+", "/" and "=". Escaping turns these into %2B, %2F and %3D, so
            ' the signature can be quoted in the header as it stands.
            signatureString = Uri.EscapeDataString((signatureString))

            Return signatureString

        End Function

        'Build the web request
        Private Shared Function BuildOAuthWebRequest(oauthParameters As NameValueCollection, url As String, realm As String) As HttpWebRequest

            Dim sb As New StringBuilder()
            sb.Append("OAuth ")

            ' Produces a header of the form OAuth realm="r",k1="v1",k2="v2", with no comma after
            ' the last pair.
            If Not String.IsNullOrEmpty(realm) Then sb.Append("realm=""" & realm & """,")

            For i As Integer = 0 To oauthParameters.Count - 1

                Dim kvp As String = oauthParameters.GetKey(i)
                ' Values go in exactly as stored, so any escaping has to be done earlier, as
                ' CreateSignature does for the signature.
                Dim header As String = (kvp & "=""" & oauthParameters(kvp) & """")
                sb.Append(header)
                If i < oauthParameters.Count - 1 Then sb.Append(",")

            Next

            Dim request As HttpWebRequest = DirectCast(HttpWebRequest.Create(url), HttpWebRequest)
            request.Headers("Authorization") = sb.ToString()

            Return request

        End Function

        'Get the oauth parameters
        Private Shared Function GetOAuthParameters(ByVal requestParameters As NameValueCollection, ByVal url As String, ByVal httpMethod As String,
            ByVal consumerKey As String, ByVal consumerSecret As String, ByVal requestToken As String, ByVal requestTokenSecret As String) As NameValueCollection

            ' When a collection is passed in, it is changed in place: the oauth_* entries are
            ' added to the caller's collection.
            If requestParameters Is Nothing Then requestParameters = New NameValueCollection()

            Dim timestamp As Long = CreateTimestamp()
            Dim t As String = timestamp.ToString()
            Dim n As String = CreateNonce()

            Dim oauthHeaderParameters As New NameValueCollection()
            oauthHeaderParameters.Add("oauth_timestamp", t)
            oauthHeaderParameters.Add("oauth_nonce", n)
            oauthHeaderParameters.Add("oauth_version", oAuthVersion)
            oauthHeaderParameters.Add("oauth_signature_method", SignatureMethod)
            oauthHeaderParameters.Add("oauth_consumer_key", consumerKey)

            If Not String.IsNullOrEmpty(requestToken) Then
                oauthHeaderParameters.Add("oauth_token", requestToken)
            End If

            ' The oauth_* values are merged into the request parameters so that they are signed
            ' together with the query values.
            For Each key As String In oauthHeaderParameters.AllKeys
                requestParameters.Add(key, oauthHeaderParameters(key))
            Next

            url = NormalizeUrl(url)

            Dim parameters As String = NormalizeRequestParameters(requestParameters)
            Dim signatureBase As String = ConcatenateRequestElements(httpMethod, url, parameters)
            Dim signature As String = CreateSignature(signatureBase, consumerSecret, requestTokenSecret)

            ' The signature is added only after signing, so it never becomes part of its own base.
            ' It is added last, so the header lists it last.
            oauthHeaderParameters.Add("oauth_signature", signature)

            ' Only the oauth_* entries are returned for the header. The query parameters are sent
            ' in the URL, not in the header.
            Return oauthHeaderParameters

        End Function

        'Get request token
        Public Shared Function GetRequestToken(url As String, consumerKey As String, consumerSecret As String) As String

            Dim requestUri As New Uri(url)
            ' ParseQueryString decodes the query values; NormalizeRequestParameters encodes them
            ' again for the signature.
            Dim requestParameters As NameValueCollection = System.Web.HttpUtility.ParseQueryString(requestUri.Query)
            Dim oauthParameters As NameValueCollection = GetOAuthParameters(requestParameters, url, "GET",
                consumerKey, consumerSecret, Nothing, Nothing)
            Dim request As HttpWebRequest = BuildOAuthWebRequest(oauthParameters, url, Nothing)

            Dim result As String
            ' Errors from GetResponse, such as an HTTP error status, propagate to the caller. The
            ' raw response body is returned as it is.
            Using objResponse As WebResponse = request.GetResponse()
                Dim objResponseStream As Stream = objResponse.GetResponseStream()
                Using objStreamReader As StreamReader = New StreamReader(objResponseStream)
                    result = objStreamReader.ReadToEnd()
                End Using
            End Using

            Return result

        End Function

        'Get access token
        Public Shared Function GetAccessToken(url As String, consumerKey As String, consumerSecret As String,
            requestToken As String, requestTokenSecret As String) As String

            Dim requestUri As New Uri(url)
            Dim requestParameters As NameValueCollection = System.Web.HttpUtility.ParseQueryString(requestUri.Query)
            ' Same as GetRequestToken, but adds oauth_token and signs with the request token
            ' secret as the second half of the key.
            Dim oauthParameters As NameValueCollection = GetOAuthParameters(requestParameters, url, "GET",
                consumerKey, consumerSecret, requestToken, requestTokenSecret)
            Dim request As HttpWebRequest = BuildOAuthWebRequest(oauthParameters, url, Nothing)

            Dim result As String
            Using objResponse As WebResponse = request.GetResponse()
                Dim objResponseStream As Stream = objResponse.GetResponseStream()
                Using objStreamReader As StreamReader = New StreamReader(objResponseStream)
                    result = objStreamReader.ReadToEnd()
                End Using
            End Using

            Return result

        End Function

        'Execute a request to the protected resource
        Public Shared Function ExecuteRequest(ByVal data As String, url As String, httpMethod As String, consumerKey As String,
            consumerSecret As String, Token As String, TokenSecret As String) As String
            ' These characters would otherwise split the query, start a fragment or be decoded.
            ' ParseQueryString decodes them again, so the signed value and the sent value are the
            ' same text.
            data = data.Replace("%", "%25") ' Replace percent sign
            data = data.Replace("+", "%2B") ' Replace plus sign
            data = data.Replace("=", "%3D") ' Replace equal sign
            data = data.Replace("&", "%26") ' Replace and sign
            data = data.Replace("#", "%23") ' Replace Hash sign

            ' The text travels only as the status query parameter, which is why it is signed as a
            ' request parameter and the body stays empty.
            If url.Contains("?") Then
                url = url & "&status=" & data
            Else
                url = url & "?status=" & data
            End If

            Dim requestUri As New Uri(url)
            Dim requestParameters As NameValueCollection = HttpUtility.ParseQueryString(requestUri.Query)
            Dim oauthParameters As NameValueCollection = GetOAuthParameters(requestParameters, url, httpMethod,
                consumerKey, consumerSecret, Token, TokenSecret)
            Dim result As String = ""

            Try

                ' This is a process-wide ServicePointManager setting. Only the Catch path sets it
                ' back to True.
                ServicePointManager.Expect100Continue = False

                Dim permission As New WebPermission
                permission.AddPermission(NetworkAccess.Connect, "https?://twitter.com/.*")
                permission.AddPermission(NetworkAccess.Connect, "https?://api.twitter.com/.*")
                permission.AddPermission(NetworkAccess.Connect, "https?://search.twitter.com/.*")
                ' Demand throws a SecurityException when the running code has not been granted
                ' connect access to the listed Twitter hosts.
                permission.Demand()

                ' The realm is placed first in the Authorization header and is left out of the
                ' signature base.
                Dim request As HttpWebRequest = BuildOAuthWebRequest(oauthParameters, url, "Twitter API")
                request.ContentType = "application/x-www-form-urlencoded"
                request.Method = httpMethod
                ' An empty body is sent as such: Mono sends no length for it and servers refuse that.
                request.ContentLength = 0
                request.UserAgent = "Ralrorio"

                Dim objResponseStream As Stream
                Using objResponse As WebResponse = request.GetResponse()
                    objResponseStream = objResponse.GetResponseStream()
                    Using objStreamReader As New StreamReader(objResponseStream)
                        result = objStreamReader.ReadToEnd()
                    End Using
                End Using

            Catch ex As Exception

                ServicePointManager.Expect100Continue = True

                Throw ex

            End Try

            Return result
        End Function

        'Encode for url
        Public Shared Function EncodeForUrl(value As String) As String

            If String.IsNullOrEmpty(value) Then Return String.Empty

            ' Spaces come out of UrlEncode as "+"; rewriting them as "%20" keeps the value
            ' unambiguous.
            value = HttpUtility.UrlEncode(value).Replace("+", "%20")

            ' UrlEncode emits lowercase hex, which is uppercased here. For example, "a b(c)~" goes
            ' to "a%20b(c)%7e", then "a%20b(c)%7E", and after the replacements below becomes
            ' "a%20b%28c%29~".
            Dim matches As MatchCollection = Regex.Matches(value, "(%[0-9a-f][0-9a-f])")

            For Each m As Match In matches
                value = value.Replace(m.Value, m.Value.ToUpper())
            Next

            ' Parentheseses and ! * ' - & are valid percent-encoded values and will be decoded unless explicitly
            ' replaced.  This is the best I can think of to do this.

            value = value.Replace("(", "%28")
            value = value.Replace(")", "%29")
            value = value.Replace("$", "%24")
            value = value.Replace("!", "%21")
            value = value.Replace("*", "%2A")
            value = value.Replace("'", "%27")
            ' A tilde is sent as a literal "~" rather than "%7E".
            value = value.Replace("%7E", "~")

            Return value

        End Function

    End Class

    ''' <summary>
    ''' Name/value pair whose equality drives the duplicate check and the position lookup in
    ''' NormalizeRequestParameters, and which MySortFunction orders.
    ''' </summary>
    Public Class NameValuePair

        Private _name As String
        Private _value As String

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                _value = value
            End Set
        End Property

        Public Overloads Function Equals(other As NameValuePair) As Boolean

            ' Object.Equals compares the two names and the two values with string equality and
            ' treats two Nothing values as equal.
            Return Object.Equals(other.Name, Name) And Object.Equals(other.Value, Value)

        End Function

        Public Overloads Overrides Function Equals(obj As Object) As Boolean

            ' DirectCast throws InvalidCastException when obj is not a NameValuePair.
            Return Equals(DirectCast(obj, NameValuePair))

        End Function

    End Class
End Namespace
