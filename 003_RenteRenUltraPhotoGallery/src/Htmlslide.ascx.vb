Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.DataList
Imports System.Web.UI.HtmlControls

''' <summary>
''' Renders a photo slideshow from module settings, which are read through the default property.
''' DataHtml builds one markup block per slide, Template_Style and Template_Script load the chosen
''' template's CSS and script, and the Transition_* properties load the transition scripts.
''' </summary>
Public MustInherit Class Htmlslide
    Inherits DisplayCtlBase

    Protected WithEvents cboParentAlbum As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ucNumericPagination As NumericPagination
    Protected WithEvents lstPhotoList As System.Web.UI.WebControls.DataList
    Protected WithEvents cboPageSize As System.Web.UI.WebControls.DropDownList
    Protected pnlPageSize As System.Web.UI.WebControls.Panel
    Protected trHeader As System.Web.UI.HtmlControls.HtmlTableRow

    Public ReadOnly Property DataHtml() As String
        Get
            ' Gathers the photos of every album returned by ListAlbums(0), then optionally
            ' shuffles and trims them. The result is one string with a CRLF-terminated markup line
            ' per slide.
            Dim AllPhotos As New ArrayList
            Dim FilteredPhotos As New ArrayList
            Dim albumList As ArrayList = ListAlbums(0)
            Dim Results As New StringBuilder
            Dim MaxSlides As Integer
            Dim ChooseSlides As String

            For i As Integer = 0 To albumList.Count - 1
                Dim album As AlbumInfo = DirectCast(albumList(i), AlbumInfo)
                ' Albums whose photo count is zero are skipped, so no listing call is made for
                ' them.
                If album.Photos > 0 Then
                    Dim albumPhotos As ArrayList = ListPhotos(album.ItemId, 1, True)
                    AllPhotos.AddRange(albumPhotos)
                End If
            Next
            'FilteredPhotos
            MaxSlides = Utility.SafeToInt(Me("Htmlslide_Transition_MaxSlides"))
            ChooseSlides = Me("Htmlslide_Transition_ChooseSlides")
            ' Any other value, including empty, keeps the photos in listing order.
            If ChooseSlides = "Random" Then
                Dim rnd As New Random
                ' Each pass moves one randomly chosen element, so AllPhotos is drained and
                ' FilteredPhotos ends up as a random permutation of it.
                Do While (AllPhotos.Count > 0)

                    Dim MyRemoving As Integer = rnd.Next(AllPhotos.Count)
                    FilteredPhotos.Add(AllPhotos.Item(MyRemoving))
                    AllPhotos.RemoveAt(MyRemoving)
                Loop
            Else
                ' This assigns the same list rather than a copy, so the trim below acts on
                ' AllPhotos too.
                FilteredPhotos = AllPhotos
            End If
            ' A MaxSlides of zero or less means no limit. With MaxSlides 5 and 12 photos,
            ' RemoveRange(5, 7) keeps the first five, which are random picks when shuffling is on.
            If MaxSlides > 0 And MaxSlides < FilteredPhotos.Count Then FilteredPhotos.RemoveRange(MaxSlides, FilteredPhotos.Count - MaxSlides)

            For counter As Integer = 0 To FilteredPhotos.Count - 1
                Dim photo As PhotoInfo = DirectCast(FilteredPhotos.Item(counter), PhotoInfo)
                Dim imagePath As String = ""
                Dim thumbImagePath As String = ""
                Dim strPhotoUrl As String = ""
                ' imagePath, thumbImagePath and strPhotoUrl are filled in by reference.
                FormatedFilePaths(photo, imagePath, thumbImagePath, strPhotoUrl)
                Dim url As String = photo.SafeLink
                ' An unset taken date (MinValue) falls back to the creation date.
                Dim takenDate As DateTime = If(photo.TakenDate = DateTime.MinValue, photo.CreatedDate, photo.TakenDate)
                Dim takenDateText As String = takenDate.ToShortDateString & " " & takenDate.ToLongTimeString
                ' In Freetext mode no image tag is written, so the slide carries only its title,
                ' description, date, id and link.
                If Me("Htmlslide_Transition_SlideshowMode") = "Freetext" Then
                Else
                    ' Only the first slide gets a real src. Later slides are hidden and hold the
                    ' path in a largeurl attribute, so the browser does not fetch them with the
                    ' page. The alt attribute carries the thumbnail path.
                    Dim imageSRC As String = If(counter = 0, "src", " style='display:none;' largeurl")
                    Results.Append("<img class='image' " & imageSRC & "='" _
                                    & imagePath & "' alt='" & thumbImagePath & "' border='0' />")
                End If
                ' Title and description are HTML-encoded, while the date text and paths are
                ' appended as they are.
                Results.Append("<div class='title'>" & System.Web.HttpUtility.HtmlEncode(photo.Title) & "</div><div class='description'>" _
                                & System.Web.HttpUtility.HtmlEncode(photo.Description) & "</div>")
                Results.Append("<div class='takendate'>" & takenDateText & "</div>")


                ' The photo id travels in a hidden div so client script can read it for each
                ' slide.
                Results.Append("<div class='umgid' style='display:none;'>" & photo.ItemId.ToString & "</div>")
                If url <> "" Then
                    Results.Append("<a href='" & url & "' class='link'>" & Localize("More") & "</a>")
                Else
                    ' An empty anchor keeps the markup of every slide the same shape when a photo
                    ' has no link.
                    Results.Append("<a class='link'></a>")
                End If

                Results.Append(vbCrLf)

            Next
            Return Results.ToString
        End Get
    End Property


    ''' <summary>
    ''' Backs every Me(key) call in this class. In personal gallery mode the key gets the current
    ''' UserId appended, so each user has separate values; for user 7, "Htmlslide_Template" reads
    ''' "Htmlslide_Template7".
    ''' </summary>
    Default Public ReadOnly Property ModuleUserSetting(ByVal key As String) As String
        Get
            If GalleryMode = RenteRen.UltraPhotoGallery.RunMode.PersonalGallery Then
                Return UPGSetting(key & UserId.ToString)
            Else
                Return UPGSetting(key)
            End If
        End Get

    End Property


    Protected ReadOnly Property Transition_Image() As String
        Get
            ' Reads transitions/image/<name>.js from the module folder, with "fade" as the default
            ' name. [MODULEID] is replaced so the script text is specific to this module instance.
            Dim _transition As String = Me("Htmlslide_Transition_Image")
            If _transition = "" Then _transition = "fade"
            Dim fileContent As String = DotNetNuke.Common.Utilities.FileSystemUtils.ReadFile(Server.MapPath(ModulePath & "HtmlSlide/transitions/image/" & _transition & ".js"))
            fileContent = fileContent.Replace("[MODULEID]", ModuleId.ToString())
            Return fileContent
        End Get
    End Property
    ''' <summary>
    ''' Follows the same pattern as Transition_Image, but reads from the caption transition folder.
    ''' </summary>
    Protected ReadOnly Property Transition_Caption() As String
        Get
            Dim _transition As String = Me("Htmlslide_Transition_Caption")
            If _transition = "" Then _transition = "fade"
            Dim fileContent As String = DotNetNuke.Common.Utilities.FileSystemUtils.ReadFile(Server.MapPath(ModulePath & "HtmlSlide/transitions/caption/" & _transition & ".js"))
            fileContent = fileContent.Replace("[MODULEID]", ModuleId.ToString())
            Return fileContent
        End Get
    End Property
    ''' <summary>
    ''' Follows the same pattern, reading from the freetext transition folder.
    ''' </summary>
    Protected ReadOnly Property Transition_FreeText() As String
        Get
            Dim _transition As String = Me("Htmlslide_Transition_Freetext")
            If _transition = "" Then _transition = "fade"
            Dim fileContent As String = DotNetNuke.Common.Utilities.FileSystemUtils.ReadFile(Server.MapPath(ModulePath & "HtmlSlide/transitions/freetext/" & _transition & ".js"))
            fileContent = fileContent.Replace("[MODULEID]", ModuleId.ToString())
            Return fileContent
        End Get
    End Property

    Protected ReadOnly Property Transition_Scripts() As String
        Get
            ' Freetext mode uses only the freetext transition; every other mode joins the caption
            ' script and then the image script.
            If Me("Htmlslide_Transition_SlideshowMode") = "Freetext" Then
                Return Transition_FreeText
            End If
            Return Transition_Caption & vbCrLf & Transition_Image
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The template CSS goes into the page control with id "CSS" when the page has one.
        ' Otherwise it is registered as a style block keyed by module id, so each module instance
        ' registers it once.
        Dim cssFromSkin As HtmlGenericControl = New HtmlGenericControl("style")
        cssFromSkin.Attributes("type") = "text/css"
        cssFromSkin.InnerText = vbCrLf & Template_Style & vbCrLf
        Dim cssHolder As Control = Page.FindControl("CSS")
        If (Not cssHolder Is Nothing) Then
            cssHolder.Controls.Add(cssFromSkin)
        Else
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientScriptBlock(Page, "Template_Style" & ModuleId.ToString, "<style type='text/css'>  " & Template_Style & "   </style>")
        End If

        ' jQuery is registered before the plugin and slideshow scripts that are registered after
        ' it.
        RegisterScriptLibrary("jquery.min.js")

        Dim easing As String = Me("Htmlslide_Easing")
        ' linear and swing are the easings built into jQuery; any other easing name pulls in
        ' jQuery UI.
        If (easing <> "linear" And easing <> "swing") Then
            RegisterScriptLibrary("../Htmlslide/Scripts/jquery-ui-1.8.1.custom.min.js")
        End If


        Dim arrowKeyMode As String = Me("Htmlslide_Transition_ArrowKey")
        ' The mousewheel plugin is loaded unless the arrow key setting is exactly "DonotUse".
        If (arrowKeyMode <> "DonotUse") Then
            RegisterScriptLibrary("../Htmlslide/Scripts/jquery.mousewheel.min.js")
        End If

        RegisterScriptLibrary("../Htmlslide/Scripts/umgslide.js")
    End Sub

    ''' <summary>
    ''' Evaluates an infix arithmetic string. It first converts it to a pipe-separated postfix
    ''' string using aryOrder as an operator stack, then passes that to
    ''' CalculateParenthesesExpressionEx. Only digits, parentheses and + - * / are read; every other
    ''' character is dropped. For example, "2*(3+4)" becomes "2|3|4|+|*" and evaluates to "14".
    ''' </summary>
    Private Function CalculateParenthesesexpression_r(ByVal Expression As String) As String
        Dim aryOrder As New ArrayList
        Dim strPostfix As String = ""
        Dim strOperator As String

        Dim mynumber As String
        Expression = Expression.Replace(" ", "")

        Do While Expression.Length > 0
            mynumber = ""
            ' Consecutive digits form one number token, and each token is followed by "|".
            If Char.IsNumber(Expression(0)) Then
                Do While Char.IsNumber(Expression(0))
                    mynumber &= Expression(0).ToString
                    Expression = Expression.Substring(1)
                    If Expression = "" Then Exit Do
                Loop
                strPostfix = strPostfix & mynumber & "|"
            ElseIf (Expression.Length > 0 AndAlso Expression(0).ToString = "(") Then
                aryOrder.Add("(")
                Expression = Expression.Substring(1)
            ElseIf (Expression.Length > 0 AndAlso Expression(0).ToString = ")") Then
                mynumber = ""
                Do While True
                    If aryOrder(aryOrder.Count - 1).ToString <> "(" Then
                        mynumber = mynumber & aryOrder(aryOrder.Count - 1).ToString & "|"
                        aryOrder.RemoveAt(aryOrder.Count - 1)
                    Else
                        aryOrder.RemoveAt(aryOrder.Count - 1)
                        Exit Do
                    End If
                Loop

                strPostfix = strPostfix & mynumber
                Expression = Expression.Substring(1)

            ElseIf Expression.Length > 0 AndAlso (Expression(0).ToString = "*" OrElse Expression(0).ToString = "/" OrElse Expression(0).ToString = "+" OrElse Expression(0).ToString = "-") Then
                mynumber = ""
                strOperator = Expression(0).ToString
                If aryOrder.Count > 0 Then
                    ' The incoming operator is stacked on top of "(" or of an operator that binds
                    ' less tightly. Otherwise one stacked operator moves to the output first. For
                    ' "8-2+1", reaching "+" outputs "-", giving "8|2|-|1|+", which evaluates to 7.
                    If aryOrder(aryOrder.Count - 1).ToString = "(" OrElse verifyOperatorPriority(strOperator, aryOrder(aryOrder.Count - 1).ToString) Then
                        aryOrder.Add(strOperator)
                    Else
                        mynumber = mynumber & aryOrder(aryOrder.Count - 1).ToString & "|"
                        aryOrder.RemoveAt(aryOrder.Count - 1)
                        aryOrder.Add(strOperator)

                        strPostfix = strPostfix & mynumber
                    End If
                Else
                    aryOrder.Add(strOperator)
                End If

                Expression = Expression.Substring(1)
            Else
                Expression = Expression.Substring(1)
            End If
        Loop

        mynumber = ""

        ' Remaining operators are popped in reverse push order. The trailing "|" is trimmed so the
        ' later split yields no empty token.
        Do While aryOrder.Count <> 0
            mynumber = mynumber & aryOrder(aryOrder.Count - 1).ToString & "|"
            aryOrder.RemoveAt(aryOrder.Count - 1)

        Loop
        strPostfix &= mynumber.Substring(0, mynumber.Length - 1)

        Return CalculateParenthesesExpressionEx(strPostfix)
    End Function

    ''' <summary>
    ''' Evaluates the postfix string with a stack. Numbers are pushed; each operator pops the right
    ''' operand, then the left, and pushes the result as a string. Values pass through Single, so
    ''' results have single precision.
    ''' </summary>
    Private Function CalculateParenthesesExpressionEx(ByVal Expression As String) As String

        Dim aryOrder As New ArrayList
        Dim operad1 As Single
        Dim operad2 As Single
        Dim strs() As String

        Expression = Expression.Replace(" ", "")

        strs = Expression.Split(Convert.ToChar("|"))

        For i As Integer = 0 To strs.Length - 1
            ' A token starting with a digit is a number; any other token is treated as an
            ' operator.
            If Char.IsNumber(strs(i), 0) Then
                aryOrder.Add(strs(i).ToString)
            Else
                operad2 = Convert.ToDouble(aryOrder(aryOrder.Count - 1))
                aryOrder.RemoveAt(aryOrder.Count - 1)
                operad1 = Convert.ToDouble(aryOrder(aryOrder.Count - 1))
                aryOrder.RemoveAt(aryOrder.Count - 1)
                aryOrder.Add(calculate(operad1, operad2, strs(i)).ToString)
            End If
        Next

        Return aryOrder(0).ToString
    End Function

    ''' <summary>
    ''' Returns True only when Operator1 is * or / and Operator2 is + or -, meaning the first
    ''' operator binds more tightly.
    ''' </summary>
    Private Function verifyOperatorPriority(ByVal Operator1 As String, ByVal Operator2 As String) As Boolean

        If (Operator1 = "*" AndAlso Operator2 = "+") OrElse (Operator1 = "*" AndAlso Operator2 = "-") OrElse (Operator1 = "/" AndAlso Operator2 = "+") OrElse (Operator1 = "/" AndAlso Operator2 = "-") Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' An unrecognised operator returns operand1 unchanged. Single division by zero gives infinity
    ''' or NaN rather than an exception.
    ''' </summary>
    Private Function calculate(ByVal operand1 As Single, ByVal operand2 As Single, ByVal operator2 As String) As Single

        Select Case operator2
            Case "*"
                operand1 *= operand2
            Case "/"
                operand1 /= operand2
            Case "+"
                operand1 += operand2
            Case "-"
                operand1 -= operand2
        End Select

        Return operand1
    End Function
    ''' <summary>
    ''' Loads Script.js from templates/&lt;mode&gt;/&lt;template&gt;, with mode defaulting to
    ''' "image". An empty file yields "", and otherwise [MODULEID] is replaced.
    ''' </summary>
    Protected ReadOnly Property Template_Script() As String
        Get
            Dim l_Mode As String = Me("Htmlslide_Transition_SlideshowMode")
            If l_Mode = "" Then l_Mode = "image"
            Dim fileContent As String = DotNetNuke.Common.Utilities.FileSystemUtils.ReadFile(Server.MapPath(ModulePath & "HtmlSlide/templates/" & l_Mode & "/" & Template & "/Script.js"))
            If fileContent = "" Then
                Return ""
            End If
            fileContent = fileContent.Replace("[MODULEID]", ModuleId.ToString())
            Return fileContent
        End Get
    End Property

    Protected ReadOnly Property Template_Style() As String
        Get
            Dim l_BgColor As String = Me("Htmlslide_Transition_BgColor")
            Dim l_TextColor As String = Me("Htmlslide_Transition_TextColor")
            Dim l_CaptionTitleColor As String = Me("Htmlslide_Transition_CaptionTitleColor")
            Dim l_TextSize As Integer = Utility.SafeToInt(Me("Htmlslide_Transition_TextSize"))
            Dim l_Mode As String = Me("Htmlslide_Transition_SlideshowMode")
            If l_Mode = "" Then l_Mode = "image"
            ' The key covers every input to the substitutions below, so changing any of them
            ' creates a separate cache entry. Module id is not part of the key; [MODULEID] is
            ' replaced after the cache read, so instances with the same settings share one entry.
            Dim CacheKey As String = "Template_Style_" & l_Mode & "_" & Template & "_" & GalleryWidthEx.ToString() & "_" & GalleryHeightEx.ToString() & "_" & l_BgColor & "_" & l_TextColor & "_" & l_CaptionTitleColor & "_" & l_TextSize.ToString
            Dim fileContent As String = DotNetNuke.UI.Utilities.DataCache.GetCache(CacheKey)
            ' A cache miss returns Nothing, which compares equal to "" in VB.
            If fileContent = "" Then
                Dim fileContentt As String = DotNetNuke.Common.Utilities.FileSystemUtils.ReadFile(Server.MapPath(ModulePath & "HtmlSlide/templates/" & l_Mode & "/" & Template & "/" & "Style.css"))
                If fileContentt = "" Then
                    Return ""
                End If
                ' [CURRENTPATH] resolves to the template folder's URL, so the CSS can reference
                ' files inside that folder.
                fileContent = fileContentt.Replace("[CURRENTPATH]", ResolveUrl("HtmlSlide/templates/" & l_Mode & "/" & Template & "/"))
                fileContent = fileContent.Replace("[GALLERYWIDTH]", GalleryWidthEx.ToString())
                fileContent = fileContent.Replace("[GALLERYHEIGHT]", GalleryHeightEx.ToString())
                ' Empty colour settings fall back to built-in defaults, and a text size of zero or
                ' less becomes 12.
                If l_BgColor = "" Then l_BgColor = "333333"
                fileContent = fileContent.Replace("[BGCOLOR]", l_BgColor)
                If l_TextColor = "" Then l_TextColor = "ffffff"
                fileContent = fileContent.Replace("[TEXTCOLOR]", l_TextColor)
                If l_CaptionTitleColor = "" Then l_CaptionTitleColor = "E71A1A"
                fileContent = fileContent.Replace("[CAPTIONTITLECOLOR]", l_CaptionTitleColor)
                If l_TextSize <= 0 Then l_TextSize = 12
                fileContent = fileContent.Replace("[TEXTSIZE]", l_TextSize.ToString())

                ' The size placeholders are already replaced at this point. So with width 400,
                ' MATH[[GALLERYWIDTH]-20] has become MATH[400-20], and the first "]" after the
                ' token closes it. That token evaluates to "380", and every identical token is
                ' replaced in one pass.
                While fileContent.IndexOf("MATH[") > 0
                    Dim starting As Integer = fileContent.IndexOf("MATH[")
                    Dim ending As Integer = fileContent.IndexOf("]", starting) + 1
                    Dim mathKeyS As String = fileContent.Substring(starting, ending - starting)
                    Dim mathKey As String = mathKeyS.Substring(5, mathKeyS.Length - 6)
                    Dim mathCal As String = CalculateParenthesesexpression_r(mathKey)
                    fileContent = fileContent.Replace(mathKeyS, mathCal.ToString())
                End While
                ' The content is stored after the math evaluation, so later requests skip both the
                ' file read and the parsing.
                DotNetNuke.UI.Utilities.DataCache.SetCache(CacheKey, fileContent)
            End If
            fileContent = fileContent.Replace("[MODULEID]", ModuleId.ToString())
            Return fileContent
        End Get
    End Property

    Protected ReadOnly Property Template() As String
        Get
            ' A request can override the template through the HSTemplate query string, but only
            ' when IsTemplateFolderName accepts it. Otherwise the module setting is used,
            ' defaulting to "Default".
            Dim requestedTemplate As String = Request.QueryString("HSTemplate")
            If requestedTemplate <> "" AndAlso IsTemplateFolderName(requestedTemplate) Then
                Return requestedTemplate
            End If
            Dim l_template As String = Me("Htmlslide_Template")
            If l_template = "" Then l_template = "Default"
            Return l_template
        End Get
    End Property

    ''' <summary>
    ''' Accepts the value only as a single folder name. It must contain no invalid filename
    ''' characters and no path separators, and must not consist only of dots and spaces. So "..",
    ''' "a/b" and " . " are rejected, and the name stays one path segment under the templates folder
    ''' when paths are built from it.
    ''' </summary>
    Private Shared Function IsTemplateFolderName(ByVal name As String) As Boolean
        If name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 Then Return False
        If name.IndexOf("/"c) >= 0 OrElse name.IndexOf("\"c) >= 0 Then Return False
        Return name.Trim("."c, " "c) <> ""
    End Function

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
