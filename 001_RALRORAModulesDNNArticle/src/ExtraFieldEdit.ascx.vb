' Provides the edit form for one extra field of the module: it loads an existing field into a
' type-specific panel or prepares a blank one, validates the posted values, and saves, deletes or
' cancels back to the ExtraFieldList view. Page_Load reads ItemId on every request, including
' postbacks, into the itemId field, and the click handlers and IsExistingTag read that field
' afterwards. The ASP.NET lifecycle runs Load before the click events, so itemId is set in time.
' TypeDisplay picks which panel and which numeric cp controls are active, both on first load and
' whenever cboType changes. cmdUpdate_Click builds a fresh ExtraFieldInfo, checks tag uniqueness
' and numeric ranges, then chooses between Add and Update based on itemId.
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI


Public Class ExtraFieldEdit
    Inherits Entities.Modules.PortalModuleBase
#Region "Private Members"
    ''' <summary>
    ''' Holds Null.NullInteger when no ItemId parameter is present, and that value marks the record
    ''' as new for update and delete.
    ''' </summary>
    Dim itemId As Integer
#End Region
#Region "Properties"
    ''' <summary>
    ''' Returns an empty string when the setting is missing or blank, so the role check in Page_Load
    ''' then receives an empty role list.
    ''' </summary>
    Private ReadOnly Property ContentManagementRoles() As String
        Get
            If Not Settings("ContentManagementRoles") Is Nothing AndAlso CStr(Settings("ContentManagementRoles")) <> "" Then
                Return CStr(Settings("ContentManagementRoles"))
            Else
                Return ""
            End If
        End Get
    End Property
#End Region
#Region "Event Handlers"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Page_Load runs when the control is loaded.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The redirect happens only when both checks fail: module editors pass, and so do
            ' members of the configured roles. Passing True ends the response, so nothing below
            ' runs for rejected users.
            If Not (IsEditable) And Not (PortalSecurity.IsInRoles(ContentManagementRoles)) Then
                Response.Redirect(NavigateURL, True)
            End If
            Dim ExtraFieldController As New ExtraFieldController
            Dim ExtraField As New ExtraFieldInfo

            If Not Request.Params("ItemId") Is Nothing Then
                ' A non-numeric ItemId makes Integer.Parse throw, and the Catch block below
                ' handles that exception.
                itemId = Integer.Parse(Request.Params("ItemId"))
            Else
                itemId = Null.NullInteger
            End If

            ' The form is filled only on the first request, because on a postback the controls
            ' already carry the user's posted values and refilling would overwrite them.
            If Not Page.IsPostBack Then
                ' The localized DeleteItem text is shown in a browser confirm. Its return value
                ' cancels the delete postback when the user declines.
                cmdDelete.Attributes.Add("onClick", "javascript:return confirm('" & Localization.GetString("DeleteItem") & "');")
                If Not Null.IsNull(itemId) Then
                    ' The lookup is scoped by ModuleId, so an ItemId that does not belong to this
                    ' module returns Nothing and triggers the redirect in the Else branch.
                    ExtraField = ExtraFieldController.Get(itemId, ModuleId)
                    If Not ExtraField Is Nothing Then
                        ' The matching panel is shown before the fields are filled, and the
                        ' dropdown is set to the stored type so that a later save keeps it.
                        TypeDisplay(ExtraField.Type)
                        cboType.Items.FindByValue(ExtraField.Type).Selected = True

                        ' A null ViewOrder leaves the text box blank rather than showing the null
                        ' sentinel value.
                        If Not Null.IsNull(ExtraField.ViewOrder) Then
                            txtViewOrder.Text = CInt(ExtraField.ViewOrder).ToString
                        End If

                        'Fill the controls based on type
                        Select Case ExtraField.Type
                            ' Integer and Decimal share the number panel and the MyData object, so
                            ' both cases fill the same controls.
                            Case "Integer"
                                txtTitle.Text = ExtraField.MyData.Title
                                txtHelpText.Text = ExtraField.MyData.HelpText
                                txtDefaultValue.Text = ExtraField.MyData.DefaultValue
                                txtMaxValue.Text = ExtraField.MyData.MaxValue
                                txtMinValue.Text = ExtraField.MyData.MinValue
                                txtTag.Text = ExtraField.MyData.Tag
                                chkIsRequire.Checked = ExtraField.MyData.IsRequire
                            Case "Decimal"
                                txtTitle.Text = ExtraField.MyData.Title
                                txtHelpText.Text = ExtraField.MyData.HelpText
                                txtDefaultValue.Text = ExtraField.MyData.DefaultValue
                                txtMaxValue.Text = ExtraField.MyData.MaxValue
                                txtMinValue.Text = ExtraField.MyData.MinValue
                                txtTag.Text = ExtraField.MyData.Tag
                                chkIsRequire.Checked = ExtraField.MyData.IsRequire
                            Case "DropDownList"
                                txtSelectorTag.Text = ExtraField.MySelector.Tag
                                txtSelectorTitle.Text = ExtraField.MySelector.Title
                                txtSelectorHelpText.Text = ExtraField.MySelector.HelpText
                                txtSelectorValue.Text = ExtraField.MySelector.Items
                            ' TextBox and HTML share the text box panel controls. Only the
                            ' sub-object the values are read from differs.
                            Case "TextBox"
                                txtTextBoxTag.Text = ExtraField.MyTextBox.Tag
                                txtTextBoxTitle.Text = ExtraField.MyTextBox.Title
                                txtTextBoxHelp.Text = ExtraField.MyTextBox.HelpText
                                txtTextBoxLength.Text = ExtraField.MyTextBox.Width.ToString
                                txtTextBoxHeight.Text = ExtraField.MyTextBox.height.ToString
                                chkIsMultiLine.Checked = ExtraField.MyTextBox.IsMultiLine
                                chkIsRequire.Checked = ExtraField.MyTextBox.IsRequire

                            Case "HTML"
                                txtTextBoxTag.Text = ExtraField.MyHTML.Tag
                                txtTextBoxTitle.Text = ExtraField.MyHTML.Title
                                txtTextBoxHelp.Text = ExtraField.MyHTML.HelpText
                                txtTextBoxLength.Text = ExtraField.MyHTML.Width.ToString
                                txtTextBoxHeight.Text = ExtraField.MyHTML.height.ToString

                                chkIsRequire.Checked = ExtraField.MyHTML.IsRequire

                                ' Nothing in MyHTML is read into this checkbox, so it is always
                                ' shown checked for HTML fields.
                                chkIsMultiLine.Checked = True
                        End Select

                        'display the controls

                        cmdDelete.Visible = True


                    Else
                        Response.Redirect(NavigateURL, True)
                    End If
                Else
                    ' A new field starts with the number panel shown in its Integer form.
                    TypeDisplay("Integer")

                    ' Proposes the ViewOrder of the last field in the list plus 10, so a last
                    ' field at 30 gives 40. An empty list gives 0.
                    Dim aryExtras As List(Of ExtraFieldInfo) = ExtraFieldController.GetByModules(ModuleId)
                    If aryExtras.Count > 0 Then
                        Dim extras As ExtraFieldInfo = aryExtras(aryExtras.Count - 1)
                        txtViewOrder.Text = (extras.ViewOrder + 10).ToString
                    Else
                        txtViewOrder.Text = "0"
                    End If

                End If
            End If
        Catch exc As Exception
            ' Load failures are passed to the DotNetNuke module exception handler instead of being
            ' raised to the page.
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the record from whichever panel matches cboType. Any failed check writes a message to
    ''' lbError and exits before saving, so the form keeps the user's input.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            ' Page.IsValid reflects the page validators, including whichever cp controls
            ' TypeDisplay left enabled.
            If (Page.IsValid) Then
                'update extras record

                Dim ExtraField As New ExtraFieldInfo
                ' CBO.InitializeObject sets the new instance's properties to DotNetNuke null
                ' values, so unset fields such as ViewOrder save as null.
                ExtraField = CType(CBO.InitializeObject(ExtraField, GetType(ExtraFieldInfo)), ExtraFieldInfo)

                'initialize datatype instance
                ExtraField.MyData = New MyDataType
                ' All five sub-objects are created even though only the one matching Type is
                ' filled, so no sub-object reaches the controller as Nothing.
                ExtraField.MyExpression = New MyExpressionType
                ExtraField.MySelector = New MySelectorType
                ExtraField.MyTextBox = New MyTextBoxType
                ExtraField.MyHTML = New MyHTMLType

                'general information for all type tab
                ExtraField.ItemID = itemId
                ExtraField.ModuleID = ModuleId
                ExtraField.Type = cboType.SelectedValue

                'Generate New ExtraField based on type
                Select Case ExtraField.Type
                    Case "Integer", "Decimal"

                        ' Tag uniqueness is checked across the module, excluding this item. On a
                        ' clash the offending tag is appended to the message in quotes.
                        If IsExistingTag(txtTag.Text) Then
                            lbError.Text = DotNetNuke.Services.Localization.Localization.GetString("lbExistingError.Text", Me.LocalResourceFile) & """" & txtTag.Text & """"

                            Exit Sub
                        End If

                        Dim MaxValue As Double
                        Dim minValue As Double

                        ' The default and both bounds are stored exactly as typed. The parsing
                        ' below only checks them.
                        ExtraField.MyData.DefaultValue = txtDefaultValue.Text
                        ExtraField.MyData.Title = txtTitle.Text
                        ExtraField.MyData.MinValue = txtMinValue.Text
                        ExtraField.MyData.MaxValue = txtMaxValue.Text
                        ExtraField.MyData.HelpText = txtHelpText.Text

                        ExtraField.MyData.IsRequire = chkIsRequire.Checked

                        ' An empty bound becomes Double.MinValue or Double.MaxValue, so it never
                        ' rejects anything. For example, min "5" with max "" gives the range 5 to
                        ' Double.MaxValue.
                        If txtMinValue.Text <> "" Then
                            minValue = Double.Parse(txtMinValue.Text)
                        Else
                            minValue = Double.MinValue
                        End If
                        If txtMaxValue.Text <> "" Then
                            MaxValue = Double.Parse(txtMaxValue.Text)
                        Else
                            MaxValue = Double.MaxValue
                        End If
                        ' Rejects an inverted range, for example min 10 with max 5.
                        If minValue > MaxValue Then
                            lbError.Text = DotNetNuke.Services.Localization.Localization.GetString("lbRangeError.Text", Me.LocalResourceFile)
                            Exit Sub
                        End If
                        If txtDefaultValue.Text <> "" Then
                            ' Both bounds are inclusive: with a range of 1 to 10, a default of 10
                            ' passes and 11 fails. An empty default skips this check.
                            If Double.Parse(txtDefaultValue.Text) > MaxValue Or Double.Parse(txtDefaultValue.Text) < minValue Then
                                lbError.Text = DotNetNuke.Services.Localization.Localization.GetString("lbDefaultError.Text", Me.LocalResourceFile)
                                Exit Sub
                            End If
                        End If
                        ' The tag is assigned only after every numeric check has passed.
                        ExtraField.MyData.Tag = txtTag.Text

                        ' IsInteger is the only value that tells the two numeric types apart
                        ' inside MyData.
                        If ExtraField.Type = "Integer" Then
                            ExtraField.MyData.IsInteger = True
                        Else
                            ExtraField.MyData.IsInteger = False
                        End If

                    Case "DropDownList"
                        If IsExistingTag(txtSelectorTag.Text) Then
                            lbError.Text = DotNetNuke.Services.Localization.Localization.GetString("lbExistingError.Text", Me.LocalResourceFile) & """" & txtSelectorTag.Text & """"

                            Exit Sub
                        End If
                        ExtraField.MySelector.Tag = txtSelectorTag.Text
                        ExtraField.MySelector.Title = txtSelectorTitle.Text
                        ExtraField.MySelector.HelpText = txtSelectorHelpText.Text
                        ' The selector items are saved as the raw text box contents, without
                        ' splitting or parsing.
                        ExtraField.MySelector.Items = txtSelectorValue.Text

                    Case "TextBox"
                        If IsExistingTag(txtTextBoxTag.Text) Then
                            lbError.Text = DotNetNuke.Services.Localization.Localization.GetString("lbExistingError.Text", Me.LocalResourceFile) & """" & txtTextBoxTag.Text & """"

                            Exit Sub
                        End If
                        ExtraField.MyTextBox.Tag = txtTextBoxTag.Text

                        ' An empty width defaults to 100 and an empty height to 0. A non-numeric
                        ' entry makes Integer.Parse throw into the Catch block.
                        If txtTextBoxLength.Text <> "" Then
                            ExtraField.MyTextBox.Width = Integer.Parse(txtTextBoxLength.Text)
                        Else
                            ExtraField.MyTextBox.Width = 100
                        End If
                        If txtTextBoxHeight.Text <> "" Then
                            ExtraField.MyTextBox.height = Integer.Parse(txtTextBoxHeight.Text)
                        Else
                            ExtraField.MyTextBox.height = 0
                        End If
                        ExtraField.MyTextBox.IsMultiLine = chkIsMultiLine.Checked
                        ExtraField.MyTextBox.Title = txtTextBoxTitle.Text
                        ExtraField.MyTextBox.HelpText = txtTextBoxHelp.Text

                        ExtraField.MyTextBox.IsRequire = chkIsRequire.Checked

                    Case "HTML"
                        ' HTML reads its tag from the same text box as TextBox, because the two
                        ' types share one panel.
                        If IsExistingTag(txtTextBoxTag.Text) Then
                            lbError.Text = DotNetNuke.Services.Localization.Localization.GetString("lbExistingError.Text", Me.LocalResourceFile) & """" & txtTextBoxTag.Text & """"

                            Exit Sub
                        End If
                        ExtraField.MyHTML.Tag = txtTextBoxTag.Text

                        If txtTextBoxLength.Text <> "" Then
                            ExtraField.MyHTML.Width = Integer.Parse(txtTextBoxLength.Text)
                        Else
                            ExtraField.MyHTML.Width = 100
                        End If
                        If txtTextBoxHeight.Text <> "" Then
                            ExtraField.MyHTML.height = Integer.Parse(txtTextBoxHeight.Text)
                        Else
                            ExtraField.MyHTML.height = 0
                        End If
                        ExtraField.MyHTML.Title = txtTextBoxTitle.Text
                        ExtraField.MyHTML.HelpText = txtTextBoxHelp.Text
                        ' Only TextBox stores chkIsMultiLine. For HTML the checkbox value is
                        ' ignored.
                        ExtraField.MyHTML.IsRequire = chkIsRequire.Checked
                End Select

                ' A blank view order leaves ViewOrder at the null value set by InitializeObject.
                If txtViewOrder.Text <> "" Then
                    ExtraField.ViewOrder = Integer.Parse(txtViewOrder.Text)
                End If

                'Add or update the record in the database
                Dim ExtraFieldController As New ExtraFieldController

                ' A null itemId means the form was opened without an ItemId, so a new record is
                ' inserted. Otherwise the existing record is updated.
                If Null.IsNull(itemId) Then
                    ExtraFieldController.Add(ExtraField)
                Else
                    ExtraFieldController.Update(ExtraField)
                End If
                ' After saving, the user returns to the ExtraFieldList view of this module. The
                ' module id is passed as mid.
                Response.Redirect(NavigateURL(TabId, "ExtraFieldList", New String() {"mid=" & ModuleId.ToString}), True)
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Cancel discards all edits and returns to the same list view that a save uses.
            Response.Redirect(NavigateURL(TabId, "ExtraFieldList", New String() {"mid=" & ModuleId.ToString}), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            If Not Null.IsNull(itemId) Then
                Dim objExtraController As New ExtraFieldController
                ' The existence check is scoped by ModuleId, so only a field of this module can be
                ' deleted, even though Delete itself takes only itemId.
                If Not objExtraController.Get(itemId, ModuleId) Is Nothing Then
                    objExtraController.Delete(itemId)
                End If
            End If
            ' The redirect happens whether or not anything was deleted.
            Response.Redirect(NavigateURL(TabId, "ExtraFieldList", New String() {"mid=" & ModuleId.ToString}), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Compares the tag case-insensitively against every other field of the module, reading the
    ''' sub-object that matches each field's Type. Types not named here are ignored. The field being
    ''' edited is skipped by ItemID, so saving it with an unchanged tag is not counted as a clash.
    ''' </summary>
    Private Function IsExistingTag(ByVal tag As String) As Boolean
        Dim ExtraFieldController As New ExtraFieldController
        Dim l_list As List(Of ExtraFieldInfo) = ExtraFieldController.GetByModules(ModuleId)

        For Each var As ExtraFieldInfo In l_list
            ' For example, a stored Decimal field tagged "Price" makes a new tag "price" return
            ' True.
            If (var.Type = "Integer" Or var.Type = "Decimal") And Not (var.ItemID = itemId) Then
                If var.MyData.Tag.ToLower = tag.ToLower Then Return True

            ElseIf var.Type = "Expression" And Not (var.ItemID = itemId) Then
                ' Expression fields cannot be edited on this form, but their tags still block
                ' reuse.
                If var.MyExpression.Tag.ToLower = tag.ToLower Then Return True
            ElseIf var.Type = "DropDownList" And Not (var.ItemID = itemId) Then
                If var.MySelector.Tag.ToLower = tag.ToLower Then Return True
            ElseIf var.Type = "TextBox" And Not (var.ItemID = itemId) Then
                If var.MyTextBox.Tag.ToLower = tag.ToLower Then Return True
            ElseIf var.Type = "HTML" And Not (var.ItemID = itemId) Then
                If var.MyHTML.Tag.ToLower = tag.ToLower Then Return True
            End If

        Next
        Return False
    End Function
    ''' <summary>
    ''' Shows exactly one of the three panels for a known type. An unknown type leaves every panel
    ''' as it was.
    ''' </summary>
    Private Sub TypeDisplay(ByVal strType As String)
        Select Case strType
            Case "Integer", "Decimal"
                PanelNumber.Visible = True
                panelSelector.Visible = False
                panelTextBox.Visible = False

                ' For numeric types, one cp control of each Default, Max and Min pair is enabled,
                ' the Integer one or the Decimal one, so only the checks for the chosen type run
                ' on postback.
                If strType = "Integer" Then
                    cpDecimalDefault.Enabled = False
                    cpIntegerDefault.Enabled = True

                    cpDecimalMax.Enabled = False
                    cpIntegermax.Enabled = True

                    cpDecimalMin.Enabled = False
                    cpIntegerMin.Enabled = True
                Else
                    cpDecimalDefault.Enabled = True
                    cpIntegerDefault.Enabled = False

                    cpDecimalMax.Enabled = True
                    cpIntegermax.Enabled = False

                    cpDecimalMin.Enabled = True
                    cpIntegerMin.Enabled = False
                End If

            Case "DropDownList"
                PanelNumber.Visible = False
                panelSelector.Visible = True
                panelTextBox.Visible = False
            ' TextBox and HTML share one panel. The difference between them appears only when
            ' saving and loading.
            Case "TextBox", "HTML"

                PanelNumber.Visible = False
                panelSelector.Visible = False
                panelTextBox.Visible = True


        End Select
    End Sub
#End Region

#Region " Web Form Designer Generated Code "

    '''<summary>
    '''    Required method for Designer support - do not modify
    '''    the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Page_Init only calls the designer hook, which is empty here.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Switching the type clears any earlier error message and shows the matching panel. Values
    ''' typed into other panels stay in place but are not saved for the new type.
    ''' </summary>
    Private Sub cboType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged
        lbError.Text = ""
        TypeDisplay(cboType.SelectedValue)
    End Sub
End Class
