' Reads and writes per-portal global settings, with a cached dictionary keyed by the integer value
' of Common.GlobalSettingsKeys. GetGlobalSettingLogical is the usual read path. It takes the
' dictionary from GetGlobalSettingsCache, which reloads it through GetGlobalSettingsDB when the
' entry is absent or empty or a refresh is asked for, and otherwise falls back to
' Common.GlobalSettingsDefaultValues. The methods ending in DB go straight to DataProvider and
' never update the cached dictionary, so a written value shows in cached reads only after a
' refresh or expiry. CachingTime values below 1 come back as "0.0" from GetGlobalSettingLogical,
' and from defaults in GetGlobalSettingByNameDB.
Namespace DAL

    Public Class ControllerGlobalSettings
        Implements IImportable

        Public Function GetGlobalSettingsCache(ByVal PortalID As Integer, ByVal RefreshFromDB As Boolean) As Generic.Dictionary(Of Integer, InfoGlobalSettings)

            Dim settings As Generic.Dictionary(Of Integer, InfoGlobalSettings)

            'first check if we need to get DB settings
            If RefreshFromDB Then
                ' A requested refresh overwrites the cache first, so the lookup below picks up the
                ' fresh dictionary.
                PutSettingsInCache(GetGlobalSettingsDB(PortalID), PortalID)
            End If

            'try to get the settings from cache
            settings = GetSettingsFromCache(PortalID)

            'if they are not in the cache or it is empty
            If settings Is Nothing Then
                'get the settings from db and put them in cache
                settings = GetGlobalSettingsDB(PortalID)
                PutSettingsInCache(settings, PortalID)
            ElseIf settings.Count = 0 Then
                ' An empty dictionary never counts as a hit, so a portal with no recognized
                ' settings goes to the database on every call.
                settings = GetGlobalSettingsDB(PortalID)
                PutSettingsInCache(settings, PortalID)
            End If

            Return settings
        End Function

        Public Function GetGlobalSettingsDB(ByVal PortalID As Integer) As Generic.Dictionary(Of Integer, InfoGlobalSettings)
            Dim settings As New Generic.Dictionary(Of Integer, InfoGlobalSettings)
            Dim resultList As Generic.List(Of InfoGlobalSettings) = DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoGlobalSettings)(DataProvider.Instance().GetGlobalSettings(PortalID))
            For Each item As InfoGlobalSettings In resultList
                ' Only rows whose SettingName exactly matches a GlobalSettingsKeys member name are
                ' kept, keyed by that member's integer value. Other names are dropped, and two
                ' rows with the same name make Add throw.
                If [Enum].IsDefined(GetType(Common.GlobalSettingsKeys), item.SettingName) Then
                    settings.Add(CInt([Enum].Parse(GetType(Common.GlobalSettingsKeys), item.SettingName)), item)
                End If
            Next
            Return settings
        End Function

        Public Function GetGlobalSettingByNameDB(ByVal PortalID As Integer, ByVal SettingName As String) As InfoGlobalSettings
            Dim o As InfoGlobalSettings = CType(DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().GetGlobalSettingByName(PortalID, SettingName), GetType(InfoGlobalSettings)), InfoGlobalSettings)
            ' With no stored row, a placeholder with SettingID 0 is returned, holding the default
            ' value, or "" when there is none. Nothing is written to the database.
            If o Is Nothing Then
                o = New InfoGlobalSettings
                o.PortalID = PortalID
                o.SettingID = 0
                o.SettingName = SettingName
                o.SettingValue = ""

                If Common.GlobalSettingsDefaultValues.ContainsKey(SettingName) Then
                    o.SettingValue = Common.GlobalSettingsDefaultValues(SettingName)

                    If SettingName = Common.GlobalSettingsKeys.CachingTime.ToString() Then
                        ' The value is parsed with en-US rules, so "." is the decimal separator
                        ' whatever the server culture. A default of "0.5" becomes "0.0", while "2"
                        ' is kept.
                        Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
                        If Double.Parse(o.SettingValue, ci) < 1 Then

                            o.SettingValue = "0.0"

                        End If
                    End If

                End If

            End If
            Return o
        End Function

        Public Sub UpdateGlobalSettingByNameDB(ByVal PortalID As Integer, ByVal SettingName As String, ByVal SettingValue As String)
            Dim dr As IDataReader = DataProvider.Instance().GetGlobalSettingByName(PortalID, SettingName)
            ' An existing row is updated, otherwise a new one is added; the reader stays open
            ' until after the write. The cached dictionary is left as it was.
            If dr.Read() Then
                DataProvider.Instance().UpdateGlobalSettingByName(PortalID, SettingName, SettingValue)
            Else
                DataProvider.Instance().AddInfoGlobalSettings_(PortalID, SettingName, SettingValue)
            End If
            dr.Close()
        End Sub

        Public Function GetGlobalSettingDB(ByVal PortalID As Integer, ByVal SettingID As Integer) As InfoGlobalSettings
            Return CType(DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().GetInfoGlobalSettings_(PortalID, SettingID), GetType(InfoGlobalSettings)), InfoGlobalSettings)
        End Function

        Public Sub UpdateGlobalSettingByNameDB(ByVal PortalID As Integer, ByVal SettingNameEnum As [Enum], ByVal SettingValue As String)
            UpdateGlobalSettingByNameDB(PortalID, SettingNameEnum.ToString(), SettingValue)
        End Sub

        Public Sub DeleteGlobalSettingByNameDB(ByVal PortalID As Integer, ByVal SettingName As String)
            DataProvider.Instance().DeleteGlobalSettingByName(PortalID, SettingName)
        End Sub

        Public Sub DeleteGlobalSettingByNameDB(ByVal PortalID As Integer, ByVal SettingNameEnum As [Enum])
            DeleteGlobalSettingByNameDB(PortalID, SettingNameEnum.ToString())
        End Sub

        Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import

            Dim s As InfoGlobalSettings
            s = CType(item, InfoGlobalSettings)

            ' Import is an upsert by name. The item must be an InfoGlobalSettings or the CType
            ' throws, and the result is always 0.
            UpdateGlobalSettingByNameDB(s.PortalID, s.SettingName, s.SettingValue)
            Return 0
        End Function

        Public Sub AddGlobalSettingDB(ByVal PortalID As Integer, ByVal objInfoGlobalSettings_ As InfoGlobalSettings)
            DataProvider.Instance().AddInfoGlobalSettings_(PortalID, objInfoGlobalSettings_.SettingName, objInfoGlobalSettings_.SettingValue)
        End Sub

        Public Sub UpdateGlobalSettingsDB(ByVal PortalID As Integer, ByVal objInfoGlobalSettings_ As InfoGlobalSettings)
            DataProvider.Instance().UpdateInfoGlobalSettings_(PortalID, objInfoGlobalSettings_.SettingID, objInfoGlobalSettings_.SettingName, objInfoGlobalSettings_.SettingValue)
        End Sub

        Public Sub DeleteGlobalSettingsDB(ByVal PortalID As Integer, ByVal SettingID As Integer)
            DataProvider.Instance().DeleteInfoGlobalSettings_(PortalID, SettingID)
        End Sub

        ''' <summary>
        ''' Serves as wrapper for cache and DB calls
        ''' </summary>
        ''' <param name="PortalID"></param>
        ''' <param name="keyAsEnum"></param>
        Public Function GetGlobalSettingLogical(ByVal PortalID As Integer, ByVal keyAsEnum As Common.GlobalSettingsKeys) As String
            Dim val As String = ""
            Dim settings As Generic.Dictionary(Of Integer, InfoGlobalSettings) = GetGlobalSettingsCache(PortalID, False)

            ' The enum is used as its integer value, matching the keys GetGlobalSettingsDB builds.
            ' A key missing from the dictionary falls back to the default, and then to "".
            If settings.ContainsKey(CType(keyAsEnum, Integer)) Then
                val = settings(keyAsEnum).SettingValue
            Else
                If Common.GlobalSettingsDefaultValues.ContainsKey(keyAsEnum.ToString()) Then
                    val = Common.GlobalSettingsDefaultValues(keyAsEnum.ToString())
                End If
            End If

            ' For CachingTime, val must parse as an en-US number; anything under 1, such as
            ' "0.25", is returned as "0.0".
            If keyAsEnum = Common.GlobalSettingsKeys.CachingTime Then
                Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
                If Double.Parse(val, ci) < 1 Then

                    val = "0.0"

                End If
            End If

            Return val
        End Function

        Private Function GetSettingsFromCache(ByVal PortalID As Integer) As Generic.Dictionary(Of Integer, InfoGlobalSettings)
            ' The key is the prefix with the portal ID appended without a separator, so portal 5
            ' uses "ArticleGlobalSettingsCache5".
            If System.Web.HttpContext.Current.Cache("ArticleGlobalSettingsCache" + PortalID.ToString()) IsNot Nothing Then
                Return DirectCast(System.Web.HttpContext.Current.Cache("ArticleGlobalSettingsCache" + PortalID.ToString()), Generic.Dictionary(Of Integer, InfoGlobalSettings))
            Else
                Return Nothing
            End If

        End Function

        Private Sub PutSettingsInCache(ByVal settings As Generic.Dictionary(Of Integer, InfoGlobalSettings), ByVal PortalID As Integer)
            Dim Cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache

            ' The entry expires at an absolute time, Common.DefaultSettingCachingTime times 10
            ' minutes from now; a value of 3 would give 30 minutes. NotRemovable stops ASP.NET
            ' from evicting it under memory pressure before then.
            Cache.Insert("ArticleGlobalSettingsCache" + PortalID.ToString(), settings, Nothing, DateTime.Now.AddMinutes(Common.DefaultSettingCachingTime * 10), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.NotRemovable, Nothing)

        End Sub

    End Class

End Namespace
