' Wraps a localized label and a drop-down list into one reusable field whose choices come from a
' single delimited string. Callers set Values to fill the list, then set or read SelectedValue.
' Values must be set before SelectedValue, because the selection can only find items that already
' exist. Title, HelpText, LabelCSS and LabelWidth only caption or style the label cell.
Imports DotNetNuke
Imports System.Collections.Generic
Imports System
Imports System.Web.UI.WebControls
Public Class DropDownListValue
    Inherits System.Web.UI.UserControl

    Protected WithEvents tdlb As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbTitle As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents Td1 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents cboSelector As Global.System.Web.UI.WebControls.DropDownList

    ''' <summary>
    ''' Expects "Text,Value" pairs separated by semicolons, so "Red,1;Blue,2" yields items Red/1 and
    ''' Blue/2. An empty string leaves the existing items untouched instead of clearing them.
    ''' </summary>
    Public WriteOnly Property Values() As String
        Set(ByVal value As String)
            If value <> "" Then
                cboSelector.Items.Clear()
                Dim list() As String = value.Split(";".ToCharArray())
                For Each s As String In list
                    If s <> "" AndAlso s.Trim <> "" Then
                        Dim l() As String = s.Split(",".ToCharArray())
                        ' Pieces that do not split into exactly two parts, such as "Solo" or
                        ' "A,B,C", are skipped silently.
                        If l.Length = 2 Then
                            Dim lis As New ListItem()
                            lis.Text = l(0)
                            lis.Value = l(1)
                            cboSelector.Items.Add(lis)
                        End If
                    End If
                Next
            End If
        End Set
    End Property
    Public Property Title() As String
        Get
            Return lbTitle.Text
        End Get
        Set(ByVal value As String)
            lbTitle.Text = value
        End Set
    End Property
    Public Property HelpText() As String
        Get
            Return lbTitle.HelpText
        End Get
        Set(ByVal value As String)
            lbTitle.HelpText = value
        End Set
    End Property
    Public WriteOnly Property LabelCSS() As String
        Set(ByVal value As String)
            ' Empty values are ignored, so the cell keeps the class or width it already had.
            If value <> "" Then
                tdlb.Attributes("class") = value
            End If
        End Set
    End Property
    Public WriteOnly Property LabelWidth() As String
        Set(ByVal value As String)
            If value <> "" Then
                tdlb.Width = value
            End If
        End Set
    End Property

    Public Property SelectedValue() As String
        Get
            Return cboSelector.SelectedValue
        End Get
        Set(ByVal value As String)
            ' Clearing first stops a DropDownList from having two items marked selected, which it
            ' rejects. If no item has the given value, nothing ends up marked.
            cboSelector.SelectedIndex = -1
            If cboSelector.Items.FindByValue(value) IsNot Nothing Then
                cboSelector.Items.FindByValue(value).Selected = True
            End If

        End Set
    End Property
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub


End Class
