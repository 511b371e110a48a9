' Renders one month of photos as an HTML calendar table, one cell per day, with an optional
' week-header cell leading each row and with links that open a lightbox or a search view. BindData
' either reuses a cell list cached for this module and month, or queries photos between StartDate
' and EndDate, groups them into day cells and hands them to FillUpCells. FillUpCells pads the list
' to whole Sunday-started weeks, renders each cell's HTML and inserts the week headers. The
' finished Cells list is bound to lstCalendar, whose template opens and closes table rows through
' LineStart and LineEnd. CurrentMonth lives in view state and is moved by the month link buttons,
' each of which rebinds.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.UI.Utilities
Imports DotNetNuke.UI
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Entities

''' <summary>
''' Only CurrentMonth survives postbacks, through view state, and built cell lists survive through
''' the shared data cache; every other field is recomputed for each control instance.
''' </summary>
Public MustInherit Class PhotoCalendar
    Inherits GlbControlBase
    Implements Entities.Modules.IActionable

#Region " Control Declarations "

#End Region

#Region " Private Members "
    ''' <summary>
    ''' A default Date in these fields means "not yet computed". StartDate and EndDate memoize from
    ''' CurrentMonth, so they must not be read before CurrentMonth is final for the request.
    ''' </summary>
    Private _startDate As Date
    Private _endDate As Date
    ''' <summary>
    ''' Backing list for Cells, created on first read; after binding it holds day cells in date
    ''' order, interleaved with week-header cells when WeekCalendar is on.
    ''' </summary>
    Private _lstCells As ArrayList
    ''' <summary>
    ''' Row counters advanced by LineEnd and read by LineStart while the calendar template renders.
    ''' </summary>
    Private _weekCount As Int32 = 0
    Private dayCount As Int32 = 0

    ''' <summary>
    ''' One flag guards both UseLightBox and WeekCalendar, so the first read of either loads both
    ''' settings.
    ''' </summary>
    Private _moduleSettingsInited As Boolean = False

    Private _bolUseLightbox As Boolean

    Private _bolWeekCalendar As Boolean

    Private _firstTab As Integer

    Private _firstModule As Integer

    ''' <summary>
    ''' -1 marks the setting as unread; LinkedModule clamps negative results to 0, so the lookup
    ''' happens once.
    ''' </summary>
    Private _galleryId As Integer = -1

    Private _additionalcells As String

    ''' <summary>
    ''' Localized strings keyed by resource name, filled lazily by CachedResource for this instance
    ''' only.
    ''' </summary>
    Private _htResources As New Hashtable

    ''' <summary>
    ''' Set by BindData; picks the taken date or the created date in GetDate and LaunchNormalView.
    ''' </summary>
    Private _groupbyTakendate As Boolean


#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Single place that decides which date a photo is grouped, labelled and linked by, so
    ''' grouping, cell text and search links stay consistent.
    ''' </summary>
    Private Function GetDate(ByVal objPhotoCalendarInfo As PhotoCalendarInfo) As DateTime
        If _groupbyTakendate Then
            Return objPhotoCalendarInfo.SafeTakenDate
        Else
            Return objPhotoCalendarInfo.CreatedDate
        End If
    End Function

    Private Sub BindData()
        ' This local shadows the field, so the next line is what actually stores the setting for
        ' GetDate and LaunchNormalView.
        Dim _groupbyTakendate As Boolean = (ModuleSetting("GroupbyTakendate") = "True")


        If _groupbyTakendate Then Me._groupbyTakendate = True Else Me._groupbyTakendate = False

        ' A cached list for this module and month skips the query and all cell building; the
        ' cached cells already carry their rendered HTML.
        Dim arrCalendar As ArrayList = GetCachedCalendar()

        If Not arrCalendar Is Nothing Then
            Cells.Clear()
            Cells = arrCalendar
        Else
            Dim lstPhotos As ArrayList
            ' A LinkedModule of 0 means no gallery is linked, so photos are listed for the whole
            ' portal instead.
            If LinkedModule > 0 Then
                lstPhotos = PhotoController.ListByModuleId(LinkedModule, -1, StartDate, EndDate, _groupbyTakendate, 1)
            Else
                lstPhotos = PhotoController.ListByModuleId(-1, PortalId, StartDate, EndDate, _groupbyTakendate, 1)
            End If


            ' Sentinel photo dated the first of the next month. It differs from the day of the
            ' last real photo, so it forces the loop below to flush the final day group; the
            ' sentinel itself is left in lstTempPhotos and never becomes a cell.
            Dim objExtraPhoto As New PhotoCalendarInfo()
            If GetDate(objExtraPhoto) = objExtraPhoto.TakenDate Then
                objExtraPhoto.TakenDate = DateAdd(DateInterval.Month, 1, CurrentMonth)
            Else
                objExtraPhoto.CreatedDate = DateAdd(DateInterval.Month, 1, CurrentMonth)
            End If

            lstPhotos.Add(objExtraPhoto)

            Dim strPhotoText As String = Localization.GetString("XPhotos", LocalResourceFile)
            Dim strNOPhotoText As String = Localization.GetString("NoPhotos", LocalResourceFile)

            Dim lstTempPhotos As New ArrayList
            Dim strCellDate As String = ""

            Dim objPrevIoIoIoPhotoCalendarInfo As PhotoCalendarInfo
            ' Groups runs of photos that share a short-date string into one day cell, so photos
            ' for the same day must arrive next to each other. On the first pass strCellDate is
            ' empty, so the first photo always starts a new group and nothing is flushed.
            For i As Int32 = 0 To lstPhotos.Count - 1


                Dim objPhotoCalendarInfo As PhotoCalendarInfo = CType(lstPhotos(i), PhotoCalendarInfo)
                If Not objPrevIoIoIoPhotoCalendarInfo Is Nothing Then
                    strCellDate = GetDate(objPrevIoIoIoPhotoCalendarInfo).ToShortDateString()
                End If
                If GetDate(objPhotoCalendarInfo).ToShortDateString() <> strCellDate Then
                    If lstTempPhotos.Count > 0 Then
                        ' The cell takes its date from the first photo of the finished group.
                        AddCellitem(GetDate(CType(lstTempPhotos(0), PhotoCalendarInfo)), lstTempPhotos)
                    End If
                    lstTempPhotos.Clear()
                End If
                lstTempPhotos.Add(objPhotoCalendarInfo)
                objPrevIoIoIoPhotoCalendarInfo = objPhotoCalendarInfo
            Next
            ' At this point Cells holds only days that have photos; FillUpCells adds the missing
            ' days and renders every cell before the list is cached.
            FillUpCells()
            'cache the calendar
            CacheCalendar()
        End If

        lstCalendar.DataSource = Cells
        lstCalendar.DataBind()
    End Sub

    Private Function GetCellText(ByVal objPhotoCalendarCellInfo As PhotoCalendarCellInfo) As String
        Dim strCellText As String
        Dim strCellClass As String

        ' A cell with no date renders as a blank other-month cell with no tokens processed.
        If objPhotoCalendarCellInfo.PhotoDate = Date.MinValue Then
            Return "<td class='DaysInOtherMonth' align=center>&nbsp;</td>"
        Else
            ' Four resource templates: with or without photos, each in a variant for the shown
            ' month and one for the spill-over days of the neighbouring months.
            If objPhotoCalendarCellInfo.PhotoDate.Month = CurrentMonth.Month Then
                If objPhotoCalendarCellInfo.PhotoCount > 0 Then
                    strCellText = Me("XPhotos")
                Else
                    strCellText = Me("NoPhotos")
                End If
            Else
                If objPhotoCalendarCellInfo.PhotoCount > 0 Then
                    strCellText = Me("XPhotos_OtherMonth")
                Else
                    strCellText = Me("NoPhotos_OtherMonth")
                End If
            End If
            strCellClass = ""
            ' Today wins over the photo/no-photo class, whether or not the day has photos.
            If objPhotoCalendarCellInfo.PhotoDate.ToShortDateString() = DateTime.Now.ToShortDateString() Then
                strCellClass = "Today"
            Else
                If objPhotoCalendarCellInfo.PhotoCount > 0 Then
                    strCellClass = "DaysWithPhoto"
                Else
                    strCellClass = "DaysWithoutPhoto"
                End If
            End If
            Dim objPhotoCalendarInfo As PhotoCalendarInfo
            If objPhotoCalendarCellInfo.PhotoCount > 0 Then
                objPhotoCalendarInfo = CType(objPhotoCalendarCellInfo.Photos(0), PhotoCalendarInfo)
                ' Tokens are replaced only when present; all photo tokens use the first photo of
                ' the day, and title, description and author are HTML-encoded.
                If strCellText.IndexOf("[X]") >= 0 Then strCellText = strCellText.Replace("[X]", objPhotoCalendarCellInfo.PhotoCount.ToString())
                If strCellText.IndexOf("[DAY]") >= 0 Then strCellText = strCellText.Replace("[DAY]", GetDate(objPhotoCalendarInfo).Day.ToString())
                If strCellText.IndexOf("[DAYLINK]") >= 0 Then
                    If UseLightBox Then
                        ' The character just before [DAYLINK] is taken as the attribute's quote.
                        ' With href='[DAYLINK]' it is a single quote, so LaunchLightbox can close
                        ' href and open an onclick using the same quote. The token must not start
                        ' the template, because the index just before it is read.
                        Dim strAfterChar As String = strCellText.Substring(strCellText.IndexOf("[DAYLINK]") - 1, 1)
                        strCellText = strCellText.Replace("[DAYLINK]", LaunchLightbox(objPhotoCalendarCellInfo.Photos, strAfterChar))
                    Else
                        strCellText = strCellText.Replace("[DAYLINK]", LaunchNormalView(objPhotoCalendarCellInfo.Photos, objPhotoCalendarCellInfo.PhotoDate, 1))
                    End If
                End If
                Dim strFullPath As String = ""
                Dim strThumbPath As String = ""
                Dim strLightBoxPath As String = ""
                FormatedFilePaths(objPhotoCalendarInfo, strFullPath, strThumbPath, strLightBoxPath)
                If strCellText.IndexOf("[FIRSTPHOTO_THUMBNAILURL]") >= 0 Then strCellText = strCellText.Replace("[FIRSTPHOTO_THUMBNAILURL]", strThumbPath)
                If strCellText.IndexOf("[FIRSTPHOTO_THUMBNAIL]") >= 0 Then strCellText = strCellText.Replace("[FIRSTPHOTO_THUMBNAIL]", "<img src='" & strThumbPath & "'>")
                If strCellText.IndexOf("[FIRSTPHOTO_TITLE]") >= 0 Then strCellText = strCellText.Replace("[FIRSTPHOTO_TITLE]", System.Web.HttpUtility.HtmlEncode(objPhotoCalendarInfo.Title))
                If strCellText.IndexOf("[FIRSTPHOTO_DESCRIPTION]") >= 0 Then strCellText = strCellText.Replace("[FIRSTPHOTO_DESCRIPTION]", System.Web.HttpUtility.HtmlEncode(objPhotoCalendarInfo.Description))
                If strCellText.IndexOf("[FIRSTPHOTO_AUTHOR]") >= 0 Then strCellText = strCellText.Replace("[FIRSTPHOTO_AUTHOR]", System.Web.HttpUtility.HtmlEncode(Utility.GetUserName(objPhotoCalendarInfo.CreatedByUser, PortalId)))
                If strCellText.IndexOf("[FIRSTPHOTO_SafeTakenDate]") >= 0 Then strCellText = strCellText.Replace("[FIRSTPHOTO_SafeTakenDate]", GetDate(objPhotoCalendarInfo).ToString())
            Else
                ' Days without photos only get [DAY], taken from the cell's own date.
                If strCellText.IndexOf("[DAY]") >= 0 Then strCellText = strCellText.Replace("[DAY]", objPhotoCalendarCellInfo.PhotoDate.Day.ToString())
            End If
            Return "<td class='" & strCellClass & "' align=center>" & strCellText & "</td>"
        End If
    End Function

    Private Sub AddCellitem(ByVal d As Date, ByVal lstPhotos As ArrayList)
        ' The caller clears and reuses its list after each flush, so the cell keeps its own copy;
        ' without the clone, every cell would share one list that ends up holding only the last
        ' group.
        Dim lstCurrentPhotos As ArrayList = CType(lstPhotos.Clone(), ArrayList)
        Dim objPhotoCalendarCellInfo As New PhotoCalendarCellInfo
        objPhotoCalendarCellInfo.PhotoDate = d

        objPhotoCalendarCellInfo.Photos = lstCurrentPhotos
        Cells.Add(objPhotoCalendarCellInfo)
    End Sub

    ''' <summary>
    ''' Turns the sparse list of photo days into a dense run of consecutive days from StartDate up
    ''' to EndDate (exclusive), renders each cell's HTML, then inserts week headers if enabled.
    ''' </summary>
    Private Sub FillUpCells()
        Dim aryXYZ As ArrayList = New ArrayList
        Dim XYZCount As Int32 = 0

        For i As Int32 = 0 To Cells.Count - 1
            Dim objPhotoCalendarCellInfo As PhotoCalendarCellInfo = CType(Cells(i), PhotoCalendarCellInfo)
            ' Days from StartDate to this cell's date, compared with the index the cell would have
            ' if no days were missing. Example: with StartDate on the 29th and photos on the 2nd
            ' (i=0) and the 5th (i=1), the diffs are 4 and 7. The gaps are 4 at index 0, and
            ' 7-(1+4)=2 at index 1.
            Dim FortNightDiff As Int32 = CInt(DateDiff(DateInterval.Day, StartDate, objPhotoCalendarCellInfo.PhotoDate))
            Dim sugarDiff As Int32 = FortNightDiff - (i + XYZCount)
            If sugarDiff > 0 Then
                aryXYZ.Add(New XYZInfo(i, sugarDiff, objPhotoCalendarCellInfo.PhotoDate))
                XYZCount += sugarDiff
            End If
        Next

        ' fill up the missing cell with Date.MinValue
        For i As Int32 = aryXYZ.Count - 1 To 0 Step -1
            ' Gaps are filled from the last one backwards, so inserting at a later index never
            ' shifts the earlier indexes still to be used. In the example, the 3rd and 4th go in
            ' at index 1 first, then the 29th through the 1st at index 0.
            Dim XYZInfo As XYZInfo = CType(aryXYZ(i), XYZInfo)
            ' Each gap day is inserted at the same index, from the day before Z downwards, so they
            ' end up in ascending order just before Z.
            For sugar As Int32 = XYZInfo.Y - 1 To 0 Step -1
                Dim objPhotoCalendarCellInfo = New PhotoCalendarCellInfo
                objPhotoCalendarCellInfo.PhotoDate = XYZInfo.Z.AddDays(sugar - XYZInfo.Y)
                Cells.Insert(XYZInfo.X, objPhotoCalendarCellInfo)
            Next
        Next

        'if the month start on the first day of the week the loop will not go anywhere
        Dim firstDateInTheMonth As Date
        Dim lastDateInTheMonth As Date
        ' With no photos at all the list is empty; setting the last date to the day before
        ' StartDate lets the trailing loop below build every day of the grid.
        If Cells.Count > 0 Then
            firstDateInTheMonth = CType(Cells(0), PhotoCalendarCellInfo).PhotoDate
            lastDateInTheMonth = CType(Cells(Cells.Count - 1), PhotoCalendarCellInfo).PhotoDate
        Else
            lastDateInTheMonth = StartDate.AddDays(-1)
        End If
        ' fill up the missing date at the beginning of the week
        If firstDateInTheMonth > StartDate Then
            ' Inserts empty days at the front, one day earlier each time, until the string of the
            ' short date reaches StartDate's.
            Dim sugar As Date = firstDateInTheMonth
            Do While sugar.ToShortDateString() > StartDate.ToShortDateString()
                sugar = sugar.AddDays(-1)
                Cells.Insert(0, New PhotoCalendarCellInfo(sugar, Nothing))
            Loop
        End If

        ' Appends empty days through the day before EndDate, since EndDate is exclusive.
        If lastDateInTheMonth < EndDate Then
            Dim sugar As Date = lastDateInTheMonth
            Do While sugar < EndDate.AddDays(-1)
                sugar = sugar.AddDays(1)
                Cells.Add(New PhotoCalendarCellInfo(sugar, Nothing))
            Loop
        End If

        ' add the extra day intill the end of the month

        Dim sugarC As Int32 = Date.DaysInMonth(CurrentMonth.Year, CurrentMonth.Month) - Cells.Count

        ' Only runs when Cells holds fewer entries than the month has days. New cells are numbered
        ' from Cells.Count+1 within the current month.
        If sugarC > 0 Then
            For sugar As Int32 = 1 To sugarC
                Dim objPhotoCalendarCellInfo = New PhotoCalendarCellInfo
                objPhotoCalendarCellInfo.PhotoDate = New Date(CurrentMonth.Year, CurrentMonth.Month, Cells.Count + 1)
                Cells.Add(objPhotoCalendarCellInfo)
            Next
        End If

        ' get the html text for the photocount cell
        For sugar As Int32 = 0 To Cells.Count - 1
            ' Renders each cell's HTML once here, so the cache stores finished text and
            ' GetCellText is not called during binding.
            Dim objPhotoCalendarCellInfo As PhotoCalendarCellInfo = CType(Cells(sugar), PhotoCalendarCellInfo)
            objPhotoCalendarCellInfo.CellText = GetCellText(objPhotoCalendarCellInfo)
            Cells(sugar) = objPhotoCalendarCellInfo
        Next

        ' One header per full week of seven cells. weekCount is the week of the year of the
        ' month's first day, and later rows count up from it.
        If WeekCalendar Then
            Dim weekCount As Int32 = DatePart(DateInterval.WeekOfYear, CurrentMonth)
            Dim weekCountThisMonth As Int32 = Cells.Count \ 7
            For i As Int32 = 0 To weekCountThisMonth - 1
                Dim weekHeaderCell As PhotoCalendarCellInfo = New PhotoCalendarCellInfo()
                Dim strWeekHeaderText As String = Me("WeekHeader")
                Dim strWeekOfYear As String
                Dim photosInNextWeek As ArrayList
                Dim strAfterChar As String
                ' Before header i is inserted, the i headers already placed push week i's first
                ' day to index 7i+i. So this index is both where its seven days start and where
                ' its header goes.
                If (strWeekHeaderText.IndexOf("[X]") >= 0) Or (strWeekHeaderText.IndexOf("[WEEKLINK]") >= 0) Then photosInNextWeek = GetPhotosInNextWeek(i * 7 + i)
                If strWeekHeaderText.IndexOf("[ROOTFOLDER]") >= 0 Then strWeekHeaderText = strWeekHeaderText.Replace("[ROOTFOLDER]", ResolveUrl("~"))
                If (strWeekHeaderText.IndexOf("[X]") >= 0) Then strWeekHeaderText = strWeekHeaderText.Replace("[X]", photosInNextWeek.Count.ToString())
                If strWeekHeaderText.IndexOf("[WEEKOFYEAR]") >= 0 Then
                    strWeekOfYear = DatePart(DateInterval.WeekOfYear, weekHeaderCell.PhotoDate).ToString()
                    ' The week number shown is weekCount plus the row index, not a value computed
                    ' from a cell date.
                    strWeekHeaderText = strWeekHeaderText.Replace("[WEEKOFYEAR]", (weekCount + i).ToString)
                End If
                If strWeekHeaderText.IndexOf("[WEEKLINK]") >= 0 Then
                    If UseLightBox Then
                        ' Same quote trick as [DAYLINK] in GetCellText: the character before
                        ' [WEEKLINK] closes href and opens onclick.
                        strAfterChar = strWeekHeaderText.Substring(strWeekHeaderText.IndexOf("[WEEKLINK]") - 1, 1)
                        strWeekHeaderText = strWeekHeaderText.Replace("[WEEKLINK]", LaunchLightbox(photosInNextWeek, strAfterChar))
                    Else
                        ' Finds the Sunday on or before 1 January, then steps whole weeks to the
                        ' Sunday that starts week number weekCount+i. If 1 January falls on a
                        ' Wednesday, week 1 starts three days before it and week 10 starts 63 days
                        ' after that Sunday.
                        Dim SunDayOfYear As Date = New DateTime(CurrentMonth.Year, 1, 1)
                        SunDayOfYear = SunDayOfYear.AddDays(-SunDayOfYear.DayOfWeek)
                        Dim strDateOfWeek As DateTime = SunDayOfYear.AddDays((i + weekCount - 1) * 7)
                        strWeekHeaderText = strWeekHeaderText.Replace("[WEEKLINK]", LaunchNormalView(photosInNextWeek, strDateOfWeek, 7))
                    End If
                End If
                weekHeaderCell.CellText = "<td align='center' class='WeekHeader'><font class=Normal>" & strWeekHeaderText & "</font></td>"
                ' The header sits at the start of its row, which is why LineEnd closes rows after
                ' eight cells in this mode.
                Cells.Insert(i * 7 + i, weekHeaderCell)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Collects the photos of the seven cells starting at index; callers must leave at least seven
    ''' cells from index onward.
    ''' </summary>
    Private Function GetPhotosInNextWeek(ByVal index As Int32) As ArrayList
        Dim arrPhotos As New ArrayList

        For i As Integer = 0 To 6
            Dim obj As PhotoCalendarCellInfo = CType(Cells(index + i), PhotoCalendarCellInfo)
            If obj.PhotoCount > 0 Then arrPhotos.AddRange(obj.Photos)
        Next

        Return arrPhotos
    End Function

    ''' <summary>
    ''' Builds the href text for a lightbox link. An empty list yields a plain void link with no
    ''' onclick.
    ''' </summary>
    Private Function LaunchLightbox(ByVal lstPhotos As ArrayList, ByVal afterChar As String) As String
        If lstPhotos.Count = 0 Then Return "javascript:void(0)"
        Dim strTB As String = "javascript:void(0)" & afterChar & " onclick=" & afterChar & "showBulkLightBox("""
        For i As Integer = 0 To lstPhotos.Count - 1
            Dim objPhotoCalendarInfo As PhotoCalendarInfo = CType(lstPhotos(i), PhotoCalendarInfo)
            ' Each photo is written as [T] followed by its title, then [U] followed by its URL,
            ' all inside one quoted argument to showBulkLightBox.
            strTB &= "[T]" & objPhotoCalendarInfo.SafeTitle & "[U]"
            If Utility.IsURL(objPhotoCalendarInfo.Src) Then
                strTB &= objPhotoCalendarInfo.Src
            Else
                ' Relative sources are prefixed with the portal home directory and the album's
                ' server path, with backslashes turned into forward slashes.
                Dim serverPath As String = PortalSettings.HomeDirectory & AlbumController.Get(objPhotoCalendarInfo.AlbumId).ServerPath.Replace("\", "/") & "/"
                strTB &= serverPath & objPhotoCalendarInfo.Src
            End If
        Next
        strTB &= """);"
        Return strTB
    End Function

    ''' <summary>
    ''' Links to the gallery's search control for one day, or for a week when duration is 7. An
    ''' empty list gives a void link instead.
    ''' </summary>
    Private Function LaunchNormalView(ByVal lstPhotos As ArrayList, ByVal selectedDate As DateTime, ByVal duration As Integer) As String
        Dim strCrossModule As String
        If lstPhotos.Count = 0 Then Return "javascript:void(0);"
        strCrossModule = ""
        ' Without a linked module the search is asked to span modules, matching the portal-wide
        ' listing in BindData.
        If LinkedModule <= 0 Then strCrossModule = "&crossModule=true"
        If duration > 1 Then strCrossModule &= "&duration=" & duration.ToString()
        If _groupbyTakendate Then
            ' The date is passed as yyyyMMdd under the parameter that matches the grouping mode,
            ' so the search uses the same date the calendar grouped by.
            Return NavigateURL(NavigationTab, "", "mid=" & NavigationModule & "&ctl=search&takenDate=" & selectedDate.ToString("yyyyMMdd") & strCrossModule)
        Else
            Return NavigateURL(NavigationTab, "", "mid=" & NavigationModule & "&ctl=search&createdDate=" & selectedDate.ToString("yyyyMMdd") & strCrossModule)
        End If

    End Function

    ''' <summary>
    ''' The title becomes a link back to the default month only when another month is shown;
    ''' previous and next show just the month names.
    ''' </summary>
    Private Sub BindMonthLink()
        If ThisMonth <> CurrentMonth Then
            lnkCurrentMonth.Text = CurrentMonth.ToString("MMMM yyyy")
            lnkCurrentMonth.Visible = True
            lblCurrentMonth.Visible = False
        Else
            lblCurrentMonth.Text = CurrentMonth.ToString("MMMM yyyy")
            lnkCurrentMonth.Visible = False
            lblCurrentMonth.Visible = True
        End If
        lnkPreviousMonth.Text = CurrentMonth.AddMonths(-1).ToString("MMMM")
        lnkNextMonth.Text = CurrentMonth.AddMonths(1).ToString("MMMM")
    End Sub

    ''' <summary>
    ''' All modules share one cache entry: a Hashtable keyed by module id and month. Digits are
    ''' copied literally by the date format, so module 412 viewing April gets the key "412April"
    ''' followed by the year. The Cells list itself is stored, not a copy.
    ''' </summary>
    Private Sub CacheCalendar()
        Dim ht As Hashtable
        If DataCache.GetCache("PhotoCalendar") Is Nothing Then
            ht = New Hashtable
        Else
            ht = CType(DataCache.GetCache("PhotoCalendar"), Hashtable)
        End If
        Dim strMonth As String = CurrentMonth.ToString(ModuleId.ToString() & "MMMM yyyy")

        If ht.Contains(strMonth) Then
            ht(strMonth) = Cells
        Else
            ht.Add(strMonth, Cells)
        End If
        DataCache.SetCache("PhotoCalendar", ht)
    End Sub

    ''' <summary>
    ''' Returns Nothing when either the shared table or the key for this module and month is absent,
    ''' which makes BindData build the cells.
    ''' </summary>
    Private Function GetCachedCalendar() As ArrayList
        If DataCache.GetCache("PhotoCalendar") Is Nothing Then Return Nothing
        Dim ht As Hashtable = CType(DataCache.GetCache("PhotoCalendar"), Hashtable)

        Dim strMonth As String = CurrentMonth.ToString(ModuleId.ToString() & "MMMM yyyy")

        If ht.Contains(strMonth) Then
            Return CType(ht(strMonth), ArrayList)
        End If
        Return Nothing
    End Function

#End Region

#Region " Private Properties "

    ''' <summary>
    ''' Kept in view state so the month moved by the link buttons survives postbacks; the first read
    ''' seeds it from ThisMonth.
    ''' </summary>
    Private Property CurrentMonth() As Date
        Get
            If ViewState("CurrentMonth") Is Nothing Then
                Dim d As Date = ThisMonth
                ViewState("CurrentMonth") = d
                Return d
            Else
                Dim d As Date = CType(ViewState("CurrentMonth"), Date)
                Return d
            End If
        End Get
        Set(ByVal Value As Date)
            ViewState("CurrentMonth") = Value
        End Set
    End Property


    Private ReadOnly Property ThisMonth() As Date
        Get
            ' The DefaultMonth setting is read as yyyyMM: the first four characters are the year
            ' and the next two the month. An empty setting means the current month.
            Dim strDefaultMonth As String = ModuleSetting("DefaultMonth")
            Dim year As Int32
            Dim month As Int32
            If strDefaultMonth = "" Then
                Return New Date(Date.Now.Year, Date.Now.Month, 1)
            Else
                year = Utility.SafeParse(strDefaultMonth.Substring(0, 4))
                month = Utility.SafeParse(strDefaultMonth.Substring(4, 2))
                If year > 1000 And year < 3000 And month >= 1 And month <= 12 Then
                    Return New Date(year, month, 1)
                Else
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' The Sunday on or before the first of CurrentMonth. A month starting on a Wednesday
    ''' (DayOfWeek 3) starts the grid three days earlier.
    ''' </summary>
    Private ReadOnly Property StartDate() As Date
        Get
            If _startDate = Nothing Then
                Dim objDayOfWeek As System.DayOfWeek = CurrentMonth.DayOfWeek
                Dim DayOfWeek As Int32 = CType(objDayOfWeek, Int32)
                If DayOfWeek <> 0 Then
                    _startDate = CurrentMonth.AddDays(-DayOfWeek)
                Else
                    _startDate = CurrentMonth
                End If
            End If
            Return _startDate
        End Get
    End Property

    ''' <summary>
    ''' The first of the next month, pushed forward so the span from StartDate is whole weeks. If
    ''' the grid starts three days before the 1st of a 30-day month, the span is 33 days; 33 mod 7
    ''' is 5, so two days are added, giving 35 days or five rows.
    ''' </summary>
    Private ReadOnly Property EndDate() As Date
        Get

            If _endDate = Nothing Then
                _endDate = CurrentMonth.AddMonths(1)
                Dim DaysLeft As Int32 = 7 - (DateDiff(DateInterval.Day, StartDate, _endDate) Mod 7)
                If DaysLeft = 7 Then DaysLeft = 0
                If DaysLeft > 0 Then
                    _endDate = _endDate.AddDays(DaysLeft)
                End If
            End If
            Return _endDate
        End Get
    End Property

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Opens a row only at the start of one, alternating classes by week parity. It must be read
    ''' before LineEnd for each cell, because LineEnd advances the counters.
    ''' </summary>
    Public ReadOnly Property LineStart() As String
        Get
            If dayCount = 0 Then
                If WeekCount Mod 2 = 1 Then
                    Return "<tr class='AlternativeWeekClass'>"
                Else
                    Return "<tr class='WeekClass'>"
                End If
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Has side effects: each read counts one cell and closes the row after 7 cells, or 8 when week
    ''' headers occupy the first column. It must be read exactly once per cell.
    ''' </summary>
    Public ReadOnly Property LineEnd() As String
        Get
            dayCount += 1
            Dim DayOfWeek As Int32 = 7
            If WeekCalendar Then DayOfWeek = 8
            If dayCount = DayOfWeek Then
                dayCount = 0
                WeekCount += 1
                Return "</tr>"
            Else
                Return ""
            End If


        End Get
    End Property

    Public Property AdditionalCells() As String
        Get
            Return _additionalcells
        End Get
        Set(ByVal Value As String)
            _additionalcells = Value
        End Set
    End Property

    ''' <summary>
    ''' Blank corner cell above the week-header column, so the weekday header row lines up with
    ''' eight-cell rows.
    ''' </summary>
    Public ReadOnly Property WeekCalendarHeader() As String
        Get
            If WeekCalendar Then
                Return "<td class='Weekday'>&nbsp;</td>"
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property WeekCount() As Int32
        Get
            Return _weekCount
        End Get
        Set(ByVal Value As Int32)
            _weekCount = Value
        End Set
    End Property

    Public Property Cells() As ArrayList
        Get
            If _lstCells Is Nothing Then
                _lstCells = New ArrayList
            End If
            Return _lstCells
        End Get
        Set(ByVal Value As ArrayList)
            _lstCells = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads both display settings on first use of either property; a setting counts only when it
    ''' is exactly "True".
    ''' </summary>
    Public ReadOnly Property UseLightBox() As Boolean
        Get
            If Not _moduleSettingsInited Then
                _bolUseLightbox = (ModuleSetting("UseLightBox") = "True")
                _bolWeekCalendar = (ModuleSetting("WeekCalendar") = "True")
                _moduleSettingsInited = True
            End If
            Return _bolUseLightbox
        End Get
    End Property

    Public ReadOnly Property WeekCalendar() As Boolean
        Get
            If Not _moduleSettingsInited Then
                _bolUseLightbox = (ModuleSetting("UseLightBox") = "True")
                _bolWeekCalendar = (ModuleSetting("WeekCalendar") = "True")
                _moduleSettingsInited = True
            End If
            Return _bolWeekCalendar
        End Get
    End Property

    ''' <summary>
    ''' Uses the LinkedTab setting if it is positive. Otherwise it falls back to the first gallery
    ''' module instance found, and that fallback is returned without being stored, so it is looked
    ''' up again on each read.
    ''' </summary>
    Public ReadOnly Property NavigationTab() As Integer
        Get
            If _firstTab <= 0 Then
                _firstTab = Utility.SafeParse(ModuleSetting("LinkedTab"))

                If _firstTab <= 0 Then
                    Dim arrModules As ArrayList = GetModuleInstances("RenteRen - UltraPhotoGallery")
                    If arrModules.Count > 0 Then Return CType(arrModules(0), Entities.Modules.ModuleInfo).TabID
                End If
            End If
            Return _firstTab
        End Get
    End Property

    ''' <summary>
    ''' Same fallback as NavigationTab, starting from LinkedModule instead of a tab setting.
    ''' </summary>
    Public ReadOnly Property NavigationModule() As Integer
        Get
            If _firstModule <= 0 Then
                _firstModule = LinkedModule
                If _firstModule <= 0 Then
                    Dim arrModules As ArrayList = GetModuleInstances("RenteRen - UltraPhotoGallery")
                    If arrModules.Count > 0 Then Return CType(arrModules(0), Entities.Modules.ModuleInfo).ModuleID
                End If
            End If
            Return _firstModule
        End Get
    End Property


    ''' <summary>
    ''' 0 means "no linked gallery"; callers treat values of 0 or below as portal-wide.
    ''' </summary>
    Public ReadOnly Property LinkedModule() As Integer
        Get
            If _galleryId < 0 Then
                _galleryId = Utility.SafeToInt(ModuleSetting("LinkedModule"))
                If _galleryId < 0 Then _galleryId = 0
            End If
            Return _galleryId
        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me("key") elsewhere in the class resolves here and each resource string
    ''' is localized at most once per instance.
    ''' </summary>
    Default Public ReadOnly Property CachedResource(ByVal key As String) As String
        Get
            If Not _htResources.Contains(key) Then
                _htResources.Add(key, Localization.GetString(key, LocalResourceFile))
            End If

            Return CStr(_htResources(key))
        End Get
    End Property
#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Cells are built and bound only on the first request; month changes on postback rebuild them
    ''' in the click handler. The lightbox scripts and stylesheet are registered on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then
                BindMonthLink()
                BindData()
            End If

            If UseLightBox Then
                RegisterScriptLibrary("jQuery.min.js")
                RegisterScriptBlock("jQueryNoConflict", "if(($+"""").length<100) jQuery.noConflict();")

                RegisterScriptLibrary("thickbox.js")
                RegisterScriptLibrary("UMG_thickbox.js")
                ' Exposes the module's base URL to the client scripts as uvgPath.
                RegisterScriptBlock("uvgPath", "var uvgPath = '" & GlbControlBase.GetDomain & ModulePath & "';")

                ClientAPI.RegisterClientScriptBlock(Page, "ThickboxCss", "<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl("Thickbox.css") & """ media=""screen"" />")
            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles all three month links and tells them apart by ID: the current-month link resets to
    ''' ThisMonth, next moves by +1, and anything else moves back one month.
    ''' </summary>
    Private Sub lnkPreviousMonth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPreviousMonth.Click, lnkCurrentMonth.Click, lnkNextMonth.Click
        Dim offset As Int32 = -1
        If CType(sender, LinkButton).ID = lnkCurrentMonth.ID Then
            CurrentMonth = ThisMonth
        Else
            If CType(sender, LinkButton).ID = lnkNextMonth.ID Then offset = 1
            CurrentMonth = CurrentMonth.AddMonths(offset)
        End If
        BindMonthLink()
        BindData()
    End Sub

    ''' <summary>
    ''' Adds one Module Settings action that requires edit access.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As DotNetNuke.Entities.Modules.Actions.ModuleActionCollection Implements DotNetNuke.Entities.Modules.IActionable.ModuleActions
        Get
            Dim actions As New Entities.Modules.Actions.ModuleActionCollection
            actions.Add(GetNextActionID, Localize("ModuleSettings.Action"), "ModuleSettings.Action", "", "", EditUrl("ModuleSettings"), False, DotNetNuke.Security.SecurityAccessLevel.Edit, True, False)
            Return actions
        End Get
    End Property

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
