Imports System.Web.UI
Imports System
Imports System.Web
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RalroRio.DNN.Modules.Publishing.DAL

Namespace BLL
Public Class BusinessLocation

    ''' <summary>
    ''' Returns "" for Nothing. Title, address and city/state/zip blocks are always written, even if
    ''' empty; the rest only when non-empty. The optional fields must not be Nothing, since .Length
    ''' is read directly. Every value is HTML-encoded.
    ''' </summary>
    Public Function GetLocationString(ByVal article As InfoArticle) As String
        Dim LocationString As String = ""

        If Not article Is Nothing Then
            LocationString = "<div class='PF_EventLocationTitle'>" & HttpUtility.HtmlEncode(article.Title) & "</div>"
            ' The literal space between the two address spans keeps them apart when rendered
            ' inline; the city, state and zip spans rely on the same trailing spaces.
            LocationString = LocationString & _
                       "<div class='PF_EventLocationAddress'>" & _
                           "<span class='PF_EventLocationAddress1'>" & HttpUtility.HtmlEncode(article.LocationAddress1) & "</span> " & _
                           "<span class='PF_EventLocationAddress2'>" & HttpUtility.HtmlEncode(article.LocationAddress2) & "</span>" & _
                       "</div>"

            '* Add in element for City, State, Zip
            LocationString = LocationString & _
            "<div class='PF_EventLocationCityStateZip'>" & _
                "<span class='PF_EventLocationCity'>" & HttpUtility.HtmlEncode(article.LocationCity) & "</span> " & _
                "<span class='PF_EventLocationState'>" & HttpUtility.HtmlEncode(article.LocationState) & "</span> " & _
                "<span class='PF_EventLocationZip'>" & HttpUtility.HtmlEncode(article.LocationZip) & "</span>" & _
            "</div>"

            If article.LocationCountry.Length > 0 Then
                LocationString = LocationString & "<div class='PF_EventLocationCountry'>" & HttpUtility.HtmlEncode(article.LocationCountry) & "</div>"
            End If

            If article.LocationPhone.Length > 0 Then
                LocationString = LocationString & "<div class='PF_EventLocationPhone'>" & HttpUtility.HtmlEncode(article.LocationPhone) & "</div>"
            End If

            If article.LocationWebsite.Length > 0 Then
                ' Unlike the map and Facebook blocks, the website link gets no text label before
                ' it.
                LocationString = LocationString & "<div class='PF_EventLocationWebsite'>" & GetHtmlLink(article.LocationWebsite) & "</div>"
            End If

            If article.LocationEmail.Length > 0 Then
                ' The address is attribute-encoded in href and HTML-encoded as link text.
                LocationString = LocationString & _
                    "<div class='PF_EventLocationEmail'>" & _
                        "<a href='mailto:" & HttpUtility.HtmlAttributeEncode(article.LocationEmail) & "'>" & HttpUtility.HtmlEncode(article.LocationEmail) & "</a>" & _
                    "</div>"
            End If

            If article.LocationMapUrl.Length > 0 Then
                LocationString = LocationString & "<div class='PF_EventLocationMapURL'>Map: " & GetHtmlLink(article.LocationMapUrl) & "</div>"
            End If

            If article.LocationFacebookAccount.Length > 0 Then
                LocationString = LocationString & "<div class='PF_EventLocationFacebook'>Facebook: " & GetHtmlLink(article.LocationFacebookAccount) & "</div>"
            End If

        End If

        Return LocationString
    End Function

    ''' <summary>
    ''' The url must not be Nothing, because StartsWith is called on it directly; callers check
    ''' Length first, which already requires a non-Nothing value.
    ''' </summary>
    Public Function GetHtmlLink(ByVal url As String) As String
        Dim link As String = ""
        Dim adjustedLink As String = url
        If Not adjustedLink.StartsWith("http") Then
            adjustedLink = "http://" & adjustedLink
        End If
        ' The href is attribute-encoded because it sits inside single quotes, while the visible
        ' text is HTML-encoded; both show the adjusted URL, including any added prefix.
        link = "<a href='" & HttpUtility.HtmlAttributeEncode(adjustedLink) & "' target='_blank'>" & HttpUtility.HtmlEncode(adjustedLink) & "</a>"
        Return link
    End Function

End Class
End Namespace
