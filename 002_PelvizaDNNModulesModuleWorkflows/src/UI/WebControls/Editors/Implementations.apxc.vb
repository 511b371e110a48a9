Imports DotNetNuke.Common.Utilities
Imports Pelviza.SharedEntities
Imports Pelviza.Services
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.UI.WebControls
Imports Pelviza.Collections
Imports Pelviza.ComponentModel
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Portals
Imports Pelviza.Web.UI.WebControls.Design
Imports Pelviza.DNN.UI.WebControls.Editors
Imports Pelviza.Web.UI.WebControls

Namespace UI.WebControls.Editors

    ''' <summary>
    ''' Drop-down editor for module definitions that changes only how the base control's list items
    ''' are displayed.
    ''' </summary>
    Public Class MwModuleDefTypeEditor
        Inherits DNNControls.CommentedDropDownEditControl

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal commandId As Integer)
            MyBase.New(commandId)
        End Sub

        ''' <summary>
        ''' Only each item's display text is changed; values stay as filled by the base control,
        ''' e.g. the text "ModuleHtmlText" is shown as "Module".
        ''' </summary>
        Protected Overrides Sub FillListItems(ByVal lstItems As ListItemCollection)
            For Each curlistItem As ListItem In lstItems
                curlistItem.Text = Replace(curlistItem.Text, "HtmlText", "")
            Next
        End Sub
    End Class

End Namespace
