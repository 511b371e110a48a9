''' <summary>
''' Runs the first wizard page, where an editor picks a presentation category with three radio
''' buttons and then a single presentation from a list filtered by that category. On first load, the
''' category of the stored preferred presentation is checked and the list is filled. Every category
''' change refills the list. The next button checks the choice and saves it as the preferred
''' presentation. It then sets normal run mode, makes sure the server image folder exists and
''' redirects to step two.
''' </summary>
Public MustInherit Class WizardStep1
    Inherits UPGControlBase

    Protected WithEvents rdoFullFeaturedFlash As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoSimpleFlash As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoHtml As System.Web.UI.WebControls.RadioButton
    Protected rdoPresentations As System.Web.UI.WebControls.RadioButtonList

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents btnNextStep As System.Web.UI.WebControls.Button
    Protected WithEvents lstPresentations As System.Web.UI.WebControls.DataList

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub btnNextStep_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNextStep.Click
        ' The selected value is the presentation's ItemId as a string, because list items are
        ' built that way in the category handler.
        Dim selPresentationId As Integer = Utility.SafeParse(rdoPresentations.SelectedValue)


        ' A negative parse result is treated as "nothing chosen", so the page reports the error
        ' and stays put.
        If selPresentationId < 0 Then
            RegisterClientError_Ajax(Me.Localize("SelectAPresentation"))
            Return
        End If

        ' Zero stands for "no preferred presentation yet". For example, with none stored, picking
        ' id 5 gives 5 <> 0 and the choice is saved.
        Dim currentPresentationId As Integer = 0

        If Not GlbPreferedPresentation Is Nothing Then
            currentPresentationId = GlbPreferedPresentation.ItemId
        End If

        ' Width and height are reset to -1 only when the presentation actually changes, so sizes
        ' tied to the old presentation are not carried over. Re-confirming the same presentation
        ' keeps the sizes already stored.
        If selPresentationId <> currentPresentationId Then
            Me(UPGSettingKey_String.PreferedPresentation) = selPresentationId.ToString
            GalleryWidth = -1
            GalleryHeight = -1
        End If

        GalleryMode = RunMode.Normal

        ' The server path setting is filled from the ServerPath property only when it is still
        ' empty, so an existing value is never overwritten here.
        If Me(UPGSettingKey_String.ServerPath.ToString) = "" Then
            Me(UPGSettingKey_String.ServerPath.ToString) = Me.ServerPath
        End If

        'check local server image directory exists
        Utility.EnsureDirectory(PortalSettings.HomeDirectoryMapPath & ServerPath & "\")

        Response.Redirect(EditUrl("WizardStep2"))
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.IsEditable Then
            Me.btnNextStep.Enabled = False
        End If

        ' Drops the last five characters of the resource file path before any Localize call on
        ' this page uses it.
        Me.LocalResourceFile = Me.LocalResourceFile.Substring(0, Me.LocalResourceFile.Length - 5)

        If Not Page.IsPostBack Then

            Dim presentation As PresentationInfo = GlbPreferedPresentation

            If presentation Is Nothing Then
                rdoFullFeaturedFlash.Checked = True
            Else

                ' A category other than the three known ones leaves every radio unchecked, and the
                ' handler below then falls through to Html.
                Select Case presentation.Category
                    Case "FullFlash" : rdoFullFeaturedFlash.Checked = True
                    Case "SimpleFlash" : rdoSimpleFlash.Checked = True
                    Case "Html" : rdoHtml.Checked = True
                End Select
            End If

            ' CheckedChanged does not fire on a first request, so the handler is called directly
            ' to fill the presentation list. The sender and args are unused.
            rdoFullFeaturedFlash_CheckedChanged(Nothing, Nothing)

        End If
    End Sub

    Private Sub rdoFullFeaturedFlash_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoSimpleFlash.CheckedChanged, rdoHtml.CheckedChanged, rdoFullFeaturedFlash.CheckedChanged

        Dim presentationCategory As String = ""

        ' The Else branch makes Html the result whenever neither Flash radio is checked, including
        ' when no radio is checked at all.
        If rdoFullFeaturedFlash.Checked Then
            presentationCategory = "FullFlash"
        ElseIf rdoSimpleFlash.Checked Then
            presentationCategory = "SimpleFlash"
        Else
            presentationCategory = "Html"
        End If

        ' The list is cleared first, so switching category replaces the items instead of appending
        ' to them.
        rdoPresentations.Items.Clear()

        Dim ar As ArrayList = PresentationController.ListByCategory(presentationCategory)

        For n As Integer = 0 To ar.Count - 1
            Dim c As PresentationInfo = CType(ar(n), PresentationInfo)

            ' The item text carries HTML markup for the name and description, and the value is the
            ' ItemId that the next button parses.
            Dim li As New System.Web.UI.WebControls.ListItem("<font class=""UMGKeyword"">" & c.Name & "</font><br>" & c.Description, c.ItemId.ToString)

            ' Presentations that fail IsValidPresentation are still listed but cannot be selected.
            If Not Me.IsValidPresentation(c.Name) Then
                li.Enabled = False
            End If

            rdoPresentations.Items.Add(li)
        Next

        'reselect prefered presentation
        Dim p As PresentationInfo = GlbPreferedPresentation

        ' After a refill the stored preferred presentation is selected again. It is only found if
        ' it belongs to the category being shown.
        If Not p Is Nothing Then
            GlbControlBase.MakeSelection(Me.rdoPresentations, p.ItemId.ToString)
        End If

    End Sub

End Class
