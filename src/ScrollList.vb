' Shows a scrollable, touch-driven picker on a bitmap, with tabs for folder files, phone contacts,
' favorites and the current selection. CreateList fills ListRows with one entry per row and gives
' each row its place under the previous one. Draw paints those rows at the current scroll offset,
' then paints the bars over them. MouseDown, MouseMove and MouseUp drag the list, pick tabs, rows
' and the path bar, and store a flick speed. Tick then turns that speed into scrolling, eases
' PosYList toward DestYList and redraws through DrawBmp. AddedRows holds the selected rows as
' "File: path" or "Contact: name|number" strings.
Imports System.IO

Partial Public Class ScrollList

    Private m_Position As Rectangle
    Private m_DestPosition As Rectangle
    ''' <summary>
    ''' Draw and DrawBmp read only the size of m_Position, as the size of the bitmap and its right
    ''' edge.
    ''' </summary>
    Public Property Position() As Rectangle
        Get
            Return m_Position
        End Get
        Set(ByVal value As Rectangle)
            m_Position = value
        End Set
    End Property
    ''' <summary>
    ''' SetDestination changes only the location of this rectangle and keeps its size.
    ''' </summary>
    Public Property DestPosition() As Rectangle
        Get
            Return m_DestPosition
        End Get
        Set(ByVal value As Rectangle)
            m_DestPosition = value
        End Set
    End Property
    Private m_ScrollListBmp As Bitmap
    ''' <summary>
    ''' DrawBmp disposes and replaces this bitmap on every call, so a caller that holds the old
    ''' object must read the property again.
    ''' </summary>
    Public Property ScrollListBmp() As Bitmap
        Get
            Return m_ScrollListBmp
        End Get
        Set(ByVal value As Bitmap)
            m_ScrollListBmp = value
        End Set
    End Property
    Private m_AddedRows As List(Of String)
    ''' <summary>
    ''' Tab taps, row taps and the selection tab all read and change this one list. Its entries must
    ''' keep the exact "File: " and "Contact: " forms, because Draw matches rows by those strings.
    ''' </summary>
    Public Property AddedRows() As List(Of String)
        Get
            Return m_AddedRows
        End Get
        Set(ByVal value As List(Of String))
            m_AddedRows = value
        End Set
    End Property
    Public Sub New(ByVal Pos As Rectangle)
        m_Position = Pos
        m_DestPosition = Pos
        m_AddedRows = New List(Of String)
        Title = String.Empty
        ShowExts = String.Empty

        ' From the top: the title bar, the tabs, the rows, the path bar and the soft keys.
        Dim TabWidth As Integer = Pos.Width \ 4
        rectFiles = New Rectangle(0, 40.0F / DimScale, TabWidth, 60.0F / DimScale)
        rectContacts = New Rectangle(TabWidth, rectFiles.Top, TabWidth, rectFiles.Height)
        rectFavorites = New Rectangle(TabWidth * 2, rectFiles.Top, TabWidth, rectFiles.Height)
        rectAdded = New Rectangle(TabWidth * 3, rectFiles.Top, Pos.Width - TabWidth * 3, rectFiles.Height)
        ' The path bar sits 40 scaled units above MenuRect1, and the list fills the space between
        ' the tabs and that bar.
        PathFilesRect = New Rectangle(20.0F / DimScale, MenuRect1.Top - 40.0F / DimScale, Pos.Width - 20.0F / DimScale, 40.0F / DimScale)
        ListRect = New Rectangle(0, rectFiles.Bottom, Pos.Width, PathFilesRect.Top - rectFiles.Bottom)
        RowSize = New Size(ListRect.Width, 80.0F / DimScale)
        IconSize = New Size(60.0F / DimScale, 60.0F / DimScale)
        ' Integer division counts only whole rows: a list 420 high with 80-high rows gives 5. Draw
        ' shows the scroll bar only when there are more rows than this.
        NumRowsScreen = ListRect.Height \ RowSize.Height
        ' Both values start at the list top, so the list begins unscrolled with no animation
        ' pending.
        PosYList = ListRect.Top
        DestYList = ListRect.Top

        ' The row font takes its face from the "FontName" setting at 8 points, and the bold font
        ' is built from it.
        FntRow = New Font(CStr(SettingsOps.GetSetting("FontName")), 8, FontStyle.Regular)
        FntRowBold = New Font(FntRow, FontStyle.Bold)
        ColBack = Color.White
        ColRow = Color.White
        ColAltRow = Color.Gainsboro
        ColSelRow = Color.LightSkyBlue
        ColFntTop = Color.White
        ColFntTopDisabled = Color.Gray
        ColFntTopShadow = Color.Black
        ColFntBottom = Color.White
        ColFntBottomShadow = Color.Black
        ColTop = Color.Black
        ColBottom = Color.DimGray

        btnCancel = LoadGfx("btnCancel.png")
        bmpUp = LoadGfx("Up.png")
        bmpDir = LoadGfx("Dir.png")
        bmpUnk = LoadGfx("Unk.png")
        bmpExe = LoadGfx("Exe.png")
        bmpHtm = LoadGfx("Htm.png")
        bmpImm = LoadGfx("Imm.png")
        bmpLib = LoadGfx("Lib.png")
        bmpMov = LoadGfx("Mov.png")
        bmpSnd = LoadGfx("Snd.png")
        bmpTxt = LoadGfx("Txt.png")
        bmpZip = LoadGfx("Zip.png")
        ' The tab pictures are drawn at their own size: fit them to the tabs.
        TopBar = New Bitmap(LoadGfx("TopBar.png"), rectFiles.Size)
        TopBarPushed = New Bitmap(LoadGfx("TopBarPushed.png"), rectFiles.Size)
    End Sub

    Public Sub SetPosition(ByVal Pos As Point)
        ' Only the location changes here; the width and height from the constructor stay.
        m_Position.Location = Pos
    End Sub

    Public Sub SetDestination(ByVal Pos As Point)
        m_DestPosition.Location = Pos
    End Sub

    ''' <summary>
    ''' Fills the list of a tab: "Files" (a folder, the root when PathList is empty), "Favorites",
    ''' "Contacts", "Added" (the selected rows), or "" for the first active tab. Rows lie top to
    ''' bottom from ListRect.Top in the order of their keys.
    ''' </summary>
    Public Sub CreateList(ByVal Type As String, ByVal PathList As String)
        If Type = String.Empty Then
            If FilesActive Then
                Type = "Files"
            ElseIf ContactsActive Then
                Type = "Contacts"
            Else
                Type = "Favorites"
            End If
        End If
        ' Resetting LastRect to zero height at ListRect.Top means an empty list has
        ' LastRect.Bottom equal to ListRect.Top, which Tick then pins to the top.
        TypeList = Type
        ' Every branch below uses ListRows.Count, zero padded, as its key. The sorted keys then
        ' keep insertion order, and Draw and MouseUp walk the rows in that order.
        ListRows = New SortedList(Of String, Object)
        LastRect = New Rectangle(ListRect.Left, ListRect.Top, ListRect.Width, 0)

        Select Case Type
            Case "Files", "Favorites"
                ' An empty path means the system Favorites folder for "Favorites" and the root
                ' separator for "Files".
                If PathList = String.Empty And Type = "Favorites" Then PathList = Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
                If PathList = String.Empty Then PathList = Path.DirectorySeparatorChar
                PathFiles = PathList
                ' The up row, then the folders, then the files of the extensions in ShowExts (all
                ' when it is empty). A folder that can't be read lists nothing more.
                Dim Rows As New List(Of MyFile)
                ' The up row is left out at a root, where the path equals its own root. Type 0 is
                ' the up row, 1 a folder and 2 a file; Draw and MouseUp branch on these codes.
                If Path.GetPathRoot(PathFiles) <> PathFiles Then Rows.Add(New MyFile(0, Utility.GetParentDir(PathFiles), ".."))
                Try
                    Dim Dirs() As String = Directory.GetDirectories(PathFiles)
                    Array.Sort(Dirs, StringComparer.OrdinalIgnoreCase)
                    For Each curDir As String In Dirs
                        Rows.Add(New MyFile(1, curDir))
                    Next
                    Dim Files() As String = Directory.GetFiles(PathFiles)
                    Array.Sort(Files, StringComparer.OrdinalIgnoreCase)
                    For Each curPath As String In Files
                        ' Each extension is lowercased with its dot and looked up among the
                        ' entries split on ";". ShowExts entries must therefore be lowercase with
                        ' the dot, as ".txt;.jpg", or no file matches.
                        If ShowExts = String.Empty OrElse Array.IndexOf(ShowExts.Split(";"c), Path.GetExtension(curPath).ToLower) >= 0 Then
                            Rows.Add(New MyFile(2, curPath))
                        End If
                    Next
                Catch ex As Exception
                End Try
                For Each curFile As MyFile In Rows
                    ' NextRow must be called before Add, since it places the row from the count of
                    ' rows already in the list.
                    curFile.Rect = NextRow()
                    ListRows.Add(ListRows.Count.ToString("D5"), curFile)
                Next
                LoadIcon()

            Case "Contacts"
                PathFiles = String.Empty
                ' A row for each phone number of each contact.
                Dim TypesN() As String = {"Mobile", "Home", "Work"}
                ' The Outlook session gives the device contacts, and it is disposed once every
                ' number is read.
                Dim OlS As New Microsoft.WindowsMobile.PocketOutlook.OutlookSession
                For Each c In OlS.Contacts.Items
                    ' The order here matches TypesN, so index n labels each number. Empty numbers
                    ' are skipped, so a contact with no numbers gets no row.
                    Dim Numbers() As String = {c.MobileTelephoneNumber, c.HomeTelephoneNumber, c.BusinessTelephoneNumber}
                    For n As Integer = 0 To Numbers.Length - 1
                        If Numbers(n) <> String.Empty Then
                            Dim curContact As New MyContact(c.FileAs, TypesN(n), Numbers(n))
                            curContact.Rect = NextRow()
                            ListRows.Add(ListRows.Count.ToString("D5"), curContact)
                        End If
                    Next
                Next
                OlS.Dispose()

            Case "Added"
                PathFiles = String.Empty
                For Each s As String In AddedRows
                    ' The key holds the text and the value is only the rectangle. For example, the
                    ' second selected entry gets the key "002 - File: \a.txt", and Draw and
                    ' MouseUp cut after the first "-" to get the AddedRows string back.
                    ListRows.Add((ListRows.Count + 1).ToString("D3") & " - " & s, NextRow())
                Next
        End Select
    End Sub

    ''' <summary>
    ''' The place of the next row, under the last one.
    ''' </summary>
    Private Function NextRow() As Rectangle
        ' The top grows with the row count: with ListRect.Top 100 and 80-high rows, the third row
        ' (count 2) starts at 260. LastRect keeps the last row, and Tick and the scroll bar use
        ' its Bottom as the end of the list.
        LastRect = New Rectangle(ListRect.Left, ListRect.Top + ListRows.Count * RowSize.Height, RowSize.Width, RowSize.Height)
        Return LastRect
    End Function

    Public Sub Draw(ByVal g As Graphics)

        ' The rows are painted first and the title, tab and bottom bars after them. Rows that
        ' spill past the list area are then covered.
        g.Clear(ColBack)

        Dim ColRowCurr As Color = ColRow
        Select Case TypeList
            Case "Files", "Favorites"
                For Each curFile As MyFile In ListRows.Values
                    Dim rowRect As Rectangle = curFile.Rect
                    ' Rows are stored as if unscrolled, from ListRect.Top. Shifting by PosYList
                    ' minus ListRect.Top moves them up by the amount scrolled.
                    rowRect.Offset(0, PosYList - ListRect.Top)

                    ' Rows lie in key order, so once one starts below the list every later row
                    ' does too.
                    If rowRect.Top > ListRect.Bottom Then
                        Exit For
                    End If

                    ' The colour flips for every row, including rows scrolled above the view, so
                    ' each stripe stays with its row while scrolling. The first row gets
                    ' ColAltRow.
                    If ColRowCurr <> ColRow Then
                        ColRowCurr = ColRow
                    Else
                        ColRowCurr = ColAltRow
                    End If

                    ' A row is drawn when its top-left or bottom-right corner lies in the list, so
                    ' rows cut by either edge are still painted.
                    If ListRect.Contains(rowRect.Left, rowRect.Top) Or ListRect.Contains(rowRect.Right - 1, rowRect.Bottom) Then
                        ' The same "File: " string that MouseUp adds marks a selected row, which
                        ' gets ColSelRow instead of the stripe colour.
                        Dim bisAdded As Boolean = AddedRows.Contains("File: " & curFile.FullPath)
                        If bisAdded Then
                            Using RowBrush As New SolidBrush(ColSelRow)
                                g.FillRectangle(RowBrush, rowRect)
                            End Using
                        Else
                            Using RowBrush As New SolidBrush(ColRowCurr)
                                g.FillRectangle(RowBrush, rowRect)
                            End Using
                        End If

                        Dim txt As String = curFile.Name
                        Dim txtSize As Size = g.MeasureString(txt, FntRow).ToSize

                        ' The icon is centred in the 80-unit column at the left and in the row
                        ' height: with a scale of 1, that is 10 units in from the left and from
                        ' the row top.
                        Dim rectBmp As New Rectangle(((80.0F / DimScale) - IconSize.Width) / 2, rowRect.Top + (rowRect.Height - IconSize.Height) / 2, IconSize.Width, IconSize.Height)

                        ' A picture from LoadIcon comes first. Without one, the row type picks the
                        ' up or folder picture, or the file extension picks a kind picture.
                        If Not curFile.Icon Is Nothing Then
                            ia.SetColorKey(curFile.Icon.GetPixel(0, 0), curFile.Icon.GetPixel(0, 0))
                            g.DrawImage(curFile.Icon, rectBmp, 0, 0, curFile.Icon.Width, curFile.Icon.Height, GraphicsUnit.Pixel, ia)
                        Else
                            Select Case curFile.Type
                                Case 0
                                    ia.SetColorKey(bmpUp.GetPixel(0, 0), bmpUp.GetPixel(0, 0))
                                    g.DrawImage(bmpUp, rectBmp, 0, 0, bmpUp.Width, bmpUp.Height, GraphicsUnit.Pixel, ia)
                                Case 1
                                    ia.SetColorKey(bmpDir.GetPixel(0, 0), bmpDir.GetPixel(0, 0))
                                    g.DrawImage(bmpDir, rectBmp, 0, 0, bmpDir.Width, bmpDir.Height, GraphicsUnit.Pixel, ia)
                                Case 2
                                    Dim bmp As Bitmap
                                    ' The extension is lowercased, so ".JPG" matches ".jpg", and
                                    ' any extension not listed gets bmpUnk.
                                    Select Case Path.GetExtension(curFile.Name).ToLower
                                        Case ".bmp", ".jpg", ".png", ".gif", ".tga", ".tif", ".tiff", ".jpeg", ".2bp"
                                            bmp = bmpImm
                                        Case ".mp3", ".wav", ".mid", ".ac3", ".wma"
                                            bmp = bmpSnd
                                        Case ".avi", ".mpg", ".mpeg", ".mp4", ".wmv", ".mov", ".3gp"
                                            bmp = bmpMov
                                        Case ".txt", ".pdf", ".doc", ".log", ".xml", ".cfg", ".nfo", ".ini"
                                            bmp = bmpTxt
                                        Case ".exe", ".lnk", ".bat", ".cmd", ".com"
                                            bmp = bmpExe
                                        Case ".zip", ".tar", ".rar", ".jar", ".cab", ".jad"
                                            bmp = bmpZip
                                        Case ".htm", ".asp", ".php", ".js"
                                            bmp = bmpHtm
                                        Case ".dll", ".dl_", ".ocx"
                                            bmp = bmpLib
                                        Case Else
                                            bmp = bmpUnk
                                    End Select
                                    ia.SetColorKey(bmp.GetPixel(0, 0), bmp.GetPixel(0, 0))
                                    g.DrawImage(bmp, rectBmp, 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, ia)
                            End Select
                        End If

                        ' On the Favorites tab names lose their extension, so "News.url" shows as
                        ' "News". The up row keeps "..".
                        If TypeList = "Favorites" And curFile.Type <> 0 Then
                            txt = Path.GetFileNameWithoutExtension(curFile.Name)
                        End If
                        ' Text starts at 80 units, right of the icon column, and is centred in the
                        ' row using the measured height.
                        Utility.WriteShadowText(g, txt, FntRow, Color.Black, Color.White, 80.0F / DimScale, rowRect.Top + (rowRect.Height - txtSize.Height) / 2, 0, 2.0F / DimScale)

                        ' A selected row shows the cancel picture 10 units in from the right edge,
                        ' where a second tap will remove it.
                        If bisAdded Then
                            ia.SetColorKey(btnCancel.GetPixel(0, 0), btnCancel.GetPixel(0, 0))
                            Dim rectBmpDel As New Rectangle(ListRect.Right - IconSize.Width - (10.0F / DimScale), rowRect.Top + (rowRect.Height - IconSize.Height) / 2, IconSize.Width, IconSize.Height)
                            g.DrawImage(btnCancel, rectBmpDel, 0, 0, btnCancel.Width, btnCancel.Height, GraphicsUnit.Pixel, ia)
                        End If
                    End If
                Next

            Case "Contacts"
                For Each curContact As MyContact In ListRows.Values
                    Dim rowRect As Rectangle = curContact.Rect
                    rowRect.Offset(0, PosYList - ListRect.Top)

                    If rowRect.Top > ListRect.Bottom Then
                        Exit For
                    End If

                    If ColRowCurr <> ColRow Then
                        ColRowCurr = ColRow
                    Else
                        ColRowCurr = ColAltRow
                    End If

                    If ListRect.Contains(rowRect.Left, rowRect.Top) Or ListRect.Contains(rowRect.Right - 1, rowRect.Bottom) Then
                        ' The key form "Contact: name|number" matches what MouseUp adds, so one
                        ' contact with two numbers has two separate selections.
                        Dim bisAdded As Boolean = AddedRows.Contains("Contact: " & curContact.Name & "|" & curContact.Number)
                        If bisAdded Then
                            Using RowBrush As New SolidBrush(ColSelRow)
                                g.FillRectangle(RowBrush, rowRect)
                            End Using
                        Else
                            Using RowBrush As New SolidBrush(ColRowCurr)
                                g.FillRectangle(RowBrush, rowRect)
                            End Using
                        End If

                        ' The bold name sits at the row top, and the type and number go under it,
                        ' lowered by the measured height of the name.
                        Utility.WriteShadowText(g, curContact.Name, FntRowBold, Color.Black, Color.White, 20.0F / DimScale, rowRect.Top, 0, 2.0F / DimScale)
                        Dim txtSize As Size = g.MeasureString(curContact.Name, FntRowBold).ToSize

                        Utility.WriteShadowText(g, curContact.TypeN & "  " & curContact.Number, FntRow, Color.Black, Color.White, 20.0F / DimScale, rowRect.Top + txtSize.Height, 0, 2.0F / DimScale)

                        If bisAdded Then
                            ia.SetColorKey(btnCancel.GetPixel(0, 0), btnCancel.GetPixel(0, 0))
                            Dim rectBmp As New Rectangle((ListRect.Right - IconSize.Width) - (10.0F / DimScale), rowRect.Top + (rowRect.Height - IconSize.Height) / 2, IconSize.Width, IconSize.Height)
                            g.DrawImage(btnCancel, rectBmp, 0, 0, btnCancel.Width, btnCancel.Height, GraphicsUnit.Pixel, ia)
                        End If
                    End If
                Next

            Case "Added"
                For i As Integer = 0 To ListRows.Count - 1
                    ' Added rows hold only rectangles, so they are read by index to keep each key
                    ' paired with its place.
                    Dim rowRect As Rectangle = ListRows.Values(i)
                    rowRect.Offset(0, PosYList - ListRect.Top)

                    If rowRect.Top > ListRect.Bottom Then
                        Exit For
                    End If

                    If ColRowCurr <> ColRow Then
                        ColRowCurr = ColRow
                    Else
                        ColRowCurr = ColAltRow
                    End If

                    If ListRect.Contains(rowRect.Left, rowRect.Top) Or ListRect.Contains(rowRect.Right - 1, rowRect.Bottom) Then
                        Using RowBrush As New SolidBrush(ColRowCurr)
                            g.FillRectangle(RowBrush, rowRect)
                        End Using

                        ' Everything after the first "-" is the AddedRows entry: "002 - File:
                        ' \a.txt" gives "File: \a.txt".
                        Dim txtComplete As String = ListRows.Keys(i).Trim
                        Dim ind As Integer = txtComplete.IndexOf("-")
                        Dim txtName As String = txtComplete
                        If ind >= 0 Then
                            ind += 1
                            txtName = txtComplete.Substring(ind, txtComplete.Length - ind).Trim
                        End If
                        ' The header is the key up to the first ":", such as "002 - File". For
                        ' .url files "File" is replaced, giving "002 - Favorites".
                        If txtName.ToLower.EndsWith(".url") Then
                            Utility.WriteShadowText(g, txtComplete.Split(":")(0).Replace("File", "Favorites"), FntRow, Color.Black, Color.White, 20.0F / DimScale, rowRect.Top, 0, 2.0F / DimScale)
                        Else
                            Utility.WriteShadowText(g, txtComplete.Split(":")(0), FntRow, Color.Black, Color.White, 20.0F / DimScale, rowRect.Top, 0, 2.0F / DimScale)
                        End If
                        ' The body is the text between the first and second ":", such as "\a.txt"
                        ' or "Ann|555".
                        Dim txtBody As String = txtComplete.Split(":")(1).Trim
                        If txtBody.ToLower.EndsWith(".url") Then
                            txtBody = Path.GetFileNameWithoutExtension(txtBody).Trim
                        End If
                        ' Bodies over 28 characters keep their last 25 after "...", so the text
                        ' stays at 28 characters.
                        If txtBody.Length > 28 Then
                            txtBody = "..." & txtBody.Substring(txtBody.Length - 25, 25)
                        End If
                        ' The whole key is measured only for its line height, which places the
                        ' body under the header.
                        Dim txtSize As Size = g.MeasureString(txtComplete, FntRow).ToSize

                        Utility.WriteShadowText(g, txtBody, FntRow, Color.Black, Color.White, 40.0F / DimScale, rowRect.Top + txtSize.Height, 0, 2.0F / DimScale)

                        ' Every row here is a selection, so each one shows the cancel picture.
                        ia.SetColorKey(btnCancel.GetPixel(0, 0), btnCancel.GetPixel(0, 0))
                        Dim rectBmp As New Rectangle(ListRect.Right - IconSize.Width - (10.0F / DimScale), rowRect.Top + (rowRect.Height - IconSize.Height) / 2, IconSize.Width, IconSize.Height)
                        g.DrawImage(btnCancel, rectBmp, 0, 0, btnCancel.Width, btnCancel.Height, GraphicsUnit.Pixel, ia)
                    End If
                Next

        End Select

        ' The scroll bar appears only when the rows overflow. Its thumb height is the list height
        ' divided by the row count, at least 10 units: 400 high and 50 rows gives 8, raised to 10.
        If Not ListRows Is Nothing AndAlso ListRows.Count > NumRowsScreen Then
            Dim hSelector As Integer = ListRect.Height / ListRows.Count
            If hSelector < 10.0F / DimScale Then hSelector = 10.0F / DimScale
            ' The thumb moves in proportion to the distance scrolled over the total scrollable
            ' distance. With list top 100, bottom 500 and last row bottom 900, scrolling 200 puts
            ' the thumb at 100 + 200 * 400 / 400 = 300. Having more rows than NumRowsScreen keeps
            ' the divisor above zero.
            Dim SelectorTop As Integer = ListRect.Top + (Math.Abs(PosYList - ListRect.Top) * ListRect.Height) / (LastRect.Bottom - ListRect.Bottom)
            ' When the list is dragged down past its start, the thumb stays at the top of the
            ' track.
            If SelectorTop < ListRect.Top Or (SelectorTop > ListRect.Top And PosYList > ListRect.Top) Then SelectorTop = ListRect.Top
            ' The thumb is kept inside the track so its bottom never passes the list bottom.
            If SelectorTop + hSelector > ListRect.Bottom Then SelectorTop = ListRect.Bottom - hSelector
            Using SelectorPen As New Pen(Color.Black, 4.0F / DimScale), TrackPen As New Pen(ColAltRow, 2.0F / DimScale)
                g.DrawLine(SelectorPen, m_Position.Width - (2.0F / DimScale), SelectorTop, m_Position.Width - (2.0F / DimScale), SelectorTop + hSelector)
                g.DrawLine(TrackPen, m_Position.Width - (4.0F / DimScale), ListRect.Top, m_Position.Width - (4.0F / DimScale), ListRect.Bottom)
            End Using
        End If

        ' The title bar is drawn only for a non-empty title. It covers rows that spill above the
        ' tabs.
        If Title <> String.Empty Then
            Using BarBrush As New SolidBrush(ColTop)
                g.FillRectangle(BarBrush, 0, 0, m_Position.Width, 40.0F / DimScale)
            End Using
            Utility.WriteShadowText(g, Title.ToUpper, FntRow, ColFntBottom, ColFntBottomShadow, New Rectangle(0, 0, m_Position.Width, 40.0F / DimScale), 0, 2, True)
        End If

        ' Each tab shows its pushed picture only while its own list is shown.
        If TypeList = "Files" Then
            g.DrawImage(TopBarPushed, rectFiles.Left, rectFiles.Top, New Rectangle(0, 0, TopBarPushed.Width, TopBarPushed.Height), GraphicsUnit.Pixel)
        Else
            g.DrawImage(TopBar, rectFiles.Left, rectFiles.Top, New Rectangle(0, 0, TopBar.Width, TopBar.Height), GraphicsUnit.Pixel)
        End If
        If TypeList = "Contacts" Then
            g.DrawImage(TopBarPushed, rectContacts.Left, rectContacts.Top, New Rectangle(0, 0, TopBarPushed.Width, TopBarPushed.Height), GraphicsUnit.Pixel)
        Else
            g.DrawImage(TopBar, rectContacts.Left, rectContacts.Top, New Rectangle(0, 0, TopBar.Width, TopBar.Height), GraphicsUnit.Pixel)
        End If
        If TypeList = "Favorites" Then
            g.DrawImage(TopBarPushed, rectFavorites.Left, rectFavorites.Top, New Rectangle(0, 0, TopBarPushed.Width, TopBarPushed.Height), GraphicsUnit.Pixel)
        Else
            g.DrawImage(TopBar, rectFavorites.Left, rectFavorites.Top, New Rectangle(0, 0, TopBar.Width, TopBar.Height), GraphicsUnit.Pixel)
        End If
        If TypeList = "Added" Then
            g.DrawImage(TopBarPushed, rectAdded.Left, rectAdded.Top, New Rectangle(0, 0, TopBarPushed.Width, TopBarPushed.Height), GraphicsUnit.Pixel)
        Else
            g.DrawImage(TopBar, rectAdded.Left, rectAdded.Top, New Rectangle(0, 0, TopBar.Width, TopBar.Height), GraphicsUnit.Pixel)
        End If

        ' The current tab's label is bold, and a tab whose active flag is off is grey.
        Utility.WriteShadowText(g, "Files", IIf(TypeList = "Files", FntRowBold, FntRow), IIf(FilesActive, ColFntTop, ColFntTopDisabled), ColFntTopShadow, rectFiles, 0, 2.0F / DimScale, True)
        Utility.WriteShadowText(g, "Contacts", IIf(TypeList = "Contacts", FntRowBold, FntRow), IIf(ContactsActive, ColFntTop, ColFntTopDisabled), ColFntTopShadow, rectContacts, 0, 2.0F / DimScale, True)
        Utility.WriteShadowText(g, "Favorites", IIf(TypeList = "Favorites", FntRowBold, FntRow), IIf(FavoritesActive, ColFntTop, ColFntTopDisabled), ColFntTopShadow, rectFavorites, 0, 2.0F / DimScale, True)
        ' The selection tab has a label, such as "Sel.(3)", only when multiple selection is on and
        ' something is selected. MouseUp uses the same condition to accept taps on it.
        If MultipleSelection And AddedRows.Count > 0 Then
            Utility.WriteShadowText(g, "Sel.(" & AddedRows.Count & ")", IIf(TypeList = "Added", FntRowBold, FntRow), ColFntTop, ColFntTopShadow, rectAdded, 0, 2.0F / DimScale, True)
        End If

        ' The bottom bar fills everything under the list, which hides the part of the last visible
        ' row that spills below it.
        Using BarBrush As New SolidBrush(ColBottom)
            g.FillRectangle(BarBrush, 0, ListRect.Bottom, m_Position.Width, m_Position.Height - ListRect.Bottom)
        End Using

        If TypeList = "Files" Or TypeList = "Favorites" Then
            Dim pathshow As String = PathFiles
            ' Paths over 36 characters keep their last 33 after "...", so the bar text stays at 36
            ' characters.
            If pathshow.Length > 36 Then pathshow = "..." & PathFiles.Substring(PathFiles.Length - 33, 33)
            Utility.WriteShadowText(g, pathshow, FntRow, ColFntBottom, ColFntBottomShadow, PathFilesRect.X, PathFilesRect.Y, 0, 2.0F / DimScale)
        End If
    End Sub
    Public Sub DrawBmp()
        If Not m_ScrollListBmp Is Nothing Then
            m_ScrollListBmp.Dispose()
            m_ScrollListBmp = Nothing
        End If
        ' The bitmap always takes the current Position size, so a size change shows on the next
        ' Tick.
        m_ScrollListBmp = New Bitmap(m_Position.Width, m_Position.Height)
        Using g As Graphics = Graphics.FromImage(m_ScrollListBmp)
            Draw(g)
        End Using
    End Sub
    ''' <summary>
    ''' A failure on one file ends the whole loop. Later rows keep no icon, and Draw then uses the
    ''' built-in pictures for them.
    ''' </summary>
    Private Sub LoadIcon()
        Try
            For Each curFile As MyFile In ListRows.Values
                curFile.Icon = Utility.FileToBMP(curFile.FullPath, True, RowSize.Height, RowSize.Height, Nothing, False)
            Next
        Catch ex As Exception
        End Try
    End Sub
    Private RowSize, IconSize As Size
    Private FntRow, FntRowBold As Font
    Private TypeList As String
    Private PathFiles As String
    ''' <summary>
    ''' Depending on TypeList, the values are MyFile objects, MyContact objects or plain rectangles.
    ''' Draw and MouseUp cast by TypeList, so the two must always change together in CreateList.
    ''' </summary>
    Private ListRows As SortedList(Of String, Object)
    Private ListRect As Rectangle
    Public FilesActive, ContactsActive, FavoritesActive, MultipleSelection As Boolean
    ''' <summary>
    ''' PosYList is where the list top is drawn now and DestYList is where it is heading. Both equal
    ''' ListRect.Top when unscrolled and go lower as the list scrolls up.
    ''' </summary>
    Private PosYList, DestYList As Integer
    Private LastRect As Rectangle
    ''' <summary>
    ''' Semicolon-separated lowercase extensions with dots; empty shows every file.
    ''' </summary>
    Public ShowExts As String
    Public ColBack, ColRow, ColAltRow, ColSelRow, ColFntTop, ColFntTopDisabled, ColFntTopShadow, ColFntBottom, ColFntBottomShadow, ColTop, ColBottom As Color
    Private PathFilesRect As Rectangle
    Private btnCancel As Bitmap
    Private bmpUp, bmpDir, bmpUnk, bmpExe, bmpHtm, bmpImm, bmpLib, bmpMov, bmpSnd, bmpTxt, bmpZip As Bitmap

    Public NumRowsScreen As Integer
    Private TopBar, TopBarPushed As Bitmap
    Public Title As String
    Private rectFiles, rectContacts, rectFavorites, rectAdded As Rectangle

    Public Sub Tick()
        ' After release, MouseIni is empty and the stored flick speed keeps scrolling. Each tick
        ' adds a fifth of it to DestYList and moves it 5 toward zero: a flick of 40 adds 8, 7, 6,
        ' 5, 4, 3, 2 and 1, 36 in all.
        If MouseIni.IsEmpty AndAlso MouseMovedPosY <> 0 Then
            DestYList += MouseMovedPosY / 5
            If MouseMovedPosY > 0 Then
                If MouseMovedPosY - 5 < 0 Then
                    MouseMovedPosY = 0
                Else
                    MouseMovedPosY -= 5
                End If
            Else
                If MouseMovedPosY + 5 > 0 Then
                    MouseMovedPosY = 0
                Else
                    MouseMovedPosY += 5
                End If
            End If
        End If
        ' The lowest allowed target lines the last row's bottom up with the list bottom. With list
        ' top 100, bottom 500 and last row bottom 900, that is -300.
        If DestYList < ListRect.Top + ListRect.Bottom - LastRect.Bottom Then DestYList = ListRect.Top + ListRect.Bottom - LastRect.Bottom
        ' This check runs second, so a list shorter than the view, whose lowest target lies above
        ' the top, is pinned to the top.
        If DestYList > ListRect.Top Then DestYList = ListRect.Top

        ' The drawn position steps AnimationsSpeed per tick toward the target and snaps to it once
        ' it is within one step.
        If Math.Abs(Math.Abs(PosYList) - Math.Abs(DestYList)) < AnimationsSpeed Then
            PosYList = DestYList
        Else
            If PosYList > DestYList Then
                PosYList = PosYList - AnimationsSpeed
            Else
                PosYList = PosYList + AnimationsSpeed
            End If
        End If

        ' Every tick redraws the bitmap, even when nothing moved.
        DrawBmp()
    End Sub
    Private MouseIni, MousePrec As Point
    Private MouseMoved As Boolean
    Private MouseMovedPosY As Single
    Public Sub MouseDown(ByVal MousePos As Point)
        ' Both anchors start at the press point, so a release without movement finds no distance
        ' and counts as a tap.
        MouseIni = MousePos
        MousePrec = MousePos
    End Sub
    Public Sub MouseMove(ByVal MousePos As Point)
        If PosYList > ListRect.Bottom Or PosYList < 0 - LastRect.Bottom Then Exit Sub
        Dim dist As Integer = MousePos.Y - MouseIni.Y
        ' Moves under 10 scaled units from the anchor are ignored, so a slightly shaky tap stays a
        ' tap.
        If Math.Abs(dist) < 10.0F / DimScale Then Exit Sub
        PosYList += dist
        ' The target follows the finger so Tick does not animate the list back. The anchor moves
        ' to the new point, and MousePrec keeps the last one for the flick check in MouseUp.
        DestYList = PosYList
        MousePrec = MouseIni
        MouseIni = MousePos
        MouseMoved = True
    End Sub
    Public Sub MouseUp(ByVal MousePos As Point)

        ' A small last step means a tap or a slow release, and it stops any flick.
        If Math.Abs(MousePrec.Y - MouseIni.Y) < (10.0F / DimScale) Then
            MouseMovedPosY = 0

            ' Only a press with no drag counts as a tap. Tabs are tested first, then the path bar,
            ' then the rows.
            If Not MouseMoved Then

                If FilesActive AndAlso rectFiles.Contains(MousePos) Then
                    If TypeList <> "Files" Then
                        CreateList("Files", "")
                        PosYList = ListRect.Top
                        DestYList = ListRect.Top
                    End If

                ElseIf ContactsActive AndAlso rectContacts.Contains(MousePos) Then
                    If TypeList <> "Contacts" Then
                        CreateList("Contacts", "")
                        PosYList = ListRect.Top
                        DestYList = ListRect.Top
                    End If

                ElseIf FavoritesActive AndAlso rectFavorites.Contains(MousePos) Then
                    If TypeList <> "Favorites" Then
                        CreateList("Favorites", "")
                        PosYList = ListRect.Top
                        DestYList = ListRect.Top
                    End If

                ElseIf MultipleSelection And AddedRows.Count > 0 AndAlso rectAdded.Contains(MousePos) Then
                    If TypeList <> "Added" Then
                        CreateList("Added", "")
                        PosYList = ListRect.Top
                        DestYList = ListRect.Top
                    End If

                ElseIf (TypeList = "Files" Or TypeList = "Favorites") AndAlso PathFilesRect.Contains(MousePos) Then
                    ' The path bar goes up one folder. If getting the parent fails, the current
                    ' path stays, and the list is rebuilt either way.
                    Dim newPath As String = PathFiles
                    On Error Resume Next
                    newPath = Utility.GetParentDir(PathFiles)
                    On Error GoTo 0
                    CreateList(TypeList, newPath)
                    PosYList = ListRect.Top
                    DestYList = ListRect.Top

                ElseIf ListRect.Contains(MousePos) Then
                    Select Case TypeList
                        Case "Files", "Favorites"
                            For Each curFile As MyFile In ListRows.Values
                                Dim rowRect As Rectangle = curFile.Rect
                                rowRect.Offset(0, PosYList - ListRect.Top)
                                If rowRect.Contains(MousePos) Then
                                    Select Case curFile.Type
                                        ' The up row and folder rows open their path in the same
                                        ' tab. A file row toggles its selection, and without
                                        ' multiple selection it first drops every other selection.
                                        Case 0, 1
                                            CreateList(TypeList, curFile.FullPath)
                                            PosYList = ListRect.Top
                                            DestYList = ListRect.Top
                                        Case 2
                                            If Not AddedRows.Contains("File: " & curFile.FullPath) Then
                                                If Not MultipleSelection Then AddedRows.Clear()
                                                AddedRows.Add("File: " & curFile.FullPath)
                                            Else
                                                AddedRows.Remove("File: " & curFile.FullPath)
                                            End If
                                    End Select
                                    Exit For
                                End If
                            Next

                        Case "Contacts"
                            For Each curContact As MyContact In ListRows.Values
                                Dim rowRect As Rectangle = curContact.Rect
                                rowRect.Offset(0, PosYList - ListRect.Top)
                                If rowRect.Contains(MousePos) Then
                                    ' Contacts toggle like files, keyed by name and number.
                                    If Not AddedRows.Contains("Contact: " & curContact.Name & "|" & curContact.Number) Then
                                        If Not MultipleSelection Then AddedRows.Clear()
                                        AddedRows.Add("Contact: " & curContact.Name & "|" & curContact.Number)
                                    Else
                                        AddedRows.Remove("Contact: " & curContact.Name & "|" & curContact.Number)
                                    End If
                                    Exit For
                                End If
                            Next

                        Case "Added"
                            For i As Integer = 0 To ListRows.Count - 1
                                Dim rowRect As Rectangle = ListRows.Values(i)
                                rowRect.Offset(0, PosYList - ListRect.Top)
                                If rowRect.Contains(MousePos) Then
                                    Dim txtComplete As String = ListRows.Keys(i)
                                    Dim ind As Integer = txtComplete.IndexOf("-")
                                    If ind >= 0 Then
                                        ind += 1
                                        ' The tap removes the selected entry that the key carries
                                        ' after its first "-".
                                        AddedRows.Remove(txtComplete.Substring(ind, txtComplete.Length - ind).Trim)
                                    End If
                                    ' When the last selection is gone, the empty type makes
                                    ' CreateList choose the first active tab.
                                    If AddedRows.Count = 0 Then TypeList = ""
                                    CreateList(TypeList, "")
                                    PosYList = ListRect.Top
                                    DestYList = ListRect.Top
                                    Exit For
                                End If
                            Next
                    End Select
                End If
            End If
        Else
            ' A fast release adds the last step to the flick speed when it goes the same way, and
            ' replaces it when the direction changes.
            Dim dist As Integer = MousePos.Y - MousePrec.Y
            If (MouseMovedPosY > 0 And dist > 0) Or (MouseMovedPosY < 0 And dist < 0) Then
                MouseMovedPosY += dist
            Else
                MouseMovedPosY = dist
            End If

        End If

        ' Clearing the anchors makes MouseIni empty, which lets Tick start applying the flick
        ' speed.
        MousePrec = Nothing
        MouseIni = Nothing
        MouseMoved = False

    End Sub
End Class
