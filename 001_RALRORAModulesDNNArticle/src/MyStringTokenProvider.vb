''' <summary>
''' Fills two placeholders in an article template: [PUBLISHDATEICON] becomes an acronym block
''' showing the publish month and day, and each [GOOGLEMAP:tag,width,height,zoom] token becomes a
''' static map image. ProcessToken applies the date step first and passes its output to the map
''' step. For each map token, GetExtraValue deserializes the article's ExtraFields XML and returns
''' the value of the first field whose Tag matches case-insensitively. An empty ExtraFields, no
''' match or a deserialization error gives an empty string, and the token is then removed.
''' </summary>
Public Class MyStringTokenProvider
    Implements IStringToken

    Public Function ProcessToken(obj As DNNArticleInfo, Template As String, HomeDirectory As String) As String Implements IStringToken.ProcessToken
        Dim result As String = ProcessPublishDateIcon(obj, Template, HomeDirectory)
        result = ProcessGoogleMap(obj, result)
        Return result
    End Function

    Private Function ProcessPublishDateIcon(obj As DNNArticleInfo, Template As String, HomeDirectory As String) As String
        Dim result As String = Template
        ' The title holds the full date in the current culture's default format, while "MMM" and
        ' "dd" give parts such as "Mar" and "05".
        Dim str As String = "<acronym class=""pubicon"" title=""" & obj.PublishDate.ToString() & """><span class=""pub-month"">" & obj.PublishDate.ToString("MMM") & "</span><span class=""pub-date""><span>" & obj.PublishDate.ToString("dd") & "</span></span></acronym>"
        result = result.Replace("[PUBLISHDATEICON]", str)
        Return result
    End Function

    Private Function ProcessGoogleMap(obj As DNNArticleInfo, Template As String) As String
        Dim result As String = Template
        Dim r As New System.Text.RegularExpressions.Regex("\[GOOGLEMAP:.+?,?\d*,?\d*,?\d*\]")
        Dim ms As System.Text.RegularExpressions.MatchCollection = r.Matches(result)
        For Each mh As Text.RegularExpressions.Match In ms
            ' For "[GOOGLEMAP:Address,400,300,14]" the parts are Address, 400, 300 and 14, which
            ' become size=400x300 and zoom=14. Fewer than four parts drops the token.
            Dim tmpary As String() = mh.Value.Replace("[GOOGLEMAP:", "").Replace("]", "").Split(",".ToCharArray)
            Dim GoogleLink As String = GetExtraValue(obj, tmpary(0))
            If GoogleLink = "" OrElse tmpary.Length < 4 Then
                result = result.Replace(mh.Value, "")
            Else
                Dim ReplaceStr As String = "<img src=""http://maps.google.com/maps/api/staticmap?size=" & tmpary(1) & "x" & tmpary(2) & "&sensor=true&zoom=" & tmpary(3) & "&markers=color:blue|" & System.Uri.EscapeDataString(GoogleLink) & """ />"
                result = result.Replace(mh.Value, ReplaceStr)
            End If
        Next
        Return result

    End Function
    Private Function GetExtraValue(obj As DNNArticleInfo, tag As String) As String
        Dim ctlExtraField As New ExtraFieldController
        Dim lstData As List(Of ExtraFieldInfo) = ctlExtraField.GetByModules(obj.ModuleId)
        If obj.ExtraFields <> "" Then
            Try
                Dim lstExtraField As New List(Of ExtraFieldInfo)
                Dim myReader As New System.IO.StringReader(obj.ExtraFields)
                Dim ser As New System.Xml.Serialization.XmlSerializer(lstExtraField.GetType)
                lstExtraField = CType(ser.Deserialize(myReader), List(Of ExtraFieldInfo))
                For Each ef As ExtraFieldInfo In lstExtraField
                    If ef.Tag.ToUpper = tag.ToUpper Then
                        Return ef.GetValue
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        Return ""
    End Function
End Class
