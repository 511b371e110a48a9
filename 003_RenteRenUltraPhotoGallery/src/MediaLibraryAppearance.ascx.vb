''' <summary>
''' Edits the media library's appearance settings, which are read and written through this control's
''' default indexer. On the first request it selects each dropdown from its stored setting; on save
''' it writes the selections back. The default-choices setting can be a listed value or free text,
''' and the text box wins when filled. Saving notifies the file system controller before returning,
''' while cancelling only returns.
''' </summary>
Public MustInherit Class MediaLibraryAppearance
    Inherits UPGControlBase

    Protected rdoTheme As System.Web.UI.WebControls.DropDownList
    Protected rdoWrapperClass As System.Web.UI.WebControls.DropDownList
    Protected lstGroupMediaBy As System.Web.UI.WebControls.DropDownList
    Protected lstDefaultChoices As System.Web.UI.WebControls.DropDownList
    Protected lstGroupDate As System.Web.UI.WebControls.DropDownList
    Protected txtDefaultChoices As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Dropdowns are filled only on the first request, so the user's posted selections are
            ' not overwritten before btnSave_Click reads them.
            If Not Page.IsPostBack Then
                GlbControlBase.MakeSelection(rdoTheme, me("Highslide_Theme"))
                GlbControlBase.MakeSelection(rdoWrapperClass, me("Highslide_WrapperClass"))
                GlbControlBase.MakeSelection(lstGroupMediaBy, me("MediaLibrary_GroupMediaBy"))
                GlbControlBase.MakeSelection(lstGroupDate, me("MediaLibrary_GroupDate"))

                Dim DefaultChoice As String = me("MediaLibrary_DefaultChoices")
                ' A stored value that matches no list item is shown in the text box instead,
                ' leaving the list on its default selection.
                If lstDefaultChoices.Items.FindByValue(DefaultChoice) Is Nothing Then
                    'In this case the owner has entered a custom choice
                    txtDefaultChoices.Text = DefaultChoice
                Else
                    GlbControlBase.MakeSelection(lstDefaultChoices, DefaultChoice)
                End If

                LocalizeDropDownList(lstGroupMediaBy)
                LocalizeDropDownList(lstGroupDate)
                LocalizeDropDownList(lstDefaultChoices)
            End If
        Catch exc As Exception
            ' Any exception during load goes to the DotNetNuke module load exception handling
            ' instead of propagating.
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me("Highslide_Theme") = rdoTheme.SelectedValue
        Me("Highslide_WrapperClass") = rdoWrapperClass.SelectedValue
        Me("MediaLibrary_GroupMediaBy") = lstGroupMediaBy.SelectedValue
        Me("MediaLibrary_GroupDate") = lstGroupDate.SelectedValue

        ' A non-empty text box overrides the list, so clearing the text box makes the list
        ' selection the stored value again.
        If txtDefaultChoices.Text <> "" Then
            me("MediaLibrary_DefaultChoices") = txtDefaultChoices.Text
        Else
            me("MediaLibrary_DefaultChoices") = lstDefaultChoices.SelectedValue
        End If
        ' the library's cached XML carries the dates of the grouping chosen here
        FileSystemControllerInstance.NofityChange()
        ' Runs after the settings and the change notice are written, so the returned-to page works
        ' with the new values.
        SimpleReturn()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        SimpleReturn()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

End Class
