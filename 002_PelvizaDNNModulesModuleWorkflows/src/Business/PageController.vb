' Loads the content record for each page and keys it by that page in a dictionary ordered by
' SortOrder. GetFromContent goes the other way, copying a content record's title, IDs and text
' into a new PageInfo.
Imports System.Collections.Generic
Imports DotNetNuke

Namespace Business

    Public Class PageController


        Public Shared Function GetPageContents(ByVal pages As List(Of PageInfo)) As SortedDictionary(Of PageInfo, ContentInfo)

            ' The comparer makes SortOrder the key identity, so two pages with equal SortOrder
            ' count as duplicates and Add throws on the second one.
            Dim contents = New SortedDictionary(Of PageInfo, ContentInfo)(New PageInfoComparer())

            Dim ctl As ContentController = New ContentController()

            For Each page In pages
                contents.Add(page, ctl.GetContent(page.ModuleId, page.ContentId))
            Next

            Return contents

        End Function

        Public Shared Function GetFromContent(ByVal content As ContentInfo) As PageInfo

            Dim ph As PageInfo = New PageInfo()
            ph.Title = content.Title
            ph.ModuleId = content.ModuleID
            ph.ContentId = content.ContentID
            ph.PageText = content.ContentText
            Return ph
        End Function

        Public Class PageInfoComparer
            Implements IComparer(Of PageInfo)

            Public Function Compare(ByVal x As PageInfo, ByVal y As PageInfo) As Integer Implements System.Collections.Generic.IComparer(Of Pelviza.DNN.Modules.ModuleWorkflows.Business.PageInfo).Compare

                ' The sign of the difference decides order: SortOrder 2 against 5 gives -3, so the
                ' page with 2 sorts first.
                Return x.SortOrder - y.SortOrder
            End Function
        End Class

    End Class

End Namespace
