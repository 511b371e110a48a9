' Reads and writes callouts attached to articles, passing each call to DataProvider and mapping
' rows to InfoCallout with DotNetNuke's CBO. Import adds an imported callout through AddCallout.
Imports System.Collections.Generic

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Imports RalroRio.Modules.Publishing.Base

Namespace DAL

Public Class ControllerCallout
    Implements IImportable

#Region "GetMethods"

    Public Function GetCalloutsByArticleID(ByVal ArticleID As Integer) As List(Of InfoCallout)

        Return CBO.FillCollection(Of InfoCallout)(DataProvider.Instance().GetCallout_sByArticleID(ArticleID))

    End Function

    Public Function GetCallout(ByVal CalloutID As Integer) As InfoCallout

        ' Returns Nothing when no row matches CalloutID.
        Return CType(CBO.FillObject(DataProvider.Instance().GetCallout_(CalloutID), GetType(InfoCallout)), InfoCallout)

    End Function

#End Region

#Region "Business Object Methods"

    Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
        ' Casts the untyped item, so any type other than InfoCallout throws InvalidCastException.
        Return AddCallout(CType(item, InfoCallout))
    End Function

    Public Function AddCallout(ByVal objCallout_ As InfoCallout) As Integer

        ' Returns the provider's integer; CalloutType, Param1 and Param2 pass through as the
        ' stored values.
        Return DataProvider.Instance().AddCallout_(objCallout_.ArticleID, objCallout_.CalloutType, objCallout_.Enabled, objCallout_.Headline, objCallout_.CalloutText, objCallout_.Param1, objCallout_.Param2)

    End Function

    Public Sub UpdateCallout(ByVal objCallout_ As InfoCallout)

        ' Overwrites every listed field on the callout with CalloutID, including ArticleID, so an
        ' update can move a callout to another article.
        DataProvider.Instance().UpdateCallout_(objCallout_.CalloutID, objCallout_.ArticleID, objCallout_.CalloutType, objCallout_.Enabled, objCallout_.Headline, objCallout_.CalloutText, objCallout_.Param1, objCallout_.Param2)

    End Sub

    Public Sub DeleteCallout(ByVal CalloutID As Integer)

        DataProvider.Instance().DeleteCallout_(CalloutID)

    End Sub

#End Region

End Class

End Namespace
