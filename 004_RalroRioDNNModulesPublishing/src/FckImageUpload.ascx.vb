' User control that lets an editor pick an image through a pop-up gallery page and keeps the
' chosen path in a hidden field. On first load it fills the placeholders of a JavaScript
' window.open template from its properties and attaches the result to the browse button. It also
' renders a hidden thumbnail image whose ID includes the control ID. GetSelectedImagePath reads
' the path back and rewrites the application path to "~", and the remove button clears it.
' Properties must be set before Load for the script to reflect them.
Imports System.Web.UI
Imports DotNetNuke.Services.Localization
Imports System.Text.RegularExpressions

Partial Public MustInherit Class FckImageUpload
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Gallery page URL, resolved once per instance from the resource path and embedded in the
    ''' script template below.
    ''' </summary>
    Private relUrl As String = Common.ResolveUrl(Common.PathToResources + "controls/fckimagegallery.aspx")
    ''' <summary>
    ''' Template whose [[...]] tokens Page_Load replaces; OutsideID receives this control's ID, and
    ''' Scrollbars becomes 0 or 1.
    ''' </summary>
    Private fckScript As String = "javascript:a=window.open('" + relUrl + "?FCKTheme=Default&Type=Image&tabid=[[TabID]]&RootFolder=[[HomeDirectory]]&CurrentFolder=[[CurrentFolder]]&OutsideID=[[OutsideID]]','[[Name]]','height=[[Height]], width=[[Width]], scrollbars=[[Scrollbars]]'); return false;"

    Private _cssClass As String
    Private _browseText As String
    Private _removeText As String
    Private _thumbWidth As Integer
    Private _tabID As Integer
    Private _homeDirectory As String
    Private _currentFolder As String
    Private _height As Integer
    Private _width As Integer
    Private _scrollbars As Boolean
    Private _name As String

    Public Property CssClass() As System.String
        Get
            Return _cssClass
        End Get
        Set(ByVal Value As System.String)
            _cssClass = value
        End Set
    End Property

    Public Property BrowseText() As System.String
        Get
            Return _browseText
        End Get
        Set(ByVal Value As System.String)
            _browseText = value
        End Set
    End Property

    Public Property RemoveText() As System.String
        Get
            Return _removeText
        End Get
        Set(ByVal Value As System.String)
            _removeText = value
        End Set
    End Property

    Public Property ThumbWidth() As Integer
        Get
            Return _thumbWidth
        End Get
        Set(ByVal Value As Integer)
            _thumbWidth = value
        End Set
    End Property

    Public Property TabID() As Integer
        Get
            Return _tabID
        End Get
        Set(ByVal Value As Integer)
            _tabID = value
        End Set
    End Property

    Public Property HomeDirectory() As System.String
        Get
            Return _homeDirectory
        End Get
        Set(ByVal Value As System.String)
            _homeDirectory = value
        End Set
    End Property

    Public Property CurrentFolder() As System.String
        Get
            Return _currentFolder
        End Get
        Set(ByVal Value As System.String)
            _currentFolder = value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return _height
        End Get
        Set(ByVal Value As Integer)
            _height = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _width
        End Get
        Set(ByVal Value As Integer)
            _width = value
        End Set
    End Property

    Public Property Scrollbars() As Boolean
        Get
            Return _scrollbars
        End Get
        Set(ByVal Value As Boolean)
            _scrollbars = value
        End Set
    End Property

    Public Property Name() As System.String
        Get
            Return _name
        End Get
        Set(ByVal Value As System.String)
            _name = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registered on every request, postbacks included; ResolveUrl resolves the script relative
        ' to this control's folder.
        Page.ClientScript.RegisterClientScriptInclude("setURL", ResolveUrl("setURL.js"))

        ' Script, button texts and thumbnail markup are set only on the first request, and the
        ' controls' view state carries them through postbacks.
        If Not Page.IsPostBack Then
            ' prepare assign values
            Dim values As Dictionary(Of String, String) = New Dictionary(Of String, String)
            values.Add("[[OutsideID]]", ID)
            values.Add("[[TabID]]", TabID.ToString())
            ' Backslashes become forward slashes so a file-system-style path works inside a URL; a
            ' Nothing HomeDirectory throws here.
            values.Add("[[HomeDirectory]]", HomeDirectory.Replace("\", "/"))
            values.Add("[[CurrentFolder]]", CurrentFolder)
            values.Add("[[Height]]", Height.ToString())
            values.Add("[[Width]]", Width.ToString())
            ' Convert.ToInt32 maps True/False to 1/0 for the window features string.
            values.Add("[[Scrollbars]]", Convert.ToInt32(Scrollbars).ToString())
            values.Add("[[Name]]", Name)

            'prepare script generate
            Dim script As String = fckScript
            ' Replace substitutes every occurrence of each token, so a token used twice in the
            ' template is filled both times.
            For Each key As String In values.Keys
                script = script.Replace(key, values(key))
            Next

            btnBrowse.OnClientClick = script
            btnBrowse.Text = BrowseText
            btnRemove.Text = RemoveText

            ' The thumbnail starts hidden; "imgThumb" plus the control ID gives each instance a
            ' distinct element ID, and ThumbWidth fills {0}.
            litImage.Text = String.Format("<img id='imgThumb" + ID + "' width='{0}' style='display:none;' />", ThumbWidth)
        End If
        ' Runs on every request, giving the hidden field a class name specific to this instance.
        hidden_filePath.Attributes.Add("class", "hidden_filePath" + ID)
    End Sub

    ''' <summary>
    ''' Turns the stored absolute URL into an app-relative one. Under a virtual directory, e.g. root
    ''' "/site" and value "/Site/img/a.png", the case-insensitive regex gives "~/img/a.png", and
    ''' every match in the value is replaced, not only a leading one. At root "/", "/img/a.png"
    ''' becomes "~/img/a.png", and a blank value returns "".
    ''' </summary>
    Public Function GetSelectedImagePath() As String
        Dim root As String = Request.ApplicationPath
        If root <> "/" Then
            Dim result As String = Regex.Replace(hidden_filePath.Value, root.ToLower(), "~", RegexOptions.IgnoreCase)
            Return result
        Else
            If hidden_filePath.Value.Trim() <> "" Then
                Return "~" + hidden_filePath.Value
            Else
                Return hidden_filePath.Value.Trim()
            End If
        End If
    End Function

    ''' <summary>
    ''' Stores the value as given; GetSelectedImagePath expects an absolute URL path when it
    ''' converts it back.
    ''' </summary>
    Public Sub SetSelectedImagePath(ByVal value As String)
        hidden_filePath.Value = value
    End Sub

    Protected Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clearing the field makes GetSelectedImagePath return an empty string on this postback.
        hidden_filePath.Value = ""
    End Sub

End Class
