' Renders a photo gallery's items as HTML blocks, plus an options string for a client-side image
' stack script. DataHtml gathers photos from every album returned by ListAlbums(0) and filters
' them. It can shuffle and cap them by module settings, then writes one div per item. Params turns
' per-user or per-module settings into a JavaScript option fragment, read through
' ModuleUserSetting, whose key scheme HtmlImageStackAppearance also uses. Page_Load registers the
' scripts and stylesheet. A private evaluator converts infix arithmetic to postfix and computes
' it.
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports RenteRen.UltraPhotoGallery.Utility

Public MustInherit Class HtmlImageStack
    Inherits DisplayCtlBase

#Region "Controls"


#End Region

    Private _preview As String = ""
    Public ReadOnly Property Preview() As String
        Get
            Return _preview
        End Get
    End Property

    ''' <summary>
    ''' The markup is rebuilt on each read with nothing cached, so every access re-queries the
    ''' albums and, in Random mode, reshuffles.
    ''' </summary>
    Public ReadOnly Property DataHtml() As String
        Get
            Dim imagesList, photoListEx As New ArrayList
            Dim imagesListEx As ArrayList = ListAlbums(0)
            Dim strBulder As New Text.StringBuilder

            Dim count As Integer
            For iLoop As Integer = 0 To imagesListEx.Count - 1
                Dim objAlbum As AlbumInfo = CType(imagesListEx(iLoop), AlbumInfo)

                If objAlbum.Photos > 0 Then
                    Dim photoList As ArrayList = ListPhotos(objAlbum.ItemId, 0, False)
                    ' Walks backwards so RemoveAt does not shift entries not yet visited. An item
                    ' is dropped when it is not MediaType.HTML and has empty HtmlContent, so HTML
                    ' items and items carrying HtmlContent are kept.
                    For iLoop1 As Integer = photoList.Count - 1 To 0 Step -1
                        Dim objPhoto As PhotoInfo = CType(photoList(iLoop1), PhotoInfo)
                        If objPhoto.MediaType <> MediaType.HTML AndAlso objPhoto.HtmlContent = "" Then
                            photoList.RemoveAt(iLoop1)
                        End If
                    Next
                    imagesList.AddRange(photoList)
                End If
            Next

            ' HIS_MaxSlides is read through the plain indexer, not ModuleUserSetting, so it is not
            ' kept per user.
            count = Utility.SafeToInt(Me("HIS_MaxSlides"))
            Dim ChooseSlides As String = Me("HIS_ChooseSlides")

            ' Only the exact string "Random" shuffles; any other value keeps album order, each
            ' album's photos in the order ListPhotos returned them.
            If ChooseSlides = "Random" Then
                Dim randomGen As New Random()

                ' Draws a random index and moves that item, so each item is taken exactly once and
                ' imagesList ends empty.
                While imagesList.Count > 0
                    Dim index As Integer = randomGen.Next(imagesList.Count)

                    photoListEx.Add(imagesList(index))
                    imagesList.RemoveAt(index)
                End While
            Else
                ' This makes photoListEx refer to the same list, so the truncation below also
                ' changes imagesList.
                photoListEx = imagesList
            End If

            ' Keeps the first count items: with count 5 and 8 items, RemoveRange(5, 3) leaves
            ' indexes 0 to 4. A count of zero or less, or one not below the list size, keeps
            ' everything.
            If count > 0 And count < photoListEx.Count Then
                photoListEx.RemoveRange(count, photoListEx.Count - count)
            End If

            Dim objSecurity As New DotNetNuke.Security.PortalSecurity
            For iLoop As Integer = 0 To photoListEx.Count - 1
                Dim objPhoto As PhotoInfo = CType(photoListEx(iLoop), PhotoInfo)
                Dim ImageFolder As String = ""
                Dim ImagePath As String = ""
                Dim LimitPath As String = ""

                FormatedFilePaths(objPhoto, ImagePath, ImageFolder, LimitPath)
                Dim View As String
                If objPhoto.SafeLink <> "" Then
                    View = objPhoto.SafeLink
                Else
                    View = ""
                End If
                Dim date1 As DateTime
                If objPhoto.TakenDate <> DateTime.MinValue Then
                    date1 = objPhoto.TakenDate
                Else
                    date1 = objPhoto.CreatedDate
                End If

                Dim desc As String = objPhoto.Description

                ' With no image path the item is treated as HTML content, and its HtmlContent
                ' replaces the description as the caption body.
                If ImagePath = "" Then
                    desc = objPhoto.HtmlContent
                End If

                ' The description is written as HTML rather than encoded, so it goes through
                ' PortalSecurity's NoScripting filter first; title, src, alt and href are encoded
                ' instead.
                If desc <> "" Then
                    desc = objSecurity.InputFilter(desc, DotNetNuke.Security.PortalSecurity.FilterFlag.NoScripting)
                End If

                ' Each item becomes a div.media with the photo's ItemId in umgid, holding
                ' img.image, div.title, div.description and a.link in that order.
                strBulder.Append("<div class='media' umgid='" + objPhoto.ItemId.ToString + "'>")
                strBulder.Append("<img class='image' src='" + System.Web.HttpUtility.HtmlAttributeEncode(ImagePath) + "' alt='" + System.Web.HttpUtility.HtmlAttributeEncode(ImageFolder) + "' border='0' />")
                strBulder.Append("<div class='title'>" + System.Web.HttpUtility.HtmlEncode(objPhoto.Title) + "</div><div class='description'>" + desc + "</div>")
                If View <> "" Then
                    strBulder.Append("<a href='" + System.Web.HttpUtility.HtmlAttributeEncode(View) + "' class='link'>" + Localize("More") + "</a>")
                Else
                    ' An empty anchor is still written when there is no link, so every item has
                    ' the same child elements.
                    strBulder.Append("<a class='link'></a>")
                End If

                strBulder.Append("</div>")
                strBulder.Append(vbCrLf)

            Next
            Return strBulder.ToString
        End Get
    End Property

    ''' <summary>
    ''' In PersonalGallery mode the key gets the current UserId appended, e.g. HIS_PlaySpeed for
    ''' user 12 becomes HIS_PlaySpeed12, so each user keeps separate values.
    ''' </summary>
    Public Overloads ReadOnly Property ModuleUserSetting(ByVal key As String) As String
        Get
            If Me.GalleryMode = RunMode.PersonalGallery Then
                Return Me.Setting(key + UserId.ToString)
            Else
                Return Me.Setting(key)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds the body of a JavaScript options object. Each of the three flags is on unless its
    ''' stored value is exactly "False", so an unset setting enables it.
    ''' </summary>
    Public ReadOnly Property Params() As String
        Get
            Dim strBulder As New Text.StringBuilder
            If Me.ModuleUserSetting("HIS_Autoplay") <> "False" Then
                strBulder.Append("autoPlay:true, ")
            End If
            If Me.ModuleUserSetting("HIS_ShowButtons") <> "False" Then
                strBulder.Append("showButtons:true, ")
            End If
            If Me.ModuleUserSetting("HIS_ShowCaption") <> "False" Then
                strBulder.Append("showCaption:true, ")
            End If
            Dim playSpeed As String = Me.ModuleUserSetting("HIS_PlaySpeed")
            If playSpeed <> "" Then
                ' playSpeed is inserted unquoted, so the stored text becomes a literal in the
                ' script as is.
                strBulder.Append("playSpeed:" + playSpeed + ", ")
            End If

            strBulder.Append("modulePath:'" + Me.ModulePath + "', ")
            ' backgroundColor is appended last with no trailing comma; a new option must go before
            ' it or supply its own separator.
            strBulder.Append("backgroundColor:'" + Me.ModuleUserSetting("HIS_BackgroundColor") + "'")

            Return strBulder.ToString
        End Get
    End Property

#Region "Event Handlers"

    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' jQuery is registered before the plugin and stack scripts listed after it.
        Me.RegisterScriptLibrary("jquery.min.js")
        Me.RegisterScriptLibrary("jquery.easing.1.3.js")
        Me.RegisterScriptLibrary("HtmlImageStack.js")
        Me.RegisterScriptLibrary("Reflection.js")
        ' The stylesheet link is registered as a keyed client script block, so the key
        ' "HtmlImageStack" keeps it from being added twice on one page.
        DotNetNuke.UI.Utilities.ClientAPI.RegisterClientScriptBlock(Page, "HtmlImageStack", "<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl("css/HtmlImageStack/HtmlImageStack.css") & """ />")
    End Sub

    ''' <summary>
    ''' Converts an infix expression of non-negative integers, + - * / and parentheses into a
    ''' "|"-separated postfix string using assistedList as the operator stack, then evaluates it.
    ''' Example: "2+3*4" becomes "2|3|4|*|+" and then 14. Spaces are removed first and other
    ''' characters are skipped.
    ''' </summary>
    Private Function CalculateParenthesesexpression_r(ByVal Expression As String) As String
        Dim assistedList As New ArrayList
        Dim expReturn As String = ""
        Dim auxStr As String

        Expression = Expression.Replace(" ", "")

        While Expression.Length > 0
            auxStr = ""

            If Char.IsNumber(Expression.Chars(0)) Then
                ' Collects a run of digits into one number token; the empty check stops Chars(0)
                ' from being read on an empty string.
                While Char.IsNumber(Expression.Chars(0))
                    auxStr &= Expression.Chars(0).ToString
                    Expression = Expression.Substring(1)

                    If Expression = "" Then Exit While
                End While
                expReturn &= auxStr & "|"
            Else
                If Expression.Length > 0 AndAlso Expression.Chars(0).ToString = "(" Then
                    assistedList.Add("(")
                    Expression = Expression.Substring(1)
                ElseIf Expression.Length > 0 AndAlso Expression.Chars(0).ToString = ")" Then
                    auxStr = ""
                    ' On ")" operators are popped to the output down to the matching "(", which is
                    ' discarded; an unmatched ")" reads below the bottom of the stack and throws.
                    While 1 = 1
                        If assistedList(assistedList.Count - 1).ToString <> "(" Then
                            auxStr &= assistedList(assistedList.Count - 1).ToString + "|"
                            assistedList.RemoveAt(assistedList.Count - 1)
                        Else
                            assistedList.RemoveAt(assistedList.Count - 1)
                            Exit While
                        End If
                    End While

                    expReturn &= auxStr
                    Expression = Expression.Substring(1)
                ElseIf Expression.Length > 0 AndAlso (Expression.Chars(0).ToString = "*" OrElse _
                                                        Expression.Chars(0).ToString = "/" OrElse _
                                                        Expression.Chars(0).ToString = "+" OrElse _
                                                        Expression.Chars(0).ToString = "-") Then
                    auxStr = ""
                    Dim operatoraux As String = Expression.Chars(0).ToString

                    If assistedList.Count > 0 Then
                        ' An incoming operator that does not outrank the stack top pops that one
                        ' operator first, giving left-to-right order at equal precedence: "8-2-1"
                        ' becomes "8|2|-|1|-", which is 5.
                        If assistedList(assistedList.Count - 1).ToString <> "(" AndAlso _
                            Not verifyOperatorPriority(operatoraux, assistedList(assistedList.Count - 1).ToString) Then
                            auxStr = assistedList(assistedList.Count - 1).ToString + "|"
                            assistedList.RemoveAt(assistedList.Count - 1)
                            assistedList.Add(operatoraux)

                            expReturn &= auxStr
                        Else
                            assistedList.Add(operatoraux)
                        End If
                    Else
                        assistedList.Add(operatoraux)
                    End If

                    Expression = Expression.Substring(1)
                Else
                    Expression = Expression.Substring(1)
                End If
            End If
        End While

        auxStr = ""
        While assistedList.Count <> 0
            auxStr &= assistedList(assistedList.Count - 1).ToString + "|"
            assistedList.RemoveAt(assistedList.Count - 1)
        End While

        ' Trims the trailing "|". At least one operator must remain on the stack at this point,
        ' since an empty auxStr gives length -1 and Substring throws.
        expReturn &= auxStr.Substring(0, auxStr.Length - 1)

        Return CalculateParenthesesExpressionEx(expReturn)
    End Function

    ''' <summary>
    ''' Evaluates the postfix string with a value stack: a token starting with a digit is pushed,
    ''' and any other token pops two values and pushes the result. Values are stored as strings and
    ''' computed in Single precision.
    ''' </summary>
    Private Function CalculateParenthesesExpressionEx(ByVal Expression As String) As String
        Dim assistedList As New ArrayList
        Expression = Expression.Replace(" ", "")
        Dim vec As String() = Expression.Split(Convert.ToChar("|"))

        For t As Integer = 0 To vec.Length - 1
            If Char.IsNumber(vec(t), 0) Then
                assistedList.Add(vec(t).ToString)
            Else
                ' The first value popped is the right operand, so calculate receives (operand2,
                ' operand1): "8|2|-" gives 8 - 2 = 6.
                Dim operand1 As Single = CType(Convert.ToDouble(assistedList(assistedList.Count - 1)), Single)
                assistedList.RemoveAt(assistedList.Count - 1)

                Dim operand2 As Single = CType(Convert.ToDouble(assistedList(assistedList.Count - 1)), Single)
                assistedList.RemoveAt(assistedList.Count - 1)

                assistedList.Add(calculate(operand2, operand1, vec(t)).ToString)
            End If
        Next

        Return assistedList(0).ToString
    End Function

    ''' <summary>
    ''' Returns True only when Operator1 is * or / and Operator2 is + or -; equal or lower
    ''' precedence gives False.
    ''' </summary>
    Private Function verifyOperatorPriority(ByVal Operator1 As String, ByVal Operator2 As String) As Boolean
        If Operator1 = "*" AndAlso Operator2 = "+" Then
            Return True
        ElseIf Operator1 = "*" AndAlso Operator2 = "-" Then
            Return True
        ElseIf Operator1 = "/" AndAlso Operator2 = "+" Then
            Return True
        ElseIf Operator1 = "/" AndAlso Operator2 = "-" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' An unknown operator returns operand1 unchanged. Division by zero follows Single rules and
    ''' yields infinity or NaN instead of throwing.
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
            Case Else
        End Select

        Return operand1
    End Function

#End Region


#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
