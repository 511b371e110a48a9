Imports System.Web.UI
Imports DotNetNuke
Imports DotNetNuke.Framework
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security
Imports System.Text

Public MustInherit Class WidescreenTour2
    Inherits DisplayCtlBase

    Protected WithEvents cboParentAlbum As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ucNumericPagination As NumericPagination
    Protected WithEvents lstPhotoList As System.Web.UI.WebControls.DataList
    Protected WithEvents cboPageSize As System.Web.UI.WebControls.DropDownList
    Protected pnlPageSize As System.Web.UI.WebControls.Panel
    Protected trHeader As System.Web.UI.HtmlControls.HtmlTableRow


#Region "Public Properties"

    ''' <summary>
    ''' Filled only as a side effect of reading DataHtml, so Preview stays empty until DataHtml has
    ''' been evaluated, and it also stays empty if the first album in the flattened list has no
    ''' photos.
    ''' </summary>
    Private _preview As String = ""
    Public ReadOnly Property Preview() As String
        Get
            Return _preview
        End Get
    End Property

#End Region


    ''' <summary>
    ''' HTML-encodes the text and turns single quotes into &amp;#39;. Every attribute that DataHtml
    ''' writes is wrapped in single quotes, so a quote in a title or path cannot end the attribute
    ''' early.
    ''' </summary>
    Private Function FormatHtmlString(ByVal strHtml As String) As String
        strHtml = System.Web.HttpUtility.HtmlEncode(strHtml).Replace("'", "&#39;")
        Return strHtml
    End Function

    ''' <summary>
    ''' Builds the markup the client script reads: one div.album per album that has photos, each
    ''' holding div.photo children whose attributes carry the image, thumbnail, link and caption.
    ''' Albums are first flattened from the root so that nested albums are listed in place of their
    ''' parents.
    ''' </summary>
    Public ReadOnly Property DataHtml() As String
        Get
            Dim sb As StringBuilder

            Dim n, m, photosCount As Integer
            ' Both limits are read through the default ModuleUserSetting property. Only negative
            ' results are replaced by 10 and 100; a value of 0 is kept.
            n = Utility.SafeToInt(Me("WidescreenTour2_MaxAlbums"))
            m = Utility.SafeToInt(Me("WidescreenTour2_MaxSlides"))
            If n < 0 Then n = 10
            If m < 0 Then m = 100

            ' The root albums come from ListAlbums(0). With none, the property returns an empty
            ' string and no markup is produced.
            Dim list As ArrayList = ListAlbums(0)
            If list.Count = 0 Then Return ""

            ' Each pass walks the list. An album with sub-albums is removed, and ListAlbums for
            ' that album is inserted at the same index. For example, [A(2 subs), B] becomes [A1,
            ' A2, B]. The For loop then moves on to the next index, so the inserted children are
            ' checked on the next Do pass. The passes end when the element being visited is the
            ' last one in the list and has no sub-albums.
            Do While list.Count > 0
                For i As Integer = 0 To list.Count - 1
                    If i >= list.Count Then Exit For
                    Dim a As AlbumInfo = CType(list(i), AlbumInfo)
                    If a.SubAlbums > 0 Then
                        list.RemoveAt(i)
                    Else
                        If i = list.Count - 1 Then Exit Do
                    End If

                    list.InsertRange(i, ListAlbums(a.ItemId))
                Next
            Loop

            sb = New StringBuilder()
            photosCount = 0
            For i As Integer = 0 To list.Count - 1
                ' photosCount rises once for each album that has photos. After more than m such
                ' albums have been written, the remaining albums are skipped.
                If photosCount > m Then Exit For
                Dim album As AlbumInfo = CType(list(i), AlbumInfo)
                ' Albums without photos produce no div.album at all, although any of their
                ' sub-albums were already put in their place above.
                If album.Photos > 0 Then
                    photosCount = photosCount + 1
                    ' The album folder is the portal home directory plus the album's
                    ' ServerPath_Left, so image and logo paths are relative to the portal.
                    Dim albumPath As String = PortalSettings.HomeDirectory & AlbumController.Get(album.ItemId).ServerPath_Left & "/"
                    Dim photos As ArrayList = ListPhotos(album.ItemId, 3, True)
                    Dim logo As String = album.Logo
                    ' A logo that is not a URL is taken as a file name inside the album's tn
                    ' folder.
                    If Not Utility.IsURL(logo) Then logo = $"{albumPath}/tn/{album.Logo}"
                    sb.Append($"<div class='album' umgid='{album.ItemId.ToString()}' title='{FormatHtmlString(album.Title)}' logo='{FormatHtmlString(logo)}'>")
                    For j As Integer = 0 To photos.Count - 1
                        If j > m Then Exit For
                        Dim photo As PhotoInfo = CType(photos(j), PhotoInfo)

                        Dim imageFilePath As String = ""
                        Dim thumbnailFilePath As String = ""
                        Dim iconFilePath As String = ""
                        FormatedFilePaths(photo, imageFilePath, thumbnailFilePath, iconFilePath)
                        ' The case i + j = 0 holds only for the first photo of the first album in
                        ' the list, and that photo's full image becomes the preview tag.
                        If i + j = 0 Then
                            _preview = $"<img src='{FormatHtmlString(imageFilePath)}' />"
                        End If

                        ' This tag is left open here, because the description branch below decides
                        ' whether to close it before adding a child element or to add one more
                        ' attribute first.
                        sb.Append($"<div class='photo' umgid='{photo.ItemId.ToString()}' title='{FormatHtmlString(photo.Title)}' link='{FormatHtmlString(photo.SafeLink)}' image='{FormatHtmlString(imageFilePath)}' thumb='{FormatHtmlString(thumbnailFilePath)}' ")
                        ' A description containing "<" is treated as HTML. It is passed through
                        ' PortalSecurity.InputFilter with NoScripting and placed in a child
                        ' div.description, not in an attribute.
                        If photo.Description.IndexOf("<") >= 0 Then
                            sb.Append(">")
                            sb.Append($"<div class='description'>{New PortalSecurity().InputFilter(photo.Description, PortalSecurity.FilterFlag.NoScripting)}</div")
                        ElseIf photo.Description <> "" Then
                            sb.Append($" description='{FormatHtmlString(photo.Description)}'")
                        End If
                        sb.Append("></div>")
                        sb.Append(vbCrLf)
                    Next
                    sb.Append("</div>")
                    sb.Append(vbCrLf)
                End If
            Next

            Return sb.ToString()
        End Get
    End Property

    ''' <summary>
    ''' In personal-gallery mode the user id is appended to the key, so each user keeps separate
    ''' settings. For example, WST2_Autoplay for user 42 is read as WST2_Autoplay42. The appearance
    ''' editor uses the same key scheme when it saves.
    ''' </summary>
    Default Public Overloads ReadOnly Property ModuleUserSetting(ByVal key As String) As String
        Get
            If GalleryMode = RunMode.PersonalGallery Then Return UPGSetting($"{key}{UserId.ToString()}")
            Return UPGSetting(key)
        End Get
    End Property

    Public ReadOnly Property BackgroundColor() As String
        Get
            Dim s As String = ModuleUserSetting("WST2_BackgroundColor")
            ' The stored color is hex without the leading #. For example, 336699 becomes
            ' background-color:#336699;. An empty setting yields an empty string, so no style is
            ' applied.
            If s <> "" Then
                s = $"background-color:#{s};"
            Else
                s = ""
            End If
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Builds the body of a JavaScript object literal, without braces, for the client script. Every
    ''' entry except showMenu ends with ", ", so the optional defaultAlbum entry adds its own
    ''' leading comma.
    ''' </summary>
    Public ReadOnly Property Params() As String
        Get
            Dim sb As New System.Text.StringBuilder()

            ' Only the exact string "False" turns these options off, so an unset or empty setting
            ' leaves autoplay, looping and auto-hide on.
            If ModuleUserSetting("WST2_Autoplay") <> "False" Then
                sb.Append("autoPlay:true, ")
            End If

            If ModuleUserSetting("WST2_LoopPlay") <> "False" Then
                sb.Append("loopPlay:true, ")
            End If

            If ModuleUserSetting("WST2_AutoHide") <> "False" Then
                sb.Append("autoHide:true, ")
            End If

            ' autoPlayVideo is always written, and is true unless the setting is exactly "False".
            If ModuleUserSetting("WST2_AutoPlayVideo") = "False" Then
                sb.Append("autoPlayVideo:false, ")
            Else
                sb.Append("autoPlayVideo:true, ")
            End If

            ' These setting values are placed between single quotes in the script without any
            ' encoding.
            sb.Append($"foldAndButtons:'{ModuleUserSetting("WST2_FoldAndButtons")}', ")

            sb.Append($"captionStyle:'{ModuleUserSetting("WST2_CaptionStyle")}', ")
            sb.Append($"useHtml5:{UseHtml5.ToString().ToLower()}, ")
            ' The logo size comes from the gallery-wide integer settings through CInt, not from
            ' the per-user WST2 keys.
            sb.Append($"logoWidth:{CInt(UPGSetting(UPGSettingKey_Int.AlbumLogoWidth)).ToString()}, logoHeight:{CInt(UPGSetting(UPGSettingKey_Int.AlbumLogoHeight)).ToString()}, ")

            Dim n As String = ModuleUserSetting("WST2_MenuWidth")
            ' Menu width and play speed are written only when set, so the script's own defaults
            ' apply otherwise.
            If n <> "" Then sb.Append($"menuWidth:{n}, ")

            Dim s As String = ModuleUserSetting("WST2_PlaySpeed")
            If s <> "" Then sb.Append($"playSpeed:{s}, ")

            sb.Append($"modulePath:'{ModulePath}', ")
            sb.Append($"showMenu:'{ModuleUserSetting("WST2_ShowMenu")}'")

            ' An explicit AlbumId takes precedence over DefaultAlbum. If neither is positive, no
            ' default album is sent.
            If AlbumId > 0 Then
                sb.Append($", defaultAlbum:{AlbumId.ToString()}")
            ElseIf DefaultAlbum > 0 Then
                sb.Append($", defaultAlbum:{DefaultAlbum.ToString()}")
            End If

            Return sb.ToString()
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' jQuery is registered before the mousewheel plugin and the tour script, because both of
        ' those extend or use jQuery.
        RegisterScriptLibrary("jquery.min.js")
        RegisterScriptLibrary("../Htmlslide/Scripts/jquery.mousewheel.min.js")

        RegisterScriptLibrary("WidescreenTour2.js")
        ' The stylesheet link is registered as a client script block under the key
        ' WidescreenTour2, so it is emitted once per page.
        DotNetNuke.UI.Utilities.ClientAPI.RegisterClientScriptBlock(Page, "WidescreenTour2", $"<link rel=""stylesheet"" type=""text/css"" href=""{ResolveUrl("css/WidescreenTour2/WidescreenTour2.css")}"" />")
    End Sub

    ''' <summary>
    ''' Converts an infix expression to a "|"-separated postfix string with an operator stack, then
    ''' evaluates it. For example, 2*(3+4) becomes 2|3|4|+|*, which evaluates to "14". Only digit
    ''' runs count as numbers, and spaces are removed first.
    ''' </summary>
    Private Function CalculateParenthesesExpression_r(ByVal Expression As String) As String
        Dim Stack() As String
        Dim StackHead As String = ""
        Dim Buf As String
        Dim Buf1 As String

        ReDim Stack(-1)

        Expression = Expression.Replace(" ", "")

        While Expression.Length > 0
            Buf = ""
            ' Consecutive digits form one operand, which is appended to the output followed by a
            ' separator.
            If Char.IsNumber(Expression(0)) Then
                While Char.IsNumber(Expression(0))
                    Buf = Buf & Expression(0).ToString()
                    Expression = Expression.Substring(1)
                    If Expression = "" Then Exit While
                End While
                StackHead = StackHead & Buf & "|"
            Else
                Dim bolFlag As Integer
                If Expression.Length > 0 AndAlso Expression(0).ToString() = "(" Then
                    bolFlag = 1
                Else
                    bolFlag = 0
                End If
                ' "(" is pushed as a marker. The matching ")" pops operators to the output until
                ' it reaches the marker, and the marker itself is discarded.
                If bolFlag Then
                    ReDim Preserve Stack(Stack.Length)
                    Stack(Stack.Length - 1) = "("

                    Expression = Expression.Substring(1)
                ElseIf Expression.Length > 0 AndAlso Expression(0).ToString() = ")" Then
                    Buf = ""
                    Do
                        If Stack(Stack.Length - 1).ToString() <> "(" Then
                            Buf = Buf & Stack(Stack.Length - 1).ToString() & "|"
                            ReDim Preserve Stack(Stack.Length - 2)
                        Else
                            ReDim Preserve Stack(Stack.Length - 2)
                            Exit Do
                        End If
                    Loop While True

                    StackHead = StackHead & Buf
                    Expression = Expression.Substring(1)
                ElseIf Expression.Length > 0 AndAlso (Expression(0).ToString() = "*" OrElse Expression(0).ToString() = "/" OrElse Expression(0).ToString() = "+" OrElse Expression(0).ToString() = "-") Then
                    Buf = ""
                    Buf1 = Expression(0).ToString()
                    If Stack.Length > 0 Then
                        ' An operator is pushed directly after "(" or when it binds tighter than
                        ' the top of the stack (* or / over + or -). Otherwise exactly one
                        ' operator is popped to the output first. For example, 2-3-4 gives
                        ' 2|3|-|4|-, which is (2-3)-4 = -5.
                        If Stack(Stack.Length - 1).ToString() = "(" OrElse verifyOperatorPriority(Buf1, Stack(Stack.Length - 1).ToString()) Then
                            ReDim Preserve Stack(Stack.Length)
                            Stack(Stack.Length - 1) = Buf1
                        Else
                            Buf = Buf & Stack(Stack.Length - 1).ToString() & "|"
                            ReDim Preserve Stack(Stack.Length - 2)
                            ReDim Preserve Stack(Stack.Length)
                            Stack(Stack.Length - 1) = Buf1
                            StackHead = StackHead & Buf
                        End If
                    Else
                        ReDim Preserve Stack(Stack.Length)
                        Stack(Stack.Length - 1) = Buf1
                    End If

                    Expression = Expression.Substring(1)
                Else
                    ' Any other character, such as a letter or a dot, is skipped.
                    Expression = Expression.Substring(1)
                End If
            End If
        End While

        ' Operators still on the stack are emitted from the top down, and the final separator is
        ' trimmed so the postfix string does not end with "|".
        Buf = ""
        While Stack.Length <> 0
            Buf = Buf & Stack(Stack.Length - 1).ToString() & "|"
            ReDim Preserve Stack(Stack.Length - 2)
        End While
        StackHead = StackHead & Buf.Substring(0, Buf.Length - 1)
        Return CalculateParenthesesExpressionEx(StackHead)
    End Function

    ''' <summary>
    ''' Evaluates the postfix string from left to right. A token whose first character is a digit is
    ''' pushed. An operator pops the right operand and then the left one, and pushes the result as
    ''' text. Arithmetic is done in Single precision.
    ''' </summary>
    Private Function CalculateParenthesesExpressionEx(ByVal Expression As String) As String
        Dim Stack() As String
        Dim arrExp() As String
        Dim i As Integer
        Dim operand1 As Single
        Dim operand2 As Single

        ReDim Stack(-1)

        Expression = Expression.Replace(" ", "")
        arrExp = Expression.Split(Convert.ToChar("|"))

        For i = 0 To arrExp.Length() - 1
            If Char.IsNumber(arrExp(i), 0) Then
                ReDim Preserve Stack(Stack.Length)
                Stack(Stack.Length - 1) = arrExp(i).ToString()
            Else
                ' The right operand is popped first, so that for 5|2|- the result is 5 - 2 and not
                ' 2 - 5.
                operand2 = Convert.ToDouble(Stack(Stack.Length - 1))
                ReDim Preserve Stack(Stack.Length - 2)

                operand1 = Convert.ToDouble(Stack(Stack.Length - 1))
                ReDim Preserve Stack(Stack.Length - 2)

                ReDim Preserve Stack(Stack.Length)
                Stack(Stack.Length - 1) = calculate(operand1, operand2, arrExp(i)).ToString()
            End If
        Next
        ' After a well-formed expression, exactly one value is left on the stack, and that value
        ' is the result.
        Return Stack(0).ToString()
    End Function

    ''' <summary>
    ''' Returns True only when Operator1 is * or / and Operator2 is + or -. Operators of equal rank
    ''' give False, which makes the caller pop before pushing, so equal-rank operators group to the
    ''' left.
    ''' </summary>
    Private Function verifyOperatorPriority(ByVal Operator1 As String, ByVal Operator2 As String) As Boolean
        Dim bolFlag As Integer
        If Operator1 = "*" AndAlso Operator2 = "+" Then
            bolFlag = 1
        Else
            bolFlag = 0
        End If
        If bolFlag Then
            Return True
        End If

        Dim bolFlag1 As Integer
        If Operator1 = "*" AndAlso Operator2 = "-" Then
            bolFlag1 = 1
        Else
            bolFlag1 = 0
        End If
        If bolFlag1 Then
            Return True
        End If

        Dim bolFlag2 As Integer
        If Operator1 = "/" AndAlso Operator2 = "+" Then
            bolFlag2 = 1
        Else
            bolFlag2 = 0
        End If
        If bolFlag2 Then
            Return True
        End If

        Dim bolFlag3 As Integer
        If Operator1 = "/" AndAlso Operator2 = "-" Then
            bolFlag3 = 1
        Else
            bolFlag3 = 0
        End If
        If bolFlag3 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' An operator that is not one of the four cases returns operand1 unchanged. Division by zero
    ''' follows Single rules and yields Infinity or NaN rather than an exception.
    ''' </summary>
    Private Function calculate(ByVal operand1 As Single, ByVal operand2 As Single, ByVal operator2 As String) As Single
        Select Case operator2
            Case "*"
                operand1 = operand1 * operand2

            Case "/"
                operand1 = operand1 / operand2

            Case "+"
                operand1 = operand1 + operand2

            Case "-"
                operand1 = operand1 - operand2

        End Select

        Return operand1
    End Function

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
