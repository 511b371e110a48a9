Imports RenteRen.UltraPhotoGallery.Util
Imports DotNetNuke
Imports System.Xml
Imports RenteRen.UltraPhotoGallery.Presentation



Public MustInherit Class FlashGalleryBase
    Inherits DisplayCtlBase


    Dim _flashVars As String
    Dim _userRoleNameArray() As String

#Region "public properties used in web pages"

    ''' <summary>
    ''' Returns only the scheme name, without "://".
    ''' </summary>
    Public ReadOnly Property Protocal() As String
        Get
            If Request.IsSecureConnection Then
                Return "https"
            Else
                Return "http"
            End If
        End Get
    End Property


    Public Property FlashVars() As String
        Get
            '---- cache the FlashVars on one page, different control instances will get the same value properly
            '     Save time in raising up exception everytime
            If _flashVars = "" Then
                Try
                    _flashVars = CType(ViewState("FlashVars"), String)
                Catch ex As Exception

                End Try
            End If

            Return _flashVars
        End Get
        Set(ByVal Value As String)
            ' The setter writes only ViewState. Once the field holds a value, the getter keeps
            ' returning it in this instance.
            ViewState("FlashVars") = Value
        End Set
    End Property

    Public ReadOnly Property UserRoleNameArray() As String()
        Get
            ' The roles are cached once the array is set. If it stays Nothing, the lookup runs
            ' again on every read.
            If _userRoleNameArray Is Nothing Then
                Utility.GetUserRoleArray(UserInfo, PortalId, ModuleId, Setting(UPGSettingKey_Boolean.SetPermissionByUser), _userRoleNameArray)
            End If
            Return _userRoleNameArray
        End Get
    End Property

    Public ReadOnly Property PresentationName() As String
        Get
            Return PreferedPresentation(UserId).Name
        End Get
    End Property

    Protected ReadOnly Property SupportFullScreen() As Boolean
        Get
            Return PreferedPresentation(UserId).ProviderInstance.SupportFullScreen
        End Get
    End Property

    '---- override this function to add user specified parameters
    Protected Overridable Function GetAdditionalParams() As String
        Return ""
    End Function
    Protected Overridable Sub XmlGalleryNode(ByVal objElement As XmlElement)
        '---- user control may override it to add node in "<gallery ...>"
    End Sub


#End Region


#Region " Public Methods "

    ' presentation config path

    Public ReadOnly Property DefaultConfigurationFilePathMapped() As String
        Get
            Dim strPresentationName As String = PreferedPresentation(UserId).Name
            Return Server.MapPath(ModulePath & strPresentationName & "Default.xml")

        End Get
    End Property

    Public ReadOnly Property ConfigurationFilePathMapped() As String
        Get
            Dim strPresentationName As String = PreferedPresentation(UserId).Name
            '---- ConfigurationFilePath will be ModulePath & Cfg
            Dim strPath As String = PortalSettings.HomeDirectoryMapPath & ServerPath & "\" & strPresentationName & "Cfg"

            ' Personal galleries get one configuration file per user, for example
            ' "NameCfg.42.xml". This must stay in step with ConfigurationFilePath so the
            ' mapped path and the URL name the same file.
            If GalleryMode = RunMode.PersonalGallery Then
                strPath &= ("." & UserKeyId.ToString)
            End If

            strPath &= ".xml"
            Return strPath
        End Get
    End Property

    Public ReadOnly Property ConfigurationFilePath() As String
        Get
            Dim strPresentationName As String = PreferedPresentation(UserId).Name
            '---- ConfigurationFilePath will be ModulePath & Cfg
            Dim strPath As String = PortalSettings.HomeDirectory & ServerPath.Replace("\", "/") & "/" & strPresentationName & "Cfg"

            ' Must build the same file name as ConfigurationFilePathMapped.
            If GalleryMode = RunMode.PersonalGallery Then
                strPath &= ("." & UserKeyId.ToString)
            End If

            strPath &= ".xml"
            Return strPath
        End Get
    End Property


    Public Sub LoadDefaultConfiguration()
        ' Overwrites the current configuration with the default.
        IO.File.Copy(DefaultConfigurationFilePathMapped, ConfigurationFilePathMapped, True)
    End Sub

    Public Sub LoadDefaultConfiguration(ByVal strDest As String)
        IO.File.Copy(DefaultConfigurationFilePathMapped, strDest, True)
    End Sub

    '----To solve throw exception when calling list.count with nothing array list
    Public Function ArraylistLength(ByVal list As ArrayList) As Integer
        ' Returns 0 for Nothing instead of failing on Count.
        If list Is Nothing Then
            Return 0
        Else
            Return list.Count
        End If
    End Function

    Public Function GetDataXml() As XmlDocument
        '---- Data is stored as a tree of albums and photos
        '     <gallery>
        '         <album>
        '         </album>
        '         <album>
        '             <photo/>
        '             <photo/>
        '         </album>
        '     </gallery>

        '---- Compose the XML


        Dim objXml As New XmlDocument
        objXml.AppendChild(objXml.CreateXmlDeclaration("1.0", "UTF-8", Nothing))

        Dim objRoot As XmlElement = objXml.CreateElement("gallery")
        objXml.AppendChild(objRoot)

        ' The root level is requested with parentId 0.
        GenerateDataXml(objXml, objRoot, 0)

        ' XmlGalleryNode runs after the whole tree is built, so an override can read every
        ' album and photo node.
        XmlGalleryNode(objRoot)

        Return objXml
    End Function

    Protected Function GenerateDataXml( _
                    ByVal objXml As XmlDocument, _
                    ByVal parentNode As XmlElement, _
                    ByVal parentId As Integer) As Integer

        Dim p As Presentation.PresentationProvider = PreferedPresentation(UserId).ProviderInstance

        Dim listAlbum As ArrayList
        Dim intAlbumCount, i As Integer
        Dim objAlbumInfo As AlbumInfo

        If p.SupportMultipleAlbums = MultipleAlbumsSupport.Plain Then
            '---- if a presentation support multi album but doesn't support subalbum
            '     it's the same as displayed all photos together with single album mode
            '     so we need to change sub folder photos to present photos in its parent album
            '     to avoid to generate too many single photo album.
            '
            listAlbum = ListAlbums(-1)
            ' Iterating backwards keeps RemoveAt from shifting items that have not been
            ' visited yet.
            For i = (listAlbum.Count - 1) To 0 Step -1
                objAlbumInfo = CType(listAlbum(i), AlbumInfo)
                ' Albums that have sub albums are dropped, so only leaf albums become album
                ' nodes. Because of this, the recursive call in the Else branch is not reached
                ' in Plain mode.
                If objAlbumInfo.SubAlbums > 0 Then
                    listAlbum.RemoveAt(i)
                End If
            Next
        Else
            listAlbum = ListAlbums(parentId)
        End If


        ' Albums with an RssUrl are removed when the presentation cannot subscribe to RSS.
        If Not p.SupportRssSubscription Then
            For i = (listAlbum.Count - 1) To 0 Step -1
                objAlbumInfo = CType(listAlbum(i), AlbumInfo)
                If Not objAlbumInfo.RssUrl = "" Then
                    listAlbum.RemoveAt(i)
                End If
            Next
        End If


        intAlbumCount = 0
        '---- Generate photos under root and first level sub album
        '     only mode, only display first level sub album
        If p.SupportMultipleAlbums = MultipleAlbumsSupport.Single Then

            For i = (listAlbum.Count - 1) To 0 Step -1

                objAlbumInfo = CType(listAlbum(i), AlbumInfo)

                If objAlbumInfo.Photos > 0 Then

                    Dim listPhoto As ArrayList = ListPhotos(objAlbumInfo.ItemId, p.SupportedMedia, True)

                    If listPhoto.Count > 0 Then
                        ' Add photo nodes to the album node
                        Dim j As Integer
                        For j = 0 To listPhoto.Count - 1
                            Dim objPhotoInfo As PhotoInfo = CType(listPhoto(j), PhotoInfo)
                            Dim objElement As XmlElement = objXml.CreateElement("photo")
                            XmlPhotoNode(objElement, objPhotoInfo)
                            '---- Append photoElement to albumElement
                            parentNode.AppendChild(objElement)
                        Next
                        ' The returned count is the number of photos written, not the number
                        ' of albums.
                        intAlbumCount += listPhoto.Count
                    End If
                End If

            Next


        Else

            ' Add sub albums to the current Node
            For i = 0 To listAlbum.Count - 1

                objAlbumInfo = CType(listAlbum(i), AlbumInfo)

                Dim objAlbumElement As XmlElement = objXml.CreateElement("album")

                If objAlbumInfo.SubAlbums > 0 Then
                    ' The recursion returns the photo count of the subtree. The album node is
                    ' attached only when that count is above zero, so branches without photos
                    ' are left out.
                    Dim intCount As Integer = GenerateDataXml(objXml, objAlbumElement, objAlbumInfo.ItemId)
                    If intCount > 0 Then
                        intAlbumCount += intCount
                        ' XmlAlbumNode runs after the child nodes are appended, so it sees a
                        ' filled element.
                        XmlAlbumNode(objAlbumElement, objAlbumInfo)
                        parentNode.AppendChild(objAlbumElement)
                    End If
                Else
                    If objAlbumInfo.Photos > 0 Then
                        Dim listPhoto As ArrayList = ListPhotos(objAlbumInfo.ItemId, p.SupportedMedia, True)

                        If listPhoto.Count > 0 Then
                            XmlAlbumNode(objAlbumElement, objAlbumInfo)
                            parentNode.AppendChild(objAlbumElement)

                            ' Add photo nodes to the album node
                            Dim j As Integer
                            For j = 0 To listPhoto.Count - 1
                                Dim objPhotoInfo As PhotoInfo = CType(listPhoto(j), PhotoInfo)
                                Dim objElement As XmlElement = objXml.CreateElement("photo")
                                XmlPhotoNode(objElement, objPhotoInfo)
                                '---- Append photoElement to albumElement
                                objAlbumElement.AppendChild(objElement)
                            Next

                            intAlbumCount += listPhoto.Count
                        End If
                    End If
                End If
            Next
        End If

        Return intAlbumCount

    End Function


    Dim _xmlPath As String = ""

    Private Function DefaultDataParams() As String
        ' check if the default album is set through other modules
        Dim strAlbumId, strPhotoId, strAlbum, strPhoto, strDefaultParams As String

        strAlbum = ""
        strPhoto = ""

        strAlbumId = Request.QueryString("albumId")

        ' An albumId in the query string overrides DefaultAlbum. photoId is read only when
        ' albumId is present.
        If strAlbumId <> "" Then
            strAlbum = strAlbumId
            strPhotoId = Request.QueryString("photoId")
            If strPhotoId <> "" Then
                strPhoto = strPhotoId
            End If
        Else
            ' A DefaultAlbum of zero or less adds no defaultAlbum parameter.
            If DefaultAlbum > 0 Then
                Dim t As Integer = DefaultAlbum
                strAlbum = t.ToString
            End If
        End If

        strDefaultParams = ""
        ' Every parameter starts with "&" so the result can be appended directly to the flash
        ' variables. Values are URL-encoded.
        If strAlbum <> "" Then
            strDefaultParams = ("&defaultAlbum=" & Server.UrlEncode(strAlbum.ToString))
        End If
        If strPhoto <> "" Then
            strDefaultParams += ("&defaultPhoto=" & Server.UrlEncode(strPhoto))
        End If
        Return strDefaultParams
    End Function

    Protected ReadOnly Property XmlPath() As String
        Get
            ' The path is computed, and the file possibly written, once per control instance.
            ' Later reads return the stored URL.
            If _xmlPath = "" Then
                Dim strVdir As String = PortalSettings.HomeDirectory & ServerPath.Replace("\", "/")

                '---- mapped local path is PortalSettings.HomeDirectoryMapPath & ServerPath
                Dim strXmlMappedPath As String = PortalSettings.HomeDirectoryMapPath & ServerPath & "\Cache\"
                Dim strXmlName As String = PreferedPresentation(UserId).Name
                Dim nGenerateInterval As Integer = -1

                If GalleryMode = RunMode.PersonalGallery Then
                    strXmlName &= (".PG." & UserKeyId.ToString)
                ElseIf GalleryMode = RunMode.ProfileIntegration Then
                    strXmlName &= (".PI." & UserKeyId.ToString)
                    '---- in profile mode, we need to overwrite previous xml file as they are generated
                    '     for different user based on the same template name
                    nGenerateInterval = Utility.SafeParse(Utility.GetUMGDefault("ProfileModeGenerationInterval"))
                    ' A negative setting is clamped to 0 so the expiry check still runs. An
                    ' interval of 0 expires any file written before now, so the data is
                    ' rebuilt on nearly every request.
                    If nGenerateInterval < 0 Then nGenerateInterval = 0
                ElseIf GalleryMode = RunMode.Normal Then
                    If Setting(UPGSettingKey_Boolean.ViewPermission) Then
                        '---- we have different way to resolve the name conflict
                        '     1. the group name is too long, for example, "Registered Users,Translators" 
                        '        join all name sum to longer than 255 bytes, it's over the mac os x file name limit
                        '     2. We can't just use the length of combined role name to determinate, as a wide char
                        '        group name with Encoding.Unicode.GetBytes will have 2 bytes per wide char.
                        '     3. The ideal way is to get encoding name according to the local, but not easy to config in 
                        '        application.
                        '     4. Let's just use fixed length of any name. 
                        '     5. Take the risk that an attacker can manually create a file name, make the created file name as if it's created by 
                        '        the right user.
                        '     6. The result file name will be "template name" + "." + MD5_hex(join(list of group names))

                        Dim strGroupString() As String = UserRoleNameArray
                        ' With no role names, no suffix is added, so all such users share the
                        ' plain template-name file.
                        If strGroupString.Length > 0 Then
                            strXmlName &= ("." & MD5.EncryptString(Join(strGroupString, ",")).Replace("-", ""))

                            If strXmlName.Length > 50 Then
                                ' Names longer than 50 characters keep their first 25 and last
                                ' 25 characters, so the result is exactly 50. For example, a
                                ' 60 character name loses characters 25 to 34. Distinct role
                                ' sets can collide only if they differ just in the dropped
                                ' middle part.
                                strXmlName = strXmlName.Substring(0, 25) & strXmlName.Substring(strXmlName.Length - 25, 25)
                            End If

                        End If

                    End If
                End If

                strXmlName &= ".xml"

                ' nGenerateInterval stays -1 in every mode except ProfileIntegration, so this
                ' property never expires the cached files of other modes. With an interval of
                ' 10, a file written at 9:00 is deleted and rebuilt on the first request after
                ' 9:10.
                If nGenerateInterval >= 0 Then
                    If IO.File.Exists(strXmlMappedPath & strXmlName) Then
                        Dim dateFileTime As Date = (New IO.FileInfo(strXmlMappedPath & strXmlName)).LastWriteTime
                        If dateFileTime.AddMinutes(nGenerateInterval) < Date.Now Then
                            IO.File.Delete(strXmlMappedPath & strXmlName)
                        End If
                    End If
                End If

                Dim strXmlPath As String = strVdir & "/Cache/" & strXmlName

                ' The data XML is generated only when no file with this name exists. Album or
                ' photo changes show up only after the file is removed or expires.
                If Not IO.File.Exists(strXmlMappedPath & strXmlName) Then

                    Utility.EnsureDirectory(strXmlMappedPath)

                    Dim objXmlDoc As XmlDocument = GetDataXml()

                    objXmlDoc.Save(strXmlMappedPath & "\" & strXmlName)
                End If

                _xmlPath = strXmlPath
            End If
            Return _xmlPath
        End Get
    End Property


    Protected ReadOnly Property ResourceFile() As String
        Get

            Dim strPresentationName As String = PreferedPresentation(UserId).Name
            Dim strResourceFile As String = ModulePath & "Swf_Resource/" & strPresentationName & ".swf"

            ' The locale specific file, for example "Name.swf.en-US.xml", is preferred over
            ' "Name.swf.xml". With neither present, an empty string is returned and
            ' resourceFile is passed empty.
            If System.IO.File.Exists(Server.MapPath(strResourceFile & "." & Locale & ".xml")) Then
                Return strResourceFile & "." & Locale & ".xml"
            ElseIf System.IO.File.Exists(Server.MapPath(strResourceFile & ".xml")) Then
                Return strResourceFile & ".xml"
            Else
                Return ""

            End If

        End Get
    End Property




    Public Function GetHtmlVersion() As String
        '---- if user select to use html viewer in flash settings page,
        '     we will check to see if user defined query string
        '     We need to append it so that person area will be displayed
        '   BT-1248 Need to add current querystring
        '   BT-1850 Output Html Settings field and add it in querystring

        Dim strParams As String = "Presentation=" & Me.Setting("FallbackChoice")
        Dim strUserKey As String = Me.Setting(UPGSettingKey_String.UserKey)

        ' The user key parameter is carried over only when the current request has it, so the
        ' HTML view opens the same user area.
        If Request.QueryString(strUserKey) <> "" Then
            strParams &= "&" & strUserKey & "=" & Request.QueryString(strUserKey)
        End If

        Return DotNetNuke.Common.Globals.NavigateURL(Me.TabId, "", strParams)

    End Function

#End Region


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '---- for flash, the page load event does not raise only in the first request
        '     so we must clean up flash var to enforce regenerate the flashvars
        If Not Page.IsPostBack Then
            ' _flashVars is filled only through the FlashVars getter. If that getter already
            ' returned a value in this request, the variables are not rebuilt.
            If _flashVars <> "" Then Return

            ' The default is copied only when no configuration exists yet, so an edited
            ' configuration is never replaced here. LoadDefaultConfiguration() overwrites
            ' unconditionally.
            If Not IO.File.Exists(ConfigurationFilePathMapped) And IO.File.Exists(DefaultConfigurationFilePathMapped) Then
                LoadDefaultConfiguration(ConfigurationFilePathMapped)

            End If
            ' Reading XmlPath here may generate and save the data XML file.
            Dim strDefaultConfig As String = "xmlPath=" & XmlPath & "&configuration=" & ConfigurationFilePath & _
                                            "&resourceFile=" & ResourceFile & _
                                            "&alias=" & Me.PortalSettings.PortalAlias.HTTPAlias & _
                                            GetAdditionalParams() & DefaultDataParams()


            ' sender is Nothing only when the call comes from ManuallyPageLoad, which adds
            ' domainAffix.
            If sender Is Nothing Then
                FlashVars = strDefaultConfig & "&domainAffix=" & GetDomain()
            Else
                FlashVars = strDefaultConfig
            End If
        End If

    End Sub
    Public Sub ManuallyPageLoad()
        Page_Load(Nothing, Nothing)
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


#End Region

    Protected MustOverride Sub XmlAlbumNode(ByVal objElement As System.Xml.XmlElement, ByVal objAlbumInfo As AlbumInfo)
    Protected MustOverride Sub XmlPhotoNode(ByVal objElement As System.Xml.XmlElement, ByVal objPhotoInfo As PhotoInfo)

End Class
