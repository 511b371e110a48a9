' Exposes a titled text-entry user control whose properties pass straight through to its child
' controls (lbTitle, txtValue, rq, tdlb), so it keeps no state of its own. The string setters for
' CSS and width ignore empty input, which leaves whatever the markup already set.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TextBoxValue
    Inherits System.Web.UI.UserControl
    Public Property IsRequire() As Boolean
        Get
            ' The required flag is the Enabled state of rq itself, so reading it back reflects any
            ' change made elsewhere to that control.
            Return rq.Enabled
        End Get
        Set(ByVal value As Boolean)
            rq.Enabled = value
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

    Public WriteOnly Property TextBoxWidth() As Integer

        Set(ByVal value As Integer)

            ' The integer becomes a string with no unit, so Unit.Parse reads it as pixels; for
            ' example, 200 becomes 200px.
            txtValue.Width = Unit.Parse(value.ToString)
        End Set
    End Property

    Public Sub SetTextBoxHeight(ByVal Height As Integer, ByVal IsMultiLine As Boolean)

        ' A height is applied only for a multi-line box with a positive height; for example, (0,
        ' True) produces a single-line box and leaves the existing height unchanged.
        If IsMultiLine And Height > 0 Then
            'setup multi line text box
            txtValue.Height = Unit.Parse(Height.ToString)
            txtValue.TextMode = TextBoxMode.MultiLine
        Else
            'set regular text box
            txtValue.TextMode = TextBoxMode.SingleLine
        End If

    End Sub

    Public Property InputValue() As String
        Get
            Return txtValue.Text
        End Get
        Set(ByVal value As String)
            txtValue.Text = value
        End Set
    End Property

    Public WriteOnly Property LabelCSS() As String
        Set(ByVal value As String)
            ' In Visual Basic, Nothing = "" is True, so a null value is skipped just like an empty
            ' one.
            If Not (value = "") Then
                tdlb.Attributes("class") = value
            End If
        End Set
    End Property


    Public WriteOnly Property LabelWidth() As String
        Set(ByVal Value As String)
            If Not (Value = "") Then
                tdlb.Width = Value
            End If
        End Set
    End Property

    Public WriteOnly Property EnterBoxCSS() As String
        Set(ByVal Value As String)
            If Not (Value = "") Then
                txtValue.CssClass = Value
            End If
        End Set
    End Property

    Public WriteOnly Property EnterBoxWidth() As String
        Set(ByVal Value As String)
            If Not (Value = "") Then
                ' This setter accepts any unit string, such as "50%" or "120px", whereas
                ' TextBoxWidth only takes pixel integers.
                txtValue.Width = Unit.Parse(Value)
            End If
        End Set
    End Property
End Class
