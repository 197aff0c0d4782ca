''' <summary>
''' The home page: an analog clock, six app buttons (one of them can carry today's date) and a menu
''' with the program's general entries.
''' </summary>
Public Class Home

    ''' <summary>
    ''' Position gives the page's size to DrawBmp and Draw; DestPosition starts equal to it, and
    ''' SetPosition and SetDestination change only the locations.
    ''' </summary>
    Private m_Position As Rectangle
    Private m_DestPosition As Rectangle
    Private m_HomeBmp As Bitmap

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

    ''' <summary>
    ''' DrawBmp replaces this bitmap and disposes the old one, so a reference kept from an earlier
    ''' call points at a disposed bitmap.
    ''' </summary>
    Public Property HomeBmp As Bitmap
        Get
            Return m_HomeBmp
        End Get
        Set(ByVal value As Bitmap)
            m_HomeBmp = value
        End Set
    End Property

    Public ShowMenu As Boolean
    Private BackImage As Bitmap
    ''' <summary>
    ''' Index i - 1 holds button i's picture; it stays Nothing when LoadGfx finds no file, and that
    ''' button then shows only its label.
    ''' </summary>
    Private BtnBmp(5) As Bitmap
    Private FntBtn As Font
    Private BackMenu As Bitmap
    Private RectBackMenu As Rectangle
    ' The entries of the menu, and their top in the right column of the icons page's menu.
    Private MenuEntries() As String = {"Settings", "Donate", "About", "Exit"}
    Private MenuEntriesTop() As Integer = {85, 155, 230, 305}

    Public Sub New(ByVal Pos As Rectangle)
        Position = Pos
        DestPosition = Pos
        FntBtn = New Font(CStr(Config.SettingsOps.GetSetting("FontName")), 7, FontStyle.Regular)
        BackImage = Config.LoadGfx(Config.SettingsOps.GetSetting("BackHomeImage"))
        For i As Integer = 1 To 6
            BtnBmp(i - 1) = Config.LoadGfx(Config.SettingsOps.GetSetting("HomeBtn" & i & "Imm"))
        Next
        BackMenu = Config.LoadGfx("BackMenu.png")
        ' The menu is 380 units high and ends at the top of MenuRect1, and it is worked out only
        ' here, so MenuRect1 and DimScale must be set before the page is made: with DimScale 2 it
        ' is 190 pixels high, its top at MenuRect1.Top - 190.
        RectBackMenu = New Rectangle(0, Config.MenuRect1.Top - 380 / Config.DimScale, Pos.Width, 380 / Config.DimScale)
    End Sub

    Public Sub SetPosition(ByVal Pos As Point)
        m_Position.Location = Pos
    End Sub

    Public Sub SetDestination(ByVal Pos As Point)
        m_DestPosition.Location = Pos
    End Sub

    ''' <summary>
    ''' Buttons 1 to 6 lie in two rows of three under the clock.
    ''' </summary>
    Private Function ButtonRect(ByVal NBtn As Integer) As Rectangle
        ' The column is (NBtn - 1) Mod 3 and the row (NBtn - 1) \ 3: with DimScale 2, button 5 is
        ' at column 1, row 1, so x = (32 + 160) / 2 = 96, y = (270 + 130) / 2 = 200, 48 pixels
        ' square.
        Return New Rectangle((32 + ((NBtn - 1) Mod 3) * 160) / Config.DimScale, (270 + ((NBtn - 1) \ 3) * 130) / Config.DimScale, _
                             96 / Config.DimScale, 96 / Config.DimScale)
    End Function

    Private Function MenuEntryRect(ByVal NEntry As Integer) As Rectangle
        ' An entry is 210 by 70 units in the menu's right half and is then moved by the menu's
        ' top-left corner: with DimScale 2, entry 2 is 105 by 35 pixels at 120, 115 from that
        ' corner.
        Dim RectMenu As New Rectangle(240 / Config.DimScale, MenuEntriesTop(NEntry) / Config.DimScale, 210 / Config.DimScale, 70 / Config.DimScale)
        RectMenu.Offset(RectBackMenu.Left, RectBackMenu.Top)
        Return RectMenu
    End Function

    ''' <summary>
    ''' A font size of the settings, whose decimal separator is a comma ("6,5") in any culture.
    ''' </summary>
    Private Function FontSize(ByVal Name As String) As Single
        ' "6,5" becomes "6.5" and parses as 6.5; a value already written with a point parses the
        ' same way.
        Return Single.Parse(CStr(Config.SettingsOps.GetSetting(Name)).Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Sub DrawBmp()
        If HomeBmp IsNot Nothing Then
            HomeBmp.Dispose()
            HomeBmp = Nothing
        End If

        HomeBmp = New Bitmap(Position.Width, Position.Height)

        Using g As Graphics = Graphics.FromImage(HomeBmp)
            Draw(g)
        End Using
    End Sub

    Private Sub Draw(ByVal g As Graphics)
        ' The colour setting holds a whole ARGB value as an integer; a background picture, when
        ' there is one, is stretched over the whole page.
        g.Clear(Color.FromArgb(CInt(Config.SettingsOps.GetSetting("BackHomeColor"))))
        If BackImage IsNot Nothing Then g.DrawImage(BackImage, New Rectangle(0, 0, Position.Width, Position.Height))

        ' Clock: the hour hand moves on with the minutes, the minute hand with the seconds.
        Dim Time As DateTime = DateTime.Now
        Dim Center As New Point(240 / Config.DimScale, 130 / Config.DimScale)
        Dim Radius As Single = 110 / Config.DimScale
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' VB's / divides as Double, so at 15:30 the hour hand stands at (3 + 0.5) * 30 = 105
        ' degrees and at 30 min 15 s the minute hand at 181.5; the second hand moves in whole
        ' 6-degree steps.
        DrawHand(g, "Hour", Center, Radius * 0.55F, (Time.Hour Mod 12 + Time.Minute / 60) * 30)
        DrawHand(g, "Min", Center, Radius * 0.85F, (Time.Minute + Time.Second / 60) * 6)
        DrawHand(g, "Sec", Center, Radius * 0.95F, Time.Second * 6)
        g.SmoothingMode = Drawing2D.SmoothingMode.None

        For i As Integer = 1 To 6
            ' A button whose HomeBtn1 to HomeBtn6 flag is False is not drawn, and MouseClick
            ' ignores taps on it.
            If CBool(Config.SettingsOps.GetSetting("HomeBtn" & i)) Then
                Dim BtnRect As Rectangle = ButtonRect(i)
                Dim BtnType As String = Config.SettingsOps.GetSetting("HomeBtn" & i & "Type")
                If BtnBmp(i - 1) IsNot Nothing Then
                    ' The picture's top-left pixel colour becomes transparent; the key is set on
                    ' the shared Config.ia, so it stays in force for later drawing that uses ia.
                    Config.ia.SetColorKey(BtnBmp(i - 1).GetPixel(0, 0), BtnBmp(i - 1).GetPixel(0, 0))
                    g.DrawImage(BtnBmp(i - 1), BtnRect, 0, 0, BtnBmp(i - 1).Width, BtnBmp(i - 1).Height, GraphicsUnit.Pixel, Config.ia)
                End If
                If BtnType = "Calendar" Then
                    ' Today's weekday on top of the button and the day in its centre.
                    Using FntTop As New Font(FntBtn.Name, FontSize("TextSizeCalTop"), FontStyle.Bold), _
                          FntCenter As New Font(FntBtn.Name, FontSize("TextSizeCalCenter"), FontStyle.Bold)
                        ' The weekday comes from the current culture and takes the top quarter: on
                        ' a 48-pixel button that is 12 pixels, and the day fills the other 36.
                        Utility.WriteShadowText(g, Utility.ToFirstUpper(Time.ToString("dddd")), FntTop, _
                            Color.FromArgb(CInt(Config.SettingsOps.GetSetting("TextColorCalTop"))), Color.Transparent, _
                            New Rectangle(BtnRect.X, BtnRect.Y, BtnRect.Width, BtnRect.Height \ 4), 0, 0, True)
                        Utility.WriteShadowText(g, Time.Day.ToString, FntCenter, _
                            Color.FromArgb(CInt(Config.SettingsOps.GetSetting("TextColorCalCenter"))), Color.Transparent, _
                            New Rectangle(BtnRect.X, BtnRect.Y + BtnRect.Height \ 4, BtnRect.Width, BtnRect.Height * 3 \ 4), 0, 0, True)
                    End Using
                End If
                ' Each enabled button gets its type as a label below it, 30 units wider on each
                ' side and 30 units high, which is 15 pixels each with DimScale 2.
                Utility.WriteShadowText(g, BtnType, FntBtn, Color.White, Color.Black, _
                    New Rectangle(BtnRect.X - 30 / Config.DimScale, BtnRect.Bottom, BtnRect.Width + 60 / Config.DimScale, 30 / Config.DimScale), _
                    0, CInt(2 / Config.DimScale), True)
            End If
        Next

        If ShowMenu Then
            g.DrawImage(BackMenu, RectBackMenu)
            For i As Integer = 0 To MenuEntries.Length - 1
                Utility.WriteShadowText(g, MenuEntries(i), FntBtn, Color.White, Color.Black, MenuEntryRect(i), 0, CInt(2 / Config.DimScale), True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A hand of the clock at Degrees clockwise from twelve, in the colour and width of its
    ''' settings, with a short tail past the centre when ClockBackArrow is True.
    ''' </summary>
    Private Sub DrawHand(ByVal g As Graphics, ByVal Hand As String, ByVal Center As Point, ByVal Length As Single, ByVal Degrees As Double)
        ' Subtracting 90 puts 0 degrees at twelve on the y-down screen, with angles growing
        ' clockwise: 90 degrees gives angle 0, cos 1 and sin 0, a hand pointing at three.
        Dim Angle As Double = (Degrees - 90) * Math.PI / 180
        Dim Tail As Single = 0
        If CBool(Config.SettingsOps.GetSetting("ClockBackArrow")) Then Tail = Length / 5
        Using HandPen As New Pen(Color.FromArgb(CInt(Config.SettingsOps.GetSetting("ClockColor" & Hand))), _
                                 CInt(Config.SettingsOps.GetSetting("ClockDim" & Hand)) / Config.DimScale)
            ' Only FullArrows draws; with any other ClockArrowType the hand is left out.
            Select Case Config.SettingsOps.GetSetting("ClockArrowType")
                Case "FullArrows"
                    HandPen.StartCap = Drawing2D.LineCap.Round
                    HandPen.EndCap = Drawing2D.LineCap.ArrowAnchor
                    ' The line starts Tail behind the centre, opposite the hand, and ends Length
                    ' ahead of it.
                    g.DrawLine(HandPen, CSng(Center.X - Tail * Math.Cos(Angle)), CSng(Center.Y - Tail * Math.Sin(Angle)), _
                               CSng(Center.X + Length * Math.Cos(Angle)), CSng(Center.Y + Length * Math.Sin(Angle)))
            End Select
        End Using
    End Sub

    Public Sub Tick()
        ' Redrawn on every tick, so the clock moves on.
        DrawBmp()
    End Sub

    Public Sub MouseClick(ByVal PosMouse As Point)
        If ShowMenu Then
            ' A tap on an entry runs it, a tap outside the menu shuts it.
            If Not RectBackMenu.Contains(PosMouse) Then
                ShowMenu = False
                ' The right soft key's pushed state is cleared together with the menu, here and
                ' when an entry is chosen.
                Config.MenuPushed2 = False
            Else
                ' A tap inside the menu that hits no entry leaves it open.
                For i As Integer = 0 To MenuEntries.Length - 1
                    If MenuEntryRect(i).Contains(PosMouse) Then
                        ShowMenu = False
                        Config.MenuPushed2 = False
                        Select Case MenuEntries(i)
                            Case "Settings" : Utility.OpenSettings()
                            Case "Donate" : Utility.Donate()
                            Case "About" : Utility.ShowAbout()
                            Case "Exit" : iFonz.Close()
                        End Select
                        Exit For
                    End If
                Next
            End If
        Else
            For i As Integer = 1 To 6
                ' Buttons are tested in order, and the first enabled one that contains the tap
                ' wins, so only one program starts.
                If CBool(Config.SettingsOps.GetSetting("HomeBtn" & i)) AndAlso ButtonRect(i).Contains(PosMouse) Then
                    ' While calls were missed, the phone button shows them instead.
                    If Config.SettingsOps.GetSetting("HomeBtn" & i & "Type") = "Phone" AndAlso _
                    Microsoft.WindowsMobile.Status.SystemState.PhoneMissedCalls > 0 Then
                        Utility.StartProgram(Config.SettingsOps.GetSetting("HomePhoneMissLink"), "")
                    Else
                        Utility.StartProgram(Config.SettingsOps.GetSetting("HomeBtn" & i & "Link"), "")
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

End Class
