' Wraps a titled numeric input as a user control whose rv bounds and message come from the
' MinValue, MaxValue and IsInteger setters and are completed in Page_Load. The bound setters have
' to run before Load, because Page_Load fills in only the bounds still empty at that point and
' later setters see those filled values.
Imports System.Web.UI.WebControls

Public Class IntegerValue
    Inherits System.Web.UI.UserControl

#Region "Public Property"
    Public Property IsRequire() As Boolean
        Get
            Return rq.Enabled
        End Get
        Set(ByVal Value As Boolean)
            rq.Enabled = Value
        End Set
    End Property
    Public WriteOnly Property IsInteger() As Boolean
        Set(ByVal Value As Boolean)
            ' False switches rv.Type to Double, yet the default bounds Page_Load fills in are
            ' still the Integer limits.
            If Value Then
                rv.Type = ValidationDataType.Integer
            Else
                rv.Type = ValidationDataType.Double
            End If
        End Set
    End Property
    Public Property Title() As String
        Get
            Return lbTitle.Text
        End Get
        Set(ByVal Value As String)
            lbTitle.Text = Value
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return lbTitle.HelpText
        End Get
        Set(ByVal Value As String)
            lbTitle.HelpText = Value
        End Set
    End Property

    Public WriteOnly Property DefaultValue() As String
        Set(ByVal Value As String)
            ' Writes the same text box that InputValue reads, so a later assignment replaces what
            ' the user typed.
            txtValue.Text = Value
        End Set
    End Property
    Public ReadOnly Property InputValue() As String
        Get
            Return txtValue.Text
        End Get

    End Property
    Public WriteOnly Property MaxValue() As String
        Set(ByVal Value As String)
            ' An empty maximum is ignored here while MinValue stores even an empty minimum; the
            ' message is rebuilt from both bounds, so min "1" and max "10" give "(1-10)".
            If Value <> "" Then
                rv.MaximumValue = Value
                rv.ErrorMessage = "(" & rv.MinimumValue & "-" & rv.MaximumValue & ")"

            End If

        End Set

    End Property
    Public WriteOnly Property MinValue() As String
        Set(ByVal Value As String)

            rv.MinimumValue = Value
            rv.ErrorMessage = "(" & rv.MinimumValue & "-" & rv.MaximumValue & ")"

        End Set

    End Property

    Public WriteOnly Property LabelCSS() As String
        Set(ByVal Value As String)
            If Value <> "" Then
                tdlb.Attributes("class") = Value
            End If
        End Set
    End Property
    Public WriteOnly Property LabelWidth() As String
        Set(ByVal Value As String)
            If Value <> "" Then
                tdlb.Width = Value
            End If
        End Set
    End Property
    Public WriteOnly Property EnterBoxCSS() As String
        Set(ByVal Value As String)
            If Value <> "" Then
                txtValue.CssClass = Value
            End If
        End Set
    End Property
    Public WriteOnly Property EnterBoxWidth() As String
        Set(ByVal Value As String)
            If Value <> "" Then
                txtValue.Width = System.Web.UI.WebControls.Unit.Parse(Value)
            End If
        End Set
    End Property
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills only missing bounds: with max "10" and no min, the minimum becomes -2147483648 and
        ' the message "<=10"; with both set, the "(min-max)" message from the setters stays.
        If rv.MinimumValue = "" And rv.MaximumValue = "" Then
            rv.MinimumValue = Integer.MinValue.ToString
            rv.MaximumValue = Integer.MaxValue.ToString
            rv.ErrorMessage = "Invalid"
        ElseIf rv.MinimumValue = "" Then
            rv.MinimumValue = Integer.MinValue.ToString
            rv.ErrorMessage = "<=" + rv.MaximumValue
        ElseIf rv.MaximumValue = "" Then
            rv.MaximumValue = Integer.MaxValue.ToString
            rv.ErrorMessage = ">=" + rv.MinimumValue
        End If
    End Sub
End Class
