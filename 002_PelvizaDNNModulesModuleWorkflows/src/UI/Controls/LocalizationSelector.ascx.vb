Imports DotNetNuke.Services.Localization
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.UI.Controls

Namespace UI.Controls

    ''' <summary>Chooses whether a module is handled in one language (Localized, and which) or in all (NonLocalized).</summary>
    Public Class LocalizationSelector
        Inherits PelvizaUserControlBase

        Protected WithEvents rblLocalizationMode As RadioButtonList
        Protected WithEvents cboLocales As DropDownList

        ''' <summary>
        ''' Stays -1 until set; the value is kept in view state across postbacks.
        ''' </summary>
        Public Property SelectedModuleId() As Integer
            Get
                Return If(ViewState("SelectedModuleId") Is Nothing, -1, CInt(ViewState("SelectedModuleId")))
            End Get
            Set(ByVal value As Integer)
                ViewState("SelectedModuleId") = value
            End Set
        End Property

        ''' <summary>
        ''' Any selection other than Localized, including none, reads as NonLocalized.
        ''' </summary>
        Public ReadOnly Property LocalizationMode() As LocalizationMode
            Get
                If rblLocalizationMode.SelectedValue = LocalizationMode.Localized.ToString Then
                    Return LocalizationMode.Localized
                End If
                Return LocalizationMode.NonLocalized
            End Get
        End Property

        ''' <summary>
        ''' Gives the chosen locale code in either mode; only a Localized mode gives it meaning.
        ''' </summary>
        Public ReadOnly Property SelectedLocale() As String
            Get
                Return cboLocales.SelectedValue
            End Get
        End Property

        Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            ' The lists are filled only on the first load; view state keeps the items and the
            ' user's choice on postbacks.
            If Not IsPostBack Then
                For Each mode As LocalizationMode In New LocalizationMode() {LocalizationMode.NonLocalized, LocalizationMode.Localized}
                    ' The text comes from the resource key "LocalizationMode." plus the mode name,
                    ' and the value is the mode name that LocalizationMode compares against.
                    rblLocalizationMode.Items.Add(New ListItem(Localization.GetString("LocalizationMode." & mode.ToString, LocalResourceFile), mode.ToString))
                Next
                ' NonLocalized is added first, so it is the preselected mode.
                rblLocalizationMode.SelectedIndex = 0
                For Each locale As Locale In Localization.GetEnabledLocales().Values
                    cboLocales.Items.Add(New ListItem(locale.Text, locale.Code))
                Next
            End If
        End Sub

    End Class

End Namespace
