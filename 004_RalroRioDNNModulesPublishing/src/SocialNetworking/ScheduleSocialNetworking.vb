' Scheduled task that, for each portal, finds articles whose Facebook or Twitter posting is still
' pending, posts them and marks them submitted. Facebook targets are read from the article's
' "|||"-separated SNFacebookSubmittedTo, and host and link are read from its "///"-separated
' SNHost. Successes are written back through ControllerArticle.UpdateArticle and logged in the
' schedule history.
Imports System
Imports DotNetNuke.Common
Imports DotNetNuke.Services.Scheduling
Imports DotNetNuke.Entities
Imports System.Collections
Imports System.Collections.Generic
Imports RalroRio.DNN.Modules.Publishing.DAL
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke.Entities.Portals

Namespace SocialNetworking

    Public Class ScheduleSocialNetworking
        Inherits SchedulerClient

        ''' <summary>
        ''' The scheduler passes in the history item, which DoWork uses for log notes and the
        ''' Succeeded flag.
        ''' </summary>
        Public Sub New(ByVal objScheduleHistoryItem As ScheduleHistoryItem)
            Me.ScheduleHistoryItem = objScheduleHistoryItem
        End Sub

        ''' <summary>
        ''' Succeeded is set per portal, and a failure in any portal keeps the run reported as failed. An
        ''' exception in one portal is logged and the loop moves on.
        ''' </summary>
        Public Overrides Sub DoWork()

            Dim objPortalController As New PortalController
            Dim Portals As ArrayList = objPortalController.GetPortals()
            Dim sgs As New ControllerGlobalSettings

            Dim objController As New ControllerArticle
            Dim anyPortalFailed As Boolean = False
            For Each portal As PortalInfo In Portals
                Try
                    ' notification that the event is progressing
                    Progressing() ' OPTIONAL

                    ' Twitter posting also runs only inside this check, so a portal without
                    ' Facebook credentials posts nothing to Twitter either.
                    If Facebook.CanPostToFacebook(portal.PortalID) Then
                        Dim articles As List(Of InfoArticle) = objController.GetArticles(False, portal.PortalID, True, True, Common.ListSettingsOrderBy.Title.ToString, "ASC", False, True)
                        ScheduleHistoryItem.AddLogNote("<br />Articles need posting found: " & articles.Count.ToString)
                        For Each a As InfoArticle In articles
                            If a.SNFacebookSubmitPending Then
                                Dim FacebookProfileAndPageIDs() As String = New String() {}
                                If a.SNFacebookSubmittedTo.Length > 0 Then
                                    ' Empty entries are dropped before counting. With no stored
                                    ' targets, the array is empty, its length 0 passes the Mod 3
                                    ' test, and no Facebook post is made.
                                    FacebookProfileAndPageIDs = a.SNFacebookSubmittedTo.Split(New String() {"|||"}, StringSplitOptions.RemoveEmptyEntries)
                                End If
                                ' Entries are read in groups of three; for example,
                                ' "id|||token|||label" gives one target. Any other count skips
                                ' Facebook entirely and leaves the article pending.
                                If FacebookProfileAndPageIDs.Length Mod 3 = 0 Then
                                    For i As Integer = 0 To FacebookProfileAndPageIDs.Length - 1
                                        If i Mod 3 = 0 Then
                                            ' SNHost must split into exactly two parts,
                                            ' "host///relative link"; otherwise that target is
                                            ' skipped.
                                            Dim HostAndRelativeLink() As String = a.SNHost.Split(New String() {"///"}, StringSplitOptions.RemoveEmptyEntries)
                                            If HostAndRelativeLink.Length = 2 Then
                                                If Facebook.PostToFacebook(a.SNFacebookText, a.ImageFile, HostAndRelativeLink(1), HostAndRelativeLink(0),
                                                 FacebookProfileAndPageIDs(i), FacebookProfileAndPageIDs(i + 1), portal.PortalID, a.SNFacebookSubmitByProfile, a.Description, a.Title) Then
                                                    ' Each successful target saves the article again.
                                                    ' The pending flag is not re-checked inside the
                                                    ' loop, so the remaining targets are still posted.
                                                    a.SNFacebookSubmitPending = False
                                                    a.SNFacebookSubmitted = True
                                                    objController.UpdateArticle(a)
                                                    ScheduleHistoryItem.AddLogNote("<br />Article posted on Facebook (ID=""" & a.ArticleID.ToString & """, Title=""" & a.Title & """) ")
                                                    ScheduleHistoryItem.AddLogNote("<br />To page/profile with ID: " & FacebookProfileAndPageIDs(i) & "<br />")
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                            If a.SNTwitterSubmitPending Then
                                If Twitter.PostToTwitter(a.SNTwitterText, portal.PortalID) Then
                                    a.SNTwitterSubmitPending = False
                                    a.SNTwitterSubmitted = True
                                    objController.UpdateArticle(a)
                                    ScheduleHistoryItem.AddLogNote("<br />Article posted on Twitter (ID=""" & a.ArticleID.ToString & """, Title=""" & a.Title & """) ")
                                End If
                            End If
                        Next
                    End If

                    ' Once any portal has failed, later portals keep the run reported as failed.
                    ScheduleHistoryItem.Succeeded = Not anyPortalFailed

                Catch exc As Exception
                    anyPortalFailed = True
                    ScheduleHistoryItem.Succeeded = False
                    ScheduleHistoryItem.AddLogNote("<br />Error in scheduler: " + exc.Message)
                    Errored(exc)
                End Try
            Next

        End Sub 'DoWork
    End Class
End Namespace
