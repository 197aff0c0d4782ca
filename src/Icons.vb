' Shows the icons from Config.SettingsOps as horizontally swipeable pages, composed into IconsBmp,
' with a pop-up menu that switches between launching, adding, renaming, customizing, moving and
' deleting icons. InitializeIcons lays the icons out and prerenders one bitmap per page, storing
' each icon's page-local rectangle in its Position. It must run again whenever the icon list, the
' ShowNameIcons setting or an edit-mode flag changes. MouseDown, MouseMove, MouseUp and MouseClick
' update PagePos, the drag state and the mode flags, while Tick eases PagePos back to zero and
' calls DrawBmp, which renders the frame through Draw. Hit tests compare points with page-local
' rectangles, so they only scan the active page's icons, and MouseClick acts only when that page
' is at rest.
Partial Public Class Icons

    ''' <summary>
    ''' Only Width and Height feed the layout and the bitmap sizes; SetPosition changes the Location
    ''' alone.
    ''' </summary>
    Private m_Position As Rectangle
    Private m_DestPosition As Rectangle
    ''' <summary>
    ''' Frame rendered by DrawBmp. It is disposed and replaced on every redraw, so no holder may
    ''' keep it past the next DrawBmp.
    ''' </summary>
    Private m_IconsBmp As Bitmap

    Public Property Position As Rectangle
        Get
            Return m_Position
        End Get
        Set(ByVal value As Rectangle)
            m_Position = value
        End Set
    End Property

    Public Property DestPosition As Rectangle
        Get
            Return m_DestPosition
        End Get
        Set(ByVal value As Rectangle)
            m_DestPosition = value
        End Set
    End Property

    Public Property IconsBmp As Bitmap
        Get
            Return m_IconsBmp
        End Get
        Set(ByVal value As Bitmap)
            m_IconsBmp = value
        End Set
    End Property

    ''' <summary>
    ''' One prerendered bitmap per page, at index PageActive - 1; InitializeIcons disposes and
    ''' rebuilds them all.
    ''' </summary>
    Private CollPages As List(Of Bitmap)
    ''' <summary>
    ''' 1-based, kept within 1..NumPages by InitializeIcons and the page-turning code.
    ''' </summary>
    Private PageActive As Integer
    ''' <summary>
    ''' Horizontal offset of the active page during a swipe or slide. A positive value exposes the
    ''' previous page on the left, a negative one the next page on the right, and Tick eases it back
    ''' to 0.
    ''' </summary>
    Private PagePos As Point
    Private IconSize As Size
    Private IconSpaceBySide As Size
    Private NumIconsXPage As Integer
    Private NumPages As Integer
    ''' <summary>
    ''' Index into Config.SettingsOps.Icons of the last tapped icon, or -1 when the tap hit none.
    ''' </summary>
    Public IconClicked As Integer
    Private SelBmp As Bitmap
    Private PageOn, PageOff As Bitmap
    Private FntIcon As Font
    ''' <summary>
    ''' Last finger point during a swipe, reset by MouseUp; while it is empty, Tick animates
    ''' PagePos.
    ''' </summary>
    Private MouseIni As Point
    Public NoIconsLettAct As Integer
    Private BackIconsText As Bitmap
    Public ShowMenu As Boolean
    Private BackMenu As Bitmap
    Private RectBackMenu As Rectangle
    Public AddActive As Boolean
    Public RenActive As Boolean
    Public CustActive As Boolean
    Public DelActive As Boolean
    Public MoveActive As Boolean
    ''' <summary>
    ''' Drag state of move mode: the finger point, the dragged icon and the icon under it, cleared
    ''' to empty and -1 when there is no drag.
    ''' </summary>
    Private MovePoint As Point
    Private MoveIcon As Integer
    Private MoveOverIcon As Integer
    Private RenIcon As Bitmap
    Private CustIcon As Bitmap
    Private DelIcon As Bitmap
    Private DefaultIcon As Bitmap
    Private DefaultContact As Bitmap

    ''' <summary>
    ''' Loads the graphics and the -1 sentinels before InitializeIcons runs, because the layout
    ''' needs IconSize, FntIcon and the mark bitmaps already set.
    ''' </summary>
    Public Sub New(ByVal Pos As Rectangle)
        Position = Pos
        DestPosition = Pos
        IconSize = New Size(Config.SettingsOps.GetSetting("IconWidth") / Config.DimScale, Config.SettingsOps.GetSetting("IconHeight") / Config.DimScale)
        FntIcon = New Font(CStr(Config.SettingsOps.GetSetting("FontName")), 7, FontStyle.Regular)
        SelBmp = Config.LoadGfx("Sel.png")
        PageOn = Config.LoadGfx("PageOn.png")
        PageOff = Config.LoadGfx("PageOff.png")
        BackIconsText = Config.LoadGfx("BackIconsText.png")
        BackMenu = Config.LoadGfx("BackMenu.png")
        ' The menu strip spans the full width, is 380/DimScale high, and sits directly on top of
        ' MenuRect1.
        RectBackMenu = New Rectangle(0, Config.MenuRect1.Top - 380 / Config.DimScale, Pos.Width, 380 / Config.DimScale)
        RenIcon = Config.LoadGfx("RenIcon.png")
        CustIcon = Config.LoadGfx("CustIcon.png")
        DelIcon = Config.LoadGfx("DelIcon.png")
        DefaultIcon = Config.LoadGfx("DefaultIcon.png")
        DefaultContact = Config.LoadGfx("DefaultContact.png")
        IconClicked = -1
        MoveIcon = -1
        MoveOverIcon = -1
        PageActive = 1
        InitializeIcons(False)
    End Sub

    ''' <summary>
    ''' Set on the backing field because the Rectangle property returns a copy, whose Location can't
    ''' be assigned through it.
    ''' </summary>
    Public Sub SetPosition(ByVal Pos As Point)
        m_Position.Location = Pos
    End Sub

    Public Sub SetDestination(ByVal Pos As Point)
        m_DestPosition.Location = Pos
    End Sub

    ''' <summary>
    ''' Lays the icons out in pages of as many cells as fit above the page dots and the soft keys,
    ''' and draws one bitmap a page. ShowLastPage (after icons were added) shows the last page.
    ''' </summary>
    Public Sub InitializeIcons(ByVal ShowLastPage As Boolean)
        Dim ShowNames As Boolean = CBool(Config.SettingsOps.GetSetting("ShowNameIcons"))
        ' Each column needs an icon plus 24/DimScale of gap, for example width 480, icon 96 and
        ' DimScale 1 give 480 \ 120 = 4 columns; at least one column survives a narrow width.
        Dim NumCols As Integer = Math.Max(1, Position.Width \ (IconSize.Width + CInt(24 / Config.DimScale)))
        ' The leftover cell width is split evenly on both sides: (480 \ 4 - 96) \ 2 = 12 pixels
        ' each.
        IconSpaceBySide = New Size((Position.Width \ NumCols - IconSize.Width) \ 2, 10 / Config.DimScale)
        Dim CellSize As New Size(IconSize.Width + IconSpaceBySide.Width * 2, IconSize.Height + IconSpaceBySide.Height * 2)
        ' Two lines for the names.
        If ShowNames Then CellSize.Height += FntIcon.Height * 2
        ' Rows fit in the area above MenuRect1, less a 40/DimScale strip for the page dots; with
        ' MenuRect1.Top 640 and cells 116 high, 600 \ 116 = 5 rows, so 20 icons a page.
        NumIconsXPage = Math.Max(1, NumCols * ((Config.MenuRect1.Top - CInt(40 / Config.DimScale)) \ CellSize.Height))
        ' Ceiling division with at least one page: 21 icons at 20 a page give (21 + 19) \ 20 = 2
        ' pages, and 0 icons still give 1.
        NumPages = Math.Max(1, (Config.SettingsOps.Icons.Count + NumIconsXPage - 1) \ NumIconsXPage)
        ' Clamps PageActive after deletions shrink the page count; ShowLastPage jumps to the end,
        ' where new icons land.
        If ShowLastPage Or PageActive > NumPages Then PageActive = NumPages
        If PageActive < 1 Then PageActive = 1

        ' The old page bitmaps are disposed before the list is replaced.
        If CollPages IsNot Nothing Then
            For Each bmp As Bitmap In CollPages
                bmp.Dispose()
            Next
        End If
        CollPages = New List(Of Bitmap)
        For i As Integer = 1 To NumPages
            CollPages.Add(New Bitmap(Position.Width, Position.Height))
        Next

        Dim StrFormCenter As New StringFormat
        StrFormCenter.Alignment = StringAlignment.Center
        For i As Integer = 0 To Config.SettingsOps.Icons.Count - 1
            Dim curIcon As MyIcon = Config.SettingsOps.Icons.Item(i)
            ' Icon 20 at 20 a page lands on page index 1, cell 0. Positions are page-local, so
            ' each page starts its grid at the top left.
            Dim Cell As Integer = i Mod NumIconsXPage
            curIcon.Position = New Rectangle((Cell Mod NumCols) * CellSize.Width + IconSpaceBySide.Width, _
                                             (Cell \ NumCols) * CellSize.Height + IconSpaceBySide.Height, IconSize.Width, IconSize.Height)
            Using g As Graphics = Graphics.FromImage(CollPages(i \ NumIconsXPage))
                Dim Img As Bitmap = IconImage(curIcon)
                ' The top-left pixel's colour is passed as the key colour before each draw,
                ' because the same Config.ia object is reused for every image.
                Config.ia.SetColorKey(Img.GetPixel(0, 0), Img.GetPixel(0, 0))
                g.DrawImage(Img, curIcon.Position, 0, 0, Img.Width, Img.Height, GraphicsUnit.Pixel, Config.ia)
                If ShowNames Then
                    ' Names are wrapped to the icon's width and centred under its bottom edge, in
                    ' the extra two text lines added to the cell height.
                    Utility.TextWrap(g, curIcon.Name, FntIcon, New SolidBrush(Color.White), StrFormCenter, _
                        New Point(curIcon.Position.X + IconSize.Width \ 2, curIcon.Position.Bottom), IconSize.Width)
                End If
                ' The mark of the edit mode on the icon's corner.
                Dim Mark As Bitmap = Nothing
                If RenActive Then
                    Mark = RenIcon
                ElseIf CustActive Then
                    Mark = CustIcon
                ElseIf DelActive Then
                    Mark = DelIcon
                End If
                ' The mark is drawn at the icon's top-left corner, sized by DimScale. Rename takes
                ' precedence over customize, and customize over delete.
                If Mark IsNot Nothing Then
                    Config.ia.SetColorKey(Mark.GetPixel(0, 0), Mark.GetPixel(0, 0))
                    g.DrawImage(Mark, New Rectangle(curIcon.Position.Location, New Size(Mark.Width / Config.DimScale, Mark.Height / Config.DimScale)), _
                                0, 0, Mark.Width, Mark.Height, GraphicsUnit.Pixel, Config.ia)
                End If
            End Using
        Next
    End Sub

    ''' <summary>
    ''' The icon's own picture, else the default one of a contact ("Call:" link) or of a program.
    ''' </summary>
    Private Function IconImage(ByVal curIcon As MyIcon) As Bitmap
        ' The icon's own bitmap wins; otherwise a link starting with "call:", in any case, gets
        ' the contact picture.
        If curIcon.BitmapImage IsNot Nothing Then Return curIcon.BitmapImage
        If curIcon.Link.ToLower.StartsWith("call:") Then Return DefaultContact
        Return DefaultIcon
    End Function

    Public Sub Draw(ByVal g As Graphics)
        ' The background colour is stored in settings as a 32-bit ARGB integer.
        g.Clear(Color.FromArgb(CInt(Config.SettingsOps.GetSetting("BackColorIconsPage"))))

        If Config.SettingsOps.Icons.Count = 0 Then
            ' A light runs along the hint while there are no icons.
            Dim Hint As String = "Menu > Add to add icons"
            Dim HintSize As Size = g.MeasureString(Hint, FntIcon).ToSize
            Dim HintRect As New Rectangle(0, (Position.Height - BackIconsText.Height / Config.DimScale) / 2, Position.Width, BackIconsText.Height / Config.DimScale)
            g.DrawImage(BackIconsText, HintRect)
            Utility.WriteTextLights(g, Hint, FntIcon, New Point((Position.Width - HintSize.Width) \ 2, HintRect.Top + (HintRect.Height - HintSize.Height) \ 2), NoIconsLettAct, 2)
        Else
            ' During a swipe or slide the neighbouring page shows beside the active one.
            g.DrawImage(CollPages(PageActive - 1), PagePos.X, 0)
            ' Neighbouring pages are drawn one page width away from the offset: with width 480 and
            ' PagePos.X 100, the active page is at 100 and the previous one at -380.
            If PagePos.X > 0 And PageActive > 1 Then g.DrawImage(CollPages(PageActive - 2), PagePos.X - Position.Width, 0)
            If PagePos.X < 0 And PageActive < NumPages Then g.DrawImage(CollPages(PageActive), PagePos.X + Position.Width, 0)
        End If

        ' Page dots, centred above the soft keys.
        Dim DotSize As New Size(PageOn.Width / Config.DimScale, PageOn.Height / Config.DimScale)
        ' Dots are spaced one dot width apart, so n dots span (2n - 1) widths. For three 10-pixel
        ' dots on 480 that is (480 - 50) \ 2 = 215, with dots at 215, 235 and 255.
        Dim DotsLeft As Integer = (Position.Width - (NumPages * 2 - 1) * DotSize.Width) \ 2
        For i As Integer = 1 To NumPages
            Dim Dot As Bitmap = PageOff
            If i = PageActive Then Dot = PageOn
            ' The dot's centre falls at MenuRect1.Top - 20/DimScale, the middle of the strip that
            ' InitializeIcons keeps free.
            g.DrawImage(Dot, New Rectangle(DotsLeft + (i - 1) * DotSize.Width * 2, Config.MenuRect1.Top - (40 / Config.DimScale + DotSize.Height) / 2, _
                                           DotSize.Width, DotSize.Height))
        Next

        ' The icon being moved follows the finger, over the icon it would be dropped on.
        If MoveActive And MoveIcon >= 0 And Not MovePoint.IsEmpty Then
            If MoveOverIcon >= 0 Then
                Dim SelRect As Rectangle = Config.SettingsOps.Icons.Item(MoveOverIcon).Position
                ' Inflating by the side spacing makes the highlight cover the target's whole cell
                ' width.
                SelRect.Inflate(IconSpaceBySide.Width, IconSpaceBySide.Height)
                Config.ia.SetColorKey(SelBmp.GetPixel(0, 0), SelBmp.GetPixel(0, 0))
                g.DrawImage(SelBmp, SelRect, 0, 0, SelBmp.Width, SelBmp.Height, GraphicsUnit.Pixel, Config.ia)
            End If
            Dim Img As Bitmap = IconImage(Config.SettingsOps.Icons.Item(MoveIcon))
            Config.ia.SetColorKey(Img.GetPixel(0, 0), Img.GetPixel(0, 0))
            ' The dragged icon is drawn centred on the finger, above the pages and dots.
            g.DrawImage(Img, New Rectangle(MovePoint.X - IconSize.Width \ 2, MovePoint.Y - IconSize.Height \ 2, IconSize.Width, IconSize.Height), _
                        0, 0, Img.Width, Img.Height, GraphicsUnit.Pixel, Config.ia)
        End If

        If ShowMenu Then
            ' The cells that MouseClick tests: the icons' entries on the left, the general ones on
            ' the right.
            Dim MenuEntries() As String = {"Add", "Rename", "Customize", "Move", "Delete", "", "Settings", "Donate", "About", "Exit"}
            ' Row tops in unscaled pixels, shared by both columns; entry i sits in row i Mod 5.
            Dim MenuEntriesTop() As Integer = {5, 85, 155, 230, 305}
            g.DrawImage(BackMenu, RectBackMenu)
            For i As Integer = 0 To MenuEntries.Length - 1
                ' The first five entries go in the left column at x 15, the rest at x 240. The
                ' empty entry leaves the right column's top cell blank, and these cells match the
                ' rectangles tested in MouseClick.
                Dim RectMenu As New Rectangle(IIf(i < 5, 15, 240) / Config.DimScale, MenuEntriesTop(i Mod 5) / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                RectMenu.Offset(RectBackMenu.Left, RectBackMenu.Top)
                Utility.WriteShadowText(g, MenuEntries(i), FntIcon, Color.White, Color.Black, RectMenu, 0, CInt(2 / Config.DimScale), True)
            Next
        End If
    End Sub

    Public Sub DrawBmp()

        'Images are dispose later!
        If IconsBmp IsNot Nothing Then
            ' The previous frame is released here, so repeated Ticks do not accumulate bitmaps.
            IconsBmp.Dispose()
            IconsBmp = Nothing
        End If

        IconsBmp = New Bitmap(Position.Width, Position.Height)

        Using g As Graphics = Graphics.FromImage(IconsBmp)
            Draw(g)
        End Using

    End Sub

    Public Sub Tick()
        ' PagePos eases back when no finger is swiping, and also during an icon drag, so the page
        ' flips started in MouseMove can slide in while the finger stays down.
        If MouseIni.IsEmpty Or Not MovePoint.IsEmpty Then
            'Animations
            If PagePos.X > 0 Then
                ' PagePos moves toward 0 by AnimationsSpeed each tick and snaps to 0 once within
                ' one step: with speed 20, -50 goes to -30, then -10, then 0.
                If Math.Abs(PagePos.X) > Config.AnimationsSpeed Then
                    PagePos.X = PagePos.X - Config.AnimationsSpeed
                Else
                    PagePos.X = 0
                End If
            ElseIf PagePos.X < 0 Then
                If Math.Abs(PagePos.X) > Config.AnimationsSpeed Then
                    PagePos.X = PagePos.X + Config.AnimationsSpeed
                Else
                    PagePos.X = 0
                End If
            End If
        End If

        ' The frame is redrawn every tick, even when nothing moved.
        DrawBmp()

    End Sub

    Public Sub MouseClick(ByVal PosMouse As Point)

        ' Taps are ignored while a page is sliding, because the icon rectangles are only valid
        ' with the active page at offset 0.
        If PagePos.X = 0 Then

            If ShowMenu Then
                ' A tap outside the menu closes it. A tap inside that hits no entry, such as the
                ' blank cell, leaves it open.
                If Not RectBackMenu.Contains(PosMouse) Then
                    ShowMenu = False
                    Config.MenuPushed2 = False
                Else
                    ' Each entry rectangle repeats the geometry that Draw uses for the same cell,
                    ' offset by the menu strip's position.
                    Dim RectAdd As New Rectangle(15 / Config.DimScale, 5 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectAdd.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectAdd.Contains(PosMouse) Then
                        AddActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        InitializeIcons(False)
                        Return
                    End If

                    Dim RectRename As New Rectangle(15 / Config.DimScale, 85 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectRename.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    ' The icon-editing entries other than Add do nothing while there are no icons.
                    If Config.SettingsOps.Icons.Count > 0 And RectRename.Contains(PosMouse) Then
                        RenActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        InitializeIcons(False)
                        Return
                    End If

                    Dim RectCustomize As New Rectangle(15 / Config.DimScale, 155 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectCustomize.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If Config.SettingsOps.Icons.Count > 0 And RectCustomize.Contains(PosMouse) Then
                        CustActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        InitializeIcons(False)
                        Return
                    End If

                    Dim RectMove As New Rectangle(15 / Config.DimScale, 230 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMove.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    ' Move mode gets no InitializeIcons call because it draws no mark on the
                    ' icons.
                    If Config.SettingsOps.Icons.Count > 0 And RectMove.Contains(PosMouse) Then
                        MoveActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If

                    Dim RectDelete As New Rectangle(15 / Config.DimScale, 305 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectDelete.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If Config.SettingsOps.Icons.Count > 0 And RectDelete.Contains(PosMouse) Then
                        DelActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        InitializeIcons(False)
                        Return
                    End If

                    Dim RectSettings As New Rectangle(240 / Config.DimScale, 85 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectSettings.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectSettings.Contains(PosMouse) Then
                        Utility.OpenSettings()
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If

                    Dim RectDonate As New Rectangle(240 / Config.DimScale, 155 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectDonate.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectDonate.Contains(PosMouse) Then
                        Utility.Donate()
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If

                    Dim RectAbout As New Rectangle(240 / Config.DimScale, 230 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectAbout.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectAbout.Contains(PosMouse) Then
                        Utility.ShowAbout()
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If

                    Dim RectExit As New Rectangle(240 / Config.DimScale, 305 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectExit.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectExit.Contains(PosMouse) Then
                        iFonz.Close()
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If
                End If
            Else

                ' Only the active page's indices are scanned: page 2 with 20 a page and 25 icons
                ' checks 20 to 24.
                Dim NumIconsV As Integer = PageActive * NumIconsXPage
                If NumIconsV > Config.SettingsOps.Icons.Count Then NumIconsV = Config.SettingsOps.Icons.Count

                If NumIconsV > 0 Then
                    IconClicked = -1
                    For i = (PageActive - 1) * NumIconsXPage To NumIconsV - 1
                        If Config.SettingsOps.Icons.Item(i).Position.Contains(PosMouse.X, PosMouse.Y) Then
                            IconClicked = i
                            Exit For
                        End If
                    Next
                    If IconClicked >= 0 AndAlso RenActive Then
                        Dim OldName As String = Config.SettingsOps.Icons.Item(IconClicked).Name
                        Dim NewName As String = InputBox("Change name: ", "Rename icon", OldName)
                        ' An empty result or an unchanged name leaves the icon as it is; otherwise
                        ' the name is saved and the pages are redrawn.
                        If NewName <> String.Empty And NewName <> OldName Then
                            Config.SettingsOps.Icons.Item(IconClicked).Name = NewName
                            Config.SettingsOps.Save()
                            InitializeIcons(False)
                        End If
                    ElseIf IconClicked >= 0 AndAlso CustActive Then

                    ElseIf MoveActive AndAlso MoveIcon >= 0 Then

                        ' The tap that ends a drag selects the drop target. Dropping on another
                        ' icon on the now-active page calls MoveIcon with the target index, then
                        ' the dragged one.
                        If IconClicked >= 0 AndAlso MoveIcon <> IconClicked Then
                            Config.SettingsOps.MoveIcon(IconClicked, MoveIcon)
                            Config.SettingsOps.Save()
                            InitializeIcons(False)
                        End If

                        ' The drag state is cleared whether or not the drop hit a different icon.
                        IconClicked = -1
                        MoveIcon = -1
                        MoveOverIcon = -1
                        MovePoint = Nothing

                    ElseIf IconClicked >= 0 AndAlso DelActive Then

                        'Borrado
                        If Config.SettingsOps.Icons.Item(IconClicked).BitmapImage IsNot Nothing Then
                            ' The icon's bitmap is disposed before the entry is removed, then the
                            ' list is saved and relaid out. The layout clamps PageActive when the
                            ' last page empties.
                            Config.SettingsOps.Icons.Item(IconClicked).BitmapImage.Dispose()
                            Config.SettingsOps.Icons.Item(IconClicked).BitmapImage = Nothing
                        End If
                        Config.SettingsOps.RemoveIcon(IconClicked)
                        Config.SettingsOps.Save()
                        InitializeIcons(False)
                        If PageActive > CollPages.Count Then PageActive = CollPages.Count

                    ElseIf IconClicked >= 0 Then
                        ' Before the program is started, the link is lowercased and each
                        ' apostrophe in the stored arguments becomes a double quote.
                        Utility.StartProgram(Config.SettingsOps.Icons.Item(IconClicked).Link.ToLower, Config.SettingsOps.Icons.Item(IconClicked).LinkArgs.Replace("'", Chr(34)))
                    End If
                End If
            End If
        End If

    End Sub

    Public Sub MouseDown(ByVal MousePos As Point)

        ' Each press starts a fresh gesture: it records the swipe origin and clears any earlier
        ' drag.
        MouseIni = MousePos
        MoveIcon = -1
        MoveOverIcon = -1
        MovePoint = Nothing

        If MoveActive Then

            Dim NumIconsV As Integer = PageActive * NumIconsXPage
            If NumIconsV > Config.SettingsOps.Icons.Count Then NumIconsV = Config.SettingsOps.Icons.Count

            ' In move mode, a press on an icon of the active page starts dragging it. A press
            ' elsewhere leaves MoveIcon at -1, so the press swipes instead.
            For i = (PageActive - 1) * NumIconsXPage To NumIconsV - 1
                If Config.SettingsOps.Icons.Item(i).Position.Contains(MousePos) Then
                    MoveIcon = i
                    MovePoint = MousePos
                    Exit For
                End If
            Next

        End If

    End Sub

    Public Sub MouseMove(ByVal MousePos As Point)

        If ShowMenu Then Return

        If MoveActive AndAlso MoveIcon >= 0 Then

            If PagePos.X = 0 Then
                ' Holding within 40/DimScale of an edge flips the page; with width 480 and
                ' DimScale 1, that means x > 440 or x < 40. A flip only starts while PagePos is 0,
                ' so each slide must finish before the next page turns.
                If MousePos.X > Position.Width - 40 / Config.DimScale Then
                    If PageActive <> NumPages Then
                        PageActive = PageActive + 1
                        ' PagePos is set to a full width, so the new page starts off-screen and
                        ' Tick slides it into place.
                        PagePos.X = Position.Width
                        If PageActive > NumPages Then PageActive = NumPages
                    End If
                ElseIf MousePos.X < 40 / Config.DimScale Then
                    If PageActive <> 1 Then
                        PageActive = PageActive - 1
                        PagePos.X = -Position.Width
                        If PageActive < 1 Then PageActive = 1
                    End If
                Else
                    ' Away from the edges, the icon under the finger becomes the drop highlight,
                    ' or none.
                    MoveOverIcon = -1
                    Dim NumIconsV As Integer = PageActive * NumIconsXPage
                    If NumIconsV > Config.SettingsOps.Icons.Count Then NumIconsV = Config.SettingsOps.Icons.Count
                    For i = (PageActive - 1) * NumIconsXPage To NumIconsV - 1
                        If Config.SettingsOps.Icons.Item(i).Position.Contains(MousePos) Then
                            MoveOverIcon = i
                            Exit For
                        End If
                    Next
                End If
            End If

            ' MovePoint is updated on every move, including during a flip, so the dragged icon
            ' keeps following the finger.
            MovePoint = MousePos

        ElseIf Math.Abs(PagePos.X) < Position.Width Then
            ' Without a drag, the page follows the finger by the distance since the last move, and
            ' stops once the offset reaches a full page width.
            PagePos.Offset(MousePos.X - MouseIni.X, 0)
            MouseIni = MousePos
        End If

    End Sub

    Public Sub MouseUp()

        ' Releasing past a third of the width turns the page: with width 480, an offset beyond 160
        ' either way.
        Dim CalcPos As Integer = Position.Width \ 3

        If PagePos.X < -CalcPos Then
            If PageActive <> NumPages Then
                ' Keeps the picture continuous: an offset of -200 becomes 280 on the next page, so
                ' the new page sits where it was and Tick slides it to 0. On the last or first
                ' page, the offset stays and Tick snaps it back.
                PagePos.X = Position.Width + PagePos.X
                PageActive = PageActive + 1
                If PageActive > NumPages Then PageActive = NumPages
            End If
        ElseIf PagePos.X > CalcPos Then
            If PageActive <> 1 Then
                PagePos.X = -(Position.Width - PagePos.X)
                PageActive = PageActive - 1
                If PageActive < 1 Then PageActive = 1
            End If
        End If
        ' Clearing the swipe origin lets Tick resume easing PagePos.
        MouseIni = Nothing

    End Sub

End Class
