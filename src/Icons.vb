Partial Public Class Icons

    Private m_Position As Rectangle
    Private m_DestPosition As Rectangle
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

    Private CollPages As List(Of Bitmap)
    Private PageActive As Integer
    Private PagePos As Point
    Private IconSize As Size
    Private IconSpaceBySide As Size
    Private NumIconsXPage As Integer
    Private NumPages As Integer
    Public IconClicked As Integer
    Private SelBmp As Bitmap
    Private PageOn, PageOff As Bitmap
    Private FntIcon As Font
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
    Private MovePoint As Point
    Private MoveIcon As Integer
    Private MoveOverIcon As Integer
    Private RenIcon As Bitmap
    Private CustIcon As Bitmap
    Private DelIcon As Bitmap
    Private DefaultIcon As Bitmap
    Private DefaultContact As Bitmap

    Public Sub DrawBmp()

        'Images are dispose later!
        If IconsBmp IsNot Nothing Then
            IconsBmp.Dispose()
            IconsBmp = Nothing
        End If

        IconsBmp = New Bitmap(Position.Width, Position.Height)

        Using g As Graphics = Graphics.FromImage(IconsBmp)
            Draw(g)
        End Using

    End Sub

    Public Sub Tick()
        ' Animate only when no finger is down (MouseIni is emptied in MouseUp) or while an icon is
        ' being dragged; otherwise the page follows the finger in MouseMove.
        If MouseIni.IsEmpty Or Not MovePoint.IsEmpty Then
            'Animations
            If PagePos.X > 0 Then
                ' Step PagePos.X toward 0 by AnimationsSpeed and snap to 0 within one step, so it
                ' never overshoots. With speed 20, X = 50 goes 30, 10, 0.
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

        ' Redraws every tick, so DrawBmp replaces and disposes the previous frame each time.
        DrawBmp()

    End Sub

    Public Sub MouseClick(ByVal PosMouse As Point)

        ' Taps are ignored while a page slide is still running.
        If PagePos.X = 0 Then

            If ShowMenu Then
                If Not RectBackMenu.Contains(PosMouse) Then
                    ShowMenu = False
                    Config.MenuPushed2 = False
                Else
                    ' Menu cells are given in unscaled units, divided by DimScale and made
                    ' relative to the menu background. "/" yields a Double, which converts to
                    ' Integer rounding half to even: with DimScale 2, 15 becomes 8 and 5 becomes
                    ' 2.
                    Dim RectMenu1 As New Rectangle(15 / Config.DimScale, 5 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu1.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectMenu1.Contains(PosMouse) Then
                        AddActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        InitializeIcons(False)
                        Return
                    End If

                    Dim RectMenu5 As New Rectangle(15 / Config.DimScale, 85 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu5.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    ' Rename, customise, move and delete need at least one icon.
                    If Config.SettingsOps.Icons.Count > 0 And RectMenu5.Contains(PosMouse) Then
                        RenActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        InitializeIcons(False)
                        Return
                    End If

                    Dim RectMenu2 As New Rectangle(15 / Config.DimScale, 155 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu2.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If Config.SettingsOps.Icons.Count > 0 And RectMenu2.Contains(PosMouse) Then
                        CustActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        InitializeIcons(False)
                        Return
                    End If

                    Dim RectMenu6 As New Rectangle(15 / Config.DimScale, 230 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu6.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If Config.SettingsOps.Icons.Count > 0 And RectMenu6.Contains(PosMouse) Then
                        ' Unlike the other modes, move does not call InitializeIcons here.
                        MoveActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If

                    Dim RectMenu3 As New Rectangle(15 / Config.DimScale, 305 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu3.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If Config.SettingsOps.Icons.Count > 0 And RectMenu3.Contains(PosMouse) Then
                        DelActive = True
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        InitializeIcons(False)
                        Return
                    End If

                    Dim RectMenu4 As New Rectangle(240 / Config.DimScale, 85 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu4.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectMenu4.Contains(PosMouse) Then
                        Utility.OpenSettings()
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If

                    Dim RectMenu8 As New Rectangle(240 / Config.DimScale, 155 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu8.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectMenu8.Contains(PosMouse) Then
                        Utility.Donate()
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If

                    Dim RectMenu7 As New Rectangle(240 / Config.DimScale, 230 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu7.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectMenu7.Contains(PosMouse) Then
                        Utility.ShowAbout()
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If

                    Dim RectMenu101 As New Rectangle(240 / Config.DimScale, 305 / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
                    RectMenu101.Offset(RectBackMenu.Left, RectBackMenu.Top)
                    If RectMenu101.Contains(PosMouse) Then
                        iFonz.Close()
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Return
                    End If
                End If
            Else

                ' Pages are 1-based. The active page holds indices (PageActive-1)*NumIconsXPage up
                ' to the smaller of PageActive*NumIconsXPage and the icon count, minus one. With
                ' 12 per page, page 2 and 20 icons, that is 12 to 19.
                Dim NumIconsV As Integer = PageActive * NumIconsXPage
                If NumIconsV > Config.SettingsOps.Icons.Count Then NumIconsV = Config.SettingsOps.Icons.Count

                If NumIconsV > 0 Then
                    For i = (PageActive - 1) * NumIconsXPage To NumIconsV - 1
                        If Config.SettingsOps.Icons.Item(i).Position.Contains(PosMouse.X, PosMouse.Y) Then
                            IconClicked = i
                            Exit For
                        End If
                    Next
                    If IconClicked >= 0 AndAlso RenActive Then
                        Dim OldName As String = Config.SettingsOps.Icons.Item(IconClicked).Name
                        Dim NewName As String = InputBox("Change name: ", "Rename icon", OldName)
                        ' An empty or unchanged name leaves the icon alone.
                        If NewName <> String.Empty And NewName <> OldName Then
                            Config.SettingsOps.Icons.Item(IconClicked).Name = NewName
                            Config.SettingsOps.Save()
                            InitializeIcons(False)
                        End If
                    ElseIf IconClicked >= 0 AndAlso CustActive Then

                    ElseIf MoveActive AndAlso MoveIcon >= 0 Then

                        ' Dropping on another icon reorders. Dropping on empty space or on itself
                        ' only ends the drag.
                        If IconClicked >= 0 AndAlso MoveIcon <> IconClicked Then
                            Config.SettingsOps.MoveIcon(IconClicked, MoveIcon)
                            Config.SettingsOps.Save()
                            InitializeIcons(False)
                        End If

                        IconClicked = -1
                        MoveIcon = -1
                        MoveOverIcon = -1
                        ' Nothing resets MovePoint to Point.Empty, which Tick and MouseDown treat
                        ' as no drag.
                        MovePoint = Nothing

                    ElseIf IconClicked >= 0 AndAlso DelActive Then

                        'Borrado
                        If Config.SettingsOps.Icons.Item(IconClicked).BitmapImage IsNot Nothing Then
                            ' Dispose the icon image before removing it, so its bitmap is
                            ' released.
                            Config.SettingsOps.Icons.Item(IconClicked).BitmapImage.Dispose()
                            Config.SettingsOps.Icons.Item(IconClicked).BitmapImage = Nothing
                        End If
                        Config.SettingsOps.RemoveIcon(IconClicked)
                        Config.SettingsOps.Save()
                        InitializeIcons(False)
                        ' Removing an icon can drop the last page, so keep PageActive within the
                        ' new page count.
                        If PageActive > CollPages.Count Then PageActive = CollPages.Count

                    ElseIf IconClicked >= 0 Then
                        ' Single quotes in the stored arguments become double quotes (Chr(34)).
                        Utility.StartProgram(Config.SettingsOps.Icons.Item(IconClicked).Link.ToLower, Config.SettingsOps.Icons.Item(IconClicked).LinkArgs.Replace("'", Chr(34)))
                    End If
                End If
            End If
        End If

    End Sub

    Public Sub MouseDown(ByVal MousePos As Point)

        MouseIni = MousePos
        ' Every press clears the previous drag state. A drag starts only in move mode, over an
        ' icon of the active page.
        MoveIcon = -1
        MoveOverIcon = -1
        MovePoint = Nothing

        If MoveActive Then

            Dim NumIconsV As Integer = PageActive * NumIconsXPage
            If NumIconsV > Config.SettingsOps.Icons.Count Then NumIconsV = Config.SettingsOps.Icons.Count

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
                ' Holding a dragged icon within 40 unscaled units of an edge flips the page.
                ' PagePos is set a full width away so Tick slides the new page in. PagePos.X = 0
                ' is checked first, so there is only one flip per slide.
                If MousePos.X > Position.Width - 40 / Config.DimScale Then
                    If PageActive <> NumPages Then
                        PageActive = PageActive + 1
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
                    ' Away from the edges, track which icon the dragged one is over.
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

            MovePoint = MousePos

        ElseIf Math.Abs(PagePos.X) < Position.Width Then
            PagePos.Offset(MousePos.X - MouseIni.X, 0)
            MouseIni = MousePos
        End If

    End Sub

    Public Sub MouseUp()

        ' A swipe must pass a third of the width to change page: 160 pixels on a 480-wide area.
        Dim CalcPos As Integer = Position.Width \ 3

        If PagePos.X < -CalcPos Then
            If PageActive <> NumPages Then
                ' Keep the visual offset while switching pages. With width 480 and a drag to -200,
                ' the new page starts at 280 and Tick slides it to 0. On the first or last page
                ' nothing changes and Tick springs it back.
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
        ' Clearing MouseIni lets Tick resume the slide animation.
        MouseIni = Nothing

    End Sub

End Class
