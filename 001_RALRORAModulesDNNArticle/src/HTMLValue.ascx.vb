' Wraps a titled text-entry row as a user control whose properties pass straight through to
' lbTitle, txtContent, rq and the tdlb cell, so every value lives in those child controls rather
' than in fields of its own.
Imports System.Web.UI.WebControls

Public Class HTMLValue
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
    Public WriteOnly Property TextBoxWidth() As Integer
        Set(ByVal Value As Integer)
            ' Unit.Parse on the number's text gives a pixel unit, so 300 becomes 300px.
            txtContent.Width = System.Web.UI.WebControls.Unit.Parse(Value.ToString())
        End Set
    End Property

    Public WriteOnly Property TextBoxHeight() As Integer
        Set(ByVal Value As Integer)
            txtContent.Height = System.Web.UI.WebControls.Unit.Parse(Value.ToString())
        End Set
    End Property

    Public Property InputValue() As String
        Get
            Return txtContent.Text
        End Get
        Set(ByVal Value As String)
            txtContent.Text = Value
        End Set
    End Property

    Public WriteOnly Property LabelCSS() As String
        Set(ByVal Value As String)
            ' Empty values are ignored and leave whatever the markup set; LabelWidth and
            ' EnterBoxWidth follow the same rule.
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
    Public WriteOnly Property EnterBoxWidth() As String
        Set(ByVal Value As String)
            If Value <> "" Then
                ' Takes a string rather than an Integer, so Unit.Parse also accepts units such as
                ' "50%".
                txtContent.Width = System.Web.UI.WebControls.Unit.Parse(Value)
            End If
        End Set
    End Property

#End Region

End Class
