' Derives names and ID lists used to find and filter articles. One method builds a dashboard
' module name from the module an article belongs to. The other splits a comma-separated list of
' numbers into content type IDs and module IDs according to each number's sign.
Imports System.Web.UI
Imports System
Imports System.Web
Imports System.Collections.Generic
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RalroRio.DNN.Modules.Publishing.DAL
Imports RalroRio.DNN.Modules.Publishing.Base
Namespace BLL
Public Class BusinessRalroRioModule

    ''' <summary>
    ''' Maps the article's module name to a dashboard name. Example: "RalroRioPublish" becomes
    ''' "RalroRioNews", then "News", giving "PF-NewsDashboard". When no module matches, the default
    ''' name yields the same result.
    ''' </summary>
    Public Function GetDashboardNameForArticle(ByVal article As InfoArticle, ByVal ralrorioModules As List(Of InfoRalroRioModule)) As String
        ' This initial value is always overwritten before the return, so the result comes from the
        ' module name built below.
        Dim dashboardName As String = Common.DashboardModuleName
        Dim ralrorioModuleName As String = "RalroRioPublish"
        For Each item As InfoRalroRioModule In ralrorioModules
            If article.RalroRioModuleID = item.RalroRioModuleID Then
                ralrorioModuleName = item.RalroRioModuleName
                Exit For
            End If
        Next
        ' "Publish" must be replaced before "RalroRio" is stripped; both substitutions act on the
        ' full name.
        If ralrorioModuleName.Contains("Publish") Then
            ralrorioModuleName = ralrorioModuleName.Replace("Publish", "News")
        End If
        If ralrorioModuleName.Contains("Universal") Then
            ralrorioModuleName = ralrorioModuleName.Replace("Universal", "")
        End If
        ralrorioModuleName = ralrorioModuleName.Replace("RalroRio", "")
        ralrorioModuleName = "PF-" & ralrorioModuleName & "Dashboard"
        dashboardName = ralrorioModuleName
        Return dashboardName
    End Function


    ''' <summary>
    ''' Positive numbers are taken as content type IDs, and zero or negative numbers as module IDs
    ''' with the sign dropped. Entries that do not parse as integers are skipped. Example:
    ''' "3,-2,x,5" gives contentTypeList "3,5" and ralrorioModuleIDList "2".
    ''' </summary>
    Public Sub SplitRalroRioModuelIDsAndContentTypeIDsFromString(ByVal inputstring As String, ByRef contentTypeList As String, ByRef ralrorioModuleIDList As String)
        Dim items As String() = inputstring.Split(New [Char]() {","c})

        Dim item As String
        Dim num As Integer
        contentTypeList = ""
        ralrorioModuleIDList = ""

        For Each item In items
            If Integer.TryParse(item, num) Then
                ' Zero falls to the Else branch and is added to the module list as 0.
                If num > 0 Then
                    contentTypeList = contentTypeList & "," & num.ToString
                Else
                    ralrorioModuleIDList = ralrorioModuleIDList & "," & (num * -1).ToString
                End If
            End If
        Next item

        ' Each append puts a comma in front of its number, and Trim removes the leading one. When
        ' the input holds no numbers, both outputs stay empty strings.
        contentTypeList = contentTypeList.Trim(",")
        ralrorioModuleIDList = ralrorioModuleIDList.Trim(",")
    End Sub


End Class
End Namespace
