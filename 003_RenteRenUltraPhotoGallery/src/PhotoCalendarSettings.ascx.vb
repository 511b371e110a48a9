Imports DotNetNuke
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Public MustInherit Class PhotoCalendarSettings
    Inherits GlbControlBase

    ''' <summary>
    ''' Offers the default month. Each item's value is yyyyMM, or empty for the "Not Specified"
    ''' entry, and btnUpdate_Click saves the selected value as DefaultMonth.
    ''' </summary>
    Protected WithEvents cboModules As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboMonths As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' These check boxes map to the WeekCalendar, UseLightBox and GroupbyTakendate settings, which
    ''' BindData reads back and btnUpdate_Click writes.
    ''' </summary>
    Protected WithEvents chkWeekCalendar As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUseLightbox As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkGroupbyTakendate As System.Web.UI.WebControls.CheckBox

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#Region "Private Methods"

    Private Sub BindData()

        ' Flags are compared with "True" because btnUpdate_Click stores them with
        ' Boolean.ToString, so a missing setting or any other value leaves the box unchecked.
        chkUseLightbox.Checked = (ModuleSetting("UseLightBox") = "True")
        chkGroupbyTakendate.Checked = (ModuleSetting("GroupbyTakendate") = "True")
        chkWeekCalendar.Checked = (ModuleSetting("WeekCalendar") = "True")

        ' Rebuilds the ModuleID|TabID form used for the cboModules item values so the saved link
        ' can be matched. The list must already be filled, which is why Page_Load calls
        ' BindModules first.
        Dim strValue As String = ModuleSetting("LinkedModule") & "|" & ModuleSetting("LinkedTab")
        MakeSelection(cboModules, strValue)

    End Sub

    Private Sub BindModules()

        Dim list As ArrayList = GetModuleInstances("RenteRen - UltraPhotoGallery")
        For i As Integer = 0 To list.Count - 1
            Dim objModule As Entities.Modules.ModuleInfo = CType(list(i), Entities.Modules.ModuleInfo)
            ' Each value is ModuleID|TabID, e.g. module 42 on tab 7 gives "42|7".
            cboModules.Items.Add(New ListItem(objModule.ModuleTitle, objModule.ModuleID.ToString & "|" & objModule.TabID.ToString))
        Next

        ' Inserted after the loop at index 0 so it heads the list. Its "0|0" value keeps the
        ' separator, so saving it stores 0 for both module and tab.
        cboModules.Items.Insert(0, New ListItem("<" & Localization.GetString("AllModules", LocalResourceFile) & ">", "0|0"))

    End Sub

#End Region

#Region "Base Method Implementations"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents optInfo As System.Web.UI.WebControls.RadioButtonList

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then

                Dim startYear As Integer = DateTime.Now.Year
                Dim startMonth As Integer = DateTime.Now.Month

                'first one is "Not Specified"
                cboMonths.Items.Add(New ListItem("<" & Localize("Not_Specified") & ">", ""))

                'The next thirty-six are the previous months.
                Dim i As Integer
                For i = 1 To 36
                    ' intNumYears counts whole years back and intMonth the leftover months. With
                    ' the current month 3: i = 1 gives month 2 of this year; i = 5 gives intMonth
                    ' 5, not below 3, so one more year is subtracted and the month is 3 + 12 - 5 =
                    ' 10; i = 12 gives intMonth 0, the same month a year back.
                    Dim intNumYears As Integer = CInt(System.Math.Floor(i / 12))
                    Dim intMonth As Integer = i Mod 12
                    Dim intYear As Integer
                    Dim intActualMonth As Integer
                    intYear = startYear - intNumYears
                    If intMonth >= startMonth Then
                        intYear = startYear - intNumYears - 1
                        intActualMonth = startMonth + 12 - intMonth
                    Else
                        intActualMonth = startMonth - intMonth
                    End If
                    Dim aDate As New DateTime(intYear, intActualMonth, 1)
                    cboMonths.Items.Add(New ListItem(aDate.ToString("MMMM yyyy"), aDate.ToString("yyyyMM")))
                Next

                ' Runs after the month items exist so the stored yyyyMM value can be found among
                ' them.
                MakeSelection(cboMonths, ModuleSetting("DefaultMonth"))

                BindModules()
                BindData()
            End If

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Try
            If Not Page.IsValid Then Return
            ModuleSetting("DefaultMonth") = cboMonths.SelectedValue
            ModuleSetting("UseLightBox") = chkUseLightbox.Checked.ToString
            ModuleSetting("GroupbyTakendate") = chkGroupbyTakendate.Checked.ToString
            ModuleSetting("WeekCalendar") = chkWeekCalendar.Checked.ToString
            Dim arr() As String
            Dim strValue As String = cboModules.SelectedValue
            ' Only a value with the separator after its first character is split, with arr(0) as
            ' the module ID and arr(1) as the tab ID. An empty selection leaves the stored link
            ' untouched.
            If strValue.IndexOf("|") > 0 Then
                arr = strValue.Split("|".ToCharArray)
                ModuleSetting("LinkedModule") = arr(0)
                ModuleSetting("LinkedTab") = arr(1)
            End If
            ' Clear Calendar cache
            FileSystemController.ClearCalendarCache()
            Response.Redirect(Globals.NavigateURL())

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Response.Redirect(Globals.NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

End Class
