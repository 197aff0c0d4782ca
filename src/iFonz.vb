' A full-screen form that layers pages: a desktop screenshot behind, and Home, Icons or ScrollList
' objects sliding in front, chosen by the page names held in FrontPage and BackPage. Load reads
' the settings, scales the layout from a 480-pixel reference width and places the first page
' off-screen with its destination at the origin. A 100 ms timer, enabled on activation and
' disabled on deactivation, steps the front page toward its destination, sets the soft-key labels
' and invalidates. OnPaint composes the back page, the front page, two soft keys and a scrolling
' start ticker into one bitmap; it also runs the left-key action whenever MenuPushed1 is set, so
' page switches and the saving of picked icons happen during painting. Mouse and click handlers
' forward input to the front page and set the MenuPushed flags.
Partial Public Class iFonz
    Inherits System.Windows.Forms.Form

#Region " Global variables "
    ''' <summary>
    ''' Created in Load but only enabled by Activated; being WithEvents, assigning a new Timer hooks
    ''' it to tmr_Tick.
    ''' </summary>
    Private WithEvents tmr As System.Windows.Forms.Timer
    ''' <summary>
    ''' Desktop capture, drawn whenever a page name is "Windows".
    ''' </summary>
    Private WindowsBmp As Bitmap
    Private HomePage As Home
    Private IconsPage As Icons
    Private ScrollListPage As ScrollList
    Private FormSize As Size
    Private Menu1 As Bitmap
    Private Menu2 As Bitmap
    Private MenuPush1 As Bitmap
    Private MenuPush2 As Bitmap
    Private FntMenu As Font
    ''' <summary>
    ''' One of "Windows", "Home", "Icons" or "ScrollList"; OnPaint draws BackPage first and
    ''' FrontPage over it, and input handlers dispatch on FrontPage.
    ''' </summary>
    Private FrontPage As String = String.Empty
    Private BackPage As String = String.Empty
    ''' <summary>
    ''' Press point of the current gesture; an empty Point means no press is pending, so MouseMove
    ''' and MouseUp do nothing until the next MouseDown.
    ''' </summary>
    Private MouseIni As Point = New Point

#End Region

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf iFonz_Load
        AddHandler Me.MouseDown, AddressOf iFonz_MouseDown
    End Sub

    Public Shared Sub Main()
        Application.Run(iFonz)
    End Sub

    Private Sub iFonz_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' The settings must be created and loaded before any GetSetting call below.
        Config.SettingsOps = New Settings(IO.Path.Combine(Config.DirProgram, "Settings.xml"))
        Config.SettingsOps.Load(True, True)

        ' Sizes are written for a 480 pixels wide screen and divided by DimScale.
        FormSize = Me.ClientSize
        ' Example: a client width of 240 gives DimScale 2, so a 60-pixel reference height becomes
        ' 30 pixels.
        Config.DimScale = 480 / FormSize.Width
        ' Pixels moved per tick; with the setting at 40 and DimScale 2, pages move 20 pixels per
        ' tick.
        Config.AnimationsSpeed = Config.SettingsOps.GetSetting("AnimationsSpeed") / Config.DimScale
        FntMenu = New Font(CStr(Config.SettingsOps.GetSetting("FontName")), 9, FontStyle.Bold)

        ' The two soft keys share the bottom row, left and right.
        Dim MenuHeight As Integer = 60 / Config.DimScale
        Config.MenuRect1 = New Rectangle(0, FormSize.Height - MenuHeight, FormSize.Width \ 2, MenuHeight)
        ' The right key takes the remainder so odd widths are covered: at width 241 the left key
        ' is 120 wide and the right 121.
        Config.MenuRect2 = New Rectangle(FormSize.Width \ 2, FormSize.Height - MenuHeight, FormSize.Width - FormSize.Width \ 2, MenuHeight)
        Menu1 = Config.LoadGfx("Menu1.png")
        Menu2 = Config.LoadGfx("Menu2.png")
        MenuPush1 = Config.LoadGfx("MenuPush1.png")
        MenuPush2 = Config.LoadGfx("MenuPush2.png")

        ' The ticker enters from the right edge over a dark strip that OnPaint blends in.
        Config.InfoStartText = Me.Text & "  v" & Application.ProductVersion
        ' OnPaint moves this position left by 20 / DimScale on every paint.
        Config.InfoStartPos = FormSize.Width
        ' The strip has the soft-key height and stays black; OnPaint blends it in with
        ' Utility.DrawAlpha under the text.
        Config.InfoStartBackBmp = New Bitmap(FormSize.Width, MenuHeight)
        Using g As Graphics = Graphics.FromImage(Config.InfoStartBackBmp)
            g.Clear(Color.Black)
        End Using

        tmr = New System.Windows.Forms.Timer
        tmr.Interval = 100

        ' The first page slides in over the desktop: home from the left, or the icons from the right.
        If CBool(Config.SettingsOps.GetSetting("StartWithIcons")) Then
            ' Starting at x = Width with destination 0 makes the timer slide the icons page
            ' leftward into view.
            IconsPage = New Icons(New Rectangle(FormSize.Width, 0, FormSize.Width, FormSize.Height))
            IconsPage.SetPosition(New Point(FormSize.Width, 0))
            IconsPage.SetDestination(New Point(0, 0))
            IconsPage.NoIconsLettAct = -4
            IconsPage.DrawBmp()
            FrontPage = "Icons"
        Else
            HomePage = New Home(New Rectangle(0, 0, FormSize.Width, FormSize.Height))
            HomePage.SetPosition(New Point(-FormSize.Width, 0))
            HomePage.SetDestination(New Point(0, 0))
            HomePage.DrawBmp()
            FrontPage = "Home"
        End If
        ' The desktop capture shows behind whichever page slides in first.
        BackPage = "Windows"
    End Sub

    ''' <summary>
    ''' The soft-key labels are recomputed on every tick from the front page and its modes, so
    ''' OnPaint only draws them.
    ''' </summary>
    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        Select Case FrontPage
            Case "Home"
                HomePage.SetPosition(MoveTo(HomePage.Position.Location, HomePage.DestPosition.Location))
                HomePage.Tick()
                Config.MenuTxt1 = "Icons"
                Config.MenuTxt2 = "Menu"
            Case "Icons"
                IconsPage.SetPosition(MoveTo(IconsPage.Position.Location, IconsPage.DestPosition.Location))
                IconsPage.Tick()
                ' In an edit mode the left key ends it and the menu stays shut.
                If IconsPage.RenActive Or IconsPage.CustActive Or IconsPage.MoveActive Or IconsPage.DelActive Then
                    Config.MenuTxt1 = "Done"
                    Config.MenuTxt2 = String.Empty
                Else
                    Config.MenuTxt1 = "Home"
                    Config.MenuTxt2 = "Menu"
                End If
                ' Adding, or customizing a tapped icon, opens the list once the page is at rest.
                If IconsPage.Position = IconsPage.DestPosition Then
                    If IconsPage.AddActive Then
                        OpenScrollList(True)
                    ElseIf IconsPage.CustActive AndAlso IconsPage.IconClicked >= 0 Then
                        OpenScrollList(False)
                    End If
                End If
            Case "ScrollList"
                ' Done (OnPaint) leaves the list below the form: the icons page is in front again.
                If ScrollListPage.DestPosition.Y = FormSize.Height Then
                    FrontPage = "Icons"
                    BackPage = "Windows"
                Else
                    ScrollListPage.SetPosition(MoveTo(ScrollListPage.Position.Location, ScrollListPage.DestPosition.Location))
                    ScrollListPage.Tick()
                End If
                Config.MenuTxt1 = "Done"
                Config.MenuTxt2 = String.Empty
        End Select
        ' Every tick triggers OnPaint, which also advances the ticker and carries out a pending
        ' left-key action.
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' One tick of a page's slide: a step of AnimationsSpeed toward Dest, landing exactly on it.
    ''' </summary>
    Private Function MoveTo(ByVal Pos As Point, ByVal Dest As Point) As Point
        ' Example with AnimationsSpeed 20: from X = 15 toward 0 the distance 15 is within 20, so
        ' the step becomes −15 and the page lands exactly on 0 instead of overshooting.
        Dim Stp As Point = Utility.FormMoveTo(Pos, Dest, Config.AnimationsSpeed)
        If Math.Abs(Dest.X - Pos.X) <= Config.AnimationsSpeed Then Stp.X = Dest.X - Pos.X
        If Math.Abs(Dest.Y - Pos.Y) <= Config.AnimationsSpeed Then Stp.Y = Dest.Y - Pos.Y
        Return New Point(Pos.X + Stp.X, Pos.Y + Stp.Y)
    End Function

    ''' <summary>
    ''' Slides the picker list up over the icons page: every tab and many picks for adding icons,
    ''' or a single picture file for the icon being customized.
    ''' </summary>
    Private Sub OpenScrollList(ByVal Adding As Boolean)
        ' The list starts just below the form (y = Height) and slides up to y = 0.
        ScrollListPage = New ScrollList(New Rectangle(0, FormSize.Height, FormSize.Width, FormSize.Height))
        With ScrollListPage
            .FilesActive = True
            .ContactsActive = Adding
            ' The Favorites tab appears only when adding and the folder exists.
            .FavoritesActive = Adding AndAlso IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Favorites))
            .MultipleSelection = Adding
            If Adding Then
                .Title = "Add icons"
            Else
                .Title = "Choose a picture"
                ' The extension filter is set only for the picture pick; adding shows every file.
                .ShowExts = ".bmp;.jpg;.png;.gif;.tga;.tif;.tiff;.jpeg;.2bp"
            End If
            .CreateList("Files", "")
            .SetDestination(New Point(0, 0))
            .DrawBmp()
        End With
        ' The icons page stays drawn behind while the list slides over it.
        BackPage = "Icons"
        FrontPage = "ScrollList"
    End Sub

    Private Sub iFonz_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        If WindowsBmp IsNot Nothing Then
            WindowsBmp.Dispose()
            WindowsBmp = Nothing
        End If
        ' The desktop is captured again on every activation and becomes the back page, so slides
        ' reveal the current desktop. The old capture is disposed first, and so are the form's
        ' graphics and the capture that the copy is taken from.
        Using FormGraphics As Graphics = Me.CreateGraphics, Shot As Bitmap = Utility.GetScreenshot(FormGraphics, Screen.PrimaryScreen.Bounds)
            WindowsBmp = CType(Shot.Clone, Bitmap)
        End Using
        BackPage = "Windows"
        ' Each page keeps its own bitmap, which is redrawn on activation.
        Select Case FrontPage
            Case "Home" : HomePage.DrawBmp()
            Case "Icons" : IconsPage.DrawBmp()
            Case "ScrollList" : ScrollListPage.DrawBmp()
        End Select
        ' Guarded because the timer does not exist until Load has run.
        If tmr IsNot Nothing Then tmr.Enabled = True
    End Sub

    Private Sub iFonz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        Select Case FrontPage
            ' Clicks are ignored while the front page is still sliding, that is, while it is not
            ' at the origin.
            Case "Home" : If HomePage IsNot Nothing AndAlso (HomePage.Position.X <> 0 Or HomePage.Position.Y <> 0) Then Exit Sub
            Case "Icons" : If IconsPage IsNot Nothing AndAlso (IconsPage.Position.X <> 0 Or IconsPage.Position.Y <> 0) Then Exit Sub
            Case "ScrollList" : If ScrollListPage IsNot Nothing AndAlso (ScrollListPage.Position.X <> 0 Or ScrollListPage.Position.Y <> 0) Then Exit Sub
        End Select
        ' MousePosition is in screen coordinates; subtracting the form's Left and Top makes the
        ' point form-relative, matching MenuRect1 and MenuRect2.
        Dim ClickedPoint As New Point(MousePosition.X - Left, MousePosition.Y - Top)
        Dim ShowMenu As Boolean
        Select Case FrontPage
            Case "Home"
                ShowMenu = HomePage.ShowMenu
                HomePage.MouseClick(ClickedPoint)
                ' If the page's own click toggled its menu, the click is consumed and the soft
                ' keys are not checked.
                If ShowMenu <> HomePage.ShowMenu Then Exit Sub
            Case "Icons"
                ShowMenu = IconsPage.ShowMenu
                IconsPage.MouseClick(ClickedPoint)
                If ShowMenu <> IconsPage.ShowMenu Then Exit Sub
        End Select
        ' The left key only sets MenuPushed1; its action runs in the next OnPaint. On Home or
        ' Icons it does nothing while the page menu is shown.
        If Config.MenuRect1.Contains(ClickedPoint) Then
            Select Case FrontPage
                Case "Home"
                    If Not HomePage.ShowMenu Then
                        Config.MenuPushed1 = True
                        Exit Sub
                    End If
                Case "Icons"
                    If Not IconsPage.ShowMenu Then
                        Config.MenuPushed1 = True
                        Exit Sub
                    End If
                Case "ScrollList"
                    Config.MenuPushed1 = True
                    Exit Sub
            End Select
        ElseIf Config.MenuRect2.Contains(ClickedPoint) Then
            Select Case FrontPage
                Case "Home"
                    ' MenuPushed2 is mirrored into ShowMenu, so the pushed key image and the open
                    ' menu stay in step.
                    Config.MenuPushed2 = Not Config.MenuPushed2
                    HomePage.ShowMenu = Config.MenuPushed2
                    Exit Sub
                Case "Icons"
                    ' While any icon mode is active the right key cannot toggle the menu; its
                    ' label is empty then.
                    If Not IconsPage.AddActive And Not IconsPage.RenActive And Not IconsPage.CustActive And _
                    Not IconsPage.MoveActive And Not IconsPage.DelActive Then
                        Config.MenuPushed2 = Not Config.MenuPushed2
                        IconsPage.ShowMenu = Config.MenuPushed2
                    End If
                    Exit Sub
            End Select
        End If
    End Sub

    Private Sub iFonz_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Show brings the form forward before asking; answering No cancels the close.
        If CBool(Config.SettingsOps.GetSetting("ConfirmClose")) Then
            Me.Show()
            If MessageBox.Show("Close iFonz?", "Request confirm", MessageBoxButtons.YesNo, _
            MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Private Sub iFonz_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' With the timer stopped, pages, labels and the ticker stop advancing while the form is
        ' inactive.
        If tmr IsNot Nothing Then tmr.Enabled = False
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Everything is composed off-screen and copied once; the empty OnPaintBackground leaves
        ' all erasing to the Clear below.
        Using bmp As New Bitmap(FormSize.Width, FormSize.Height)
            Using gr As Graphics = Graphics.FromImage(bmp)
                gr.Clear(Color.Black)

                'Draw desktop window
                Select Case BackPage
                    Case "Windows"
                        If WindowsBmp IsNot Nothing Then gr.DrawImage(WindowsBmp, 0, 0)
                    Case "Home"
                        If HomePage.HomeBmp IsNot Nothing Then _
                        gr.DrawImage(HomePage.HomeBmp, HomePage.Position.X, HomePage.Position.Y)
                    Case "Icons"
                        If IconsPage.IconsBmp IsNot Nothing Then _
                        gr.DrawImage(IconsPage.IconsBmp, IconsPage.Position.X, IconsPage.Position.Y)
                    Case "ScrollList"
                        If ScrollListPage.ScrollListBmp IsNot Nothing Then _
                        gr.DrawImage(ScrollListPage.ScrollListBmp, ScrollListPage.Position.X, ScrollListPage.Position.Y)
                End Select

                'Draw frontal window
                Select Case FrontPage
                    Case "Windows"
                        If WindowsBmp IsNot Nothing Then gr.DrawImage(WindowsBmp, 0, 0)
                    Case "Home"
                        If HomePage.HomeBmp IsNot Nothing Then _
                            gr.DrawImage(HomePage.HomeBmp, HomePage.Position.X, HomePage.Position.Y)
                    Case "Icons"
                        If IconsPage.IconsBmp IsNot Nothing Then _
                            gr.DrawImage(IconsPage.IconsBmp, IconsPage.Position.X, IconsPage.Position.Y)
                    Case "ScrollList"
                        If ScrollListPage.ScrollListBmp IsNot Nothing Then _
                            gr.DrawImage(ScrollListPage.ScrollListBmp, ScrollListPage.Position.X, ScrollListPage.Position.Y)
                End Select

                'Draw
                If Config.MenuPushed1 Then
                    ' The top-left pixel's colour becomes transparent, so each key image's corner
                    ' colour marks its see-through area.
                    Config.ia.SetColorKey(MenuPush1.GetPixel(0, 0), MenuPush1.GetPixel(0, 0))
                    gr.DrawImage(MenuPush1, Config.MenuRect1, 0, 0, MenuPush1.Width, MenuPush1.Height, _
                                    GraphicsUnit.Pixel, Config.ia)
                    ' The left-key action runs here once: MenuPushed1 is flipped back after the
                    ' switch, so the pushed image shows for a single paint.
                    Select Case FrontPage
                        Case "Home"
                            ' The icons page is reused when it exists and reset to the right edge
                            ' so it slides in again.
                            If IconsPage Is Nothing Then IconsPage = New Icons(New Rectangle(FormSize.Width, 0, FormSize.Width, FormSize.Height))
                            IconsPage.SetPosition(New Point(FormSize.Width, 0))
                            IconsPage.SetDestination(New Point(0, 0))
                            IconsPage.NoIconsLettAct = -4
                            IconsPage.DrawBmp()
                            BackPage = FrontPage
                            FrontPage = "Icons"
                        Case "Icons"
                            ' AddActive is not in this test, so only rename, customize, move and
                            ' delete count as edit modes; with none active the key goes to Home,
                            ' which slides in from the left.
                            If Not IconsPage.RenActive And Not IconsPage.CustActive And _
                            Not IconsPage.MoveActive And Not IconsPage.DelActive Then
                                If HomePage Is Nothing Then HomePage = New Home(New Rectangle(0, 0, FormSize.Width, FormSize.Height))
                                HomePage.SetPosition(New Point(-FormSize.Width, 0))
                                HomePage.SetDestination(New Point(0, 0))
                                HomePage.DrawBmp()
                                BackPage = FrontPage
                                FrontPage = "Home"
                            Else
                                IconsPage.RenActive = False
                                IconsPage.CustActive = False
                                IconsPage.DelActive = False
                                ' Leaving rename, customize or delete re-initializes the icons
                                ' with False; leaving move mode only clears its flag.
                                If Not IconsPage.MoveActive Then
                                    IconsPage.InitializeIcons(False)
                                Else
                                    IconsPage.MoveActive = False
                                End If
                            End If
                        Case "ScrollList"
                            If IconsPage IsNot Nothing Then
                                If IconsPage.AddActive Then
                                    If ScrollListPage.AddedRows.Count > 0 Then
                                        If Not IO.Directory.Exists(IO.Path.Combine(Config.DirProgram, "IconsCache")) Then
                                            IO.Directory.CreateDirectory(IO.Path.Combine(Config.DirProgram, "IconsCache"))
                                        End If
                                        If Not IO.Directory.Exists(IO.Path.Combine(Config.DirProgram, "ContactsCache")) Then
                                            IO.Directory.CreateDirectory(IO.Path.Combine(Config.DirProgram, "ContactsCache"))
                                        End If
                                        Dim tmpBmp As Bitmap = Nothing, tmpVal As String, _
                                            IconImage As String, IconName As String
                                        For Each s In ScrollListPage.AddedRows
                                            ' Rows look like "File: <path>" or "Contact: <a>|<b>";
                                            ' tmpVal is the text after the first colon, up to any
                                            ' second colon, trimmed.
                                            tmpVal = s.Split(":")(1).Trim
                                            IconName = String.Empty
                                            IconImage = String.Empty
                                            If s.StartsWith("File: ") Then
                                                IconName = IO.Path.GetFileNameWithoutExtension(tmpVal)
                                                tmpBmp = Utility.FileToBMP(tmpVal, True, CInt(Config.SettingsOps.GetSetting("IconWidth")), _
                                                    CInt(Config.SettingsOps.GetSetting("IconHeight")), Nothing, True)
                                                If tmpBmp IsNot Nothing Then
                                                    ' The cache name adds the path length to the file
                                                    ' name: "\My Documents\pic.jpg" (21 characters)
                                                    ' becomes "pic21.png", which separates same-named
                                                    ' files whose paths differ in length.
                                                    IconImage = IO.Path.Combine(Config.DirProgram, "IconsCache", _
                                                    IconName & tmpVal.Length & ".png")
                                                    tmpBmp.Save(IconImage, Drawing.Imaging.ImageFormat.Png)
                                                    tmpBmp.Dispose()
                                                    tmpBmp = Nothing
                                                End If
                                            ElseIf s.StartsWith("Contact: ") Then
                                                IconName = tmpVal.Split("|")(0)
                                                tmpVal = "Call:" & tmpVal.Split("|")(1)
                                                Dim OlS As New Microsoft.WindowsMobile.PocketOutlook.OutlookSession
                                                ' The first contact whose FileAs matches the name,
                                                ' ignoring case, supplies the picture; if conversion
                                                ' gives Nothing the loop ends and the icon keeps an
                                                ' empty image.
                                                For Each c In OlS.Contacts.Items
                                                    If c.FileAs.ToLower = IconName.ToLower Then
                                                        tmpBmp = Utility.BmpToIco(CType(c.Picture, Bitmap), _
                                                        CInt(Config.SettingsOps.GetSetting("IconWidth")), _
                                                        CInt(Config.SettingsOps.GetSetting("IconHeight")), False)
                                                        If tmpBmp Is Nothing Then Exit For
                                                        IconImage = IO.Path.Combine(Config.DirProgram, "ContactsCache", _
                                                        IconName & ".png")
                                                        tmpBmp.Save(IconImage, Drawing.Imaging.ImageFormat.Png)
                                                        tmpBmp.Dispose()
                                                        tmpBmp = Nothing
                                                        Exit For
                                                    End If
                                                Next
                                                OlS.Dispose()
                                                OlS = Nothing
                                            End If
                                            ' Each pick is appended with the current icon count as
                                            ' its order, tmpVal as its link, empty arguments and
                                            ' OpenAnimation off; the settings are saved once after
                                            ' the loop.
                                            Config.SettingsOps.AddIcon(Config.SettingsOps.Icons.Count, IconName, IconImage, tmpVal, "", False)
                                        Next
                                        Config.SettingsOps.Save()
                                    End If
                                    IconsPage.AddActive = False
                                End If
                                ' When customizing, the first picked row's path becomes the
                                ' clicked icon's image; resetting IconClicked to -1 stops the
                                ' timer from reopening the list.
                                If IconsPage.CustActive And IconsPage.IconClicked > -1 Then
                                    If ScrollListPage.AddedRows.Count > 0 Then
                                        Config.SettingsOps.Icons(IconsPage.IconClicked).Image = _
                                            ScrollListPage.AddedRows(0).Split(":")(1).Trim
                                        Config.SettingsOps.Save()
                                    End If
                                    IconsPage.IconClicked = -1
                                End If
                                ' Icons are rebuilt only when something was picked, and AddedRows
                                ' is cleared so the next list starts empty.
                                If ScrollListPage.AddedRows.Count > 0 Then
                                    IconsPage.InitializeIcons(True)
                                    ScrollListPage.AddedRows.Clear()
                                End If
                                ' Parking the list below the form with an equal destination is the
                                ' signal the timer uses to hand the front back to the icons page.
                                ScrollListPage.SetPosition(New Point(0, FormSize.Height))
                                ScrollListPage.SetDestination(New Point(0, FormSize.Height))
                                BackPage = "Icons"
                            End If
                    End Select
                    Config.MenuPushed1 = Not Config.MenuPushed1
                Else
                    Config.ia.SetColorKey(Menu1.GetPixel(0, 0), Menu1.GetPixel(0, 0))
                    gr.DrawImage(Menu1, Config.MenuRect1, 0, 0, Menu1.Width, Menu1.Height, GraphicsUnit.Pixel, Config.ia)
                End If
                If Config.MenuPushed2 Then
                    Config.ia.SetColorKey(MenuPush2.GetPixel(0, 0), MenuPush2.GetPixel(0, 0))
                    gr.DrawImage(MenuPush2, Config.MenuRect2, 0, 0, MenuPush2.Width, MenuPush2.Height, GraphicsUnit.Pixel, _
                        Config.ia)
                Else
                    Config.ia.SetColorKey(Menu2.GetPixel(0, 0), Menu2.GetPixel(0, 0))
                    gr.DrawImage(Menu2, Config.MenuRect2, 0, 0, Menu2.Width, Menu2.Height, GraphicsUnit.Pixel, Config.ia)
                End If
                Utility.WriteShadowText(gr, Config.MenuTxt1, FntMenu, Color.White, Color.Black, Config.MenuRect1, _
                                        0, CInt(2 / Config.DimScale), True)
                Utility.WriteShadowText(gr, Config.MenuTxt2, FntMenu, Color.White, Color.Black, Config.MenuRect2, _
                                        0, CInt(2 / Config.DimScale), True)
                ' The ticker is drawn while any part of it overlaps the form; once it is wholly
                ' past the left edge, the text is cleared and the strip disposed, which stops it
                ' for good.
                If Config.InfoStartText <> String.Empty Then
                    Dim InfoSize As Size = gr.MeasureString(Config.InfoStartText, FntMenu).ToSize
                    If Config.InfoStartPos > -InfoSize.Width And Config.InfoStartPos < FormSize.Width Then
                        Utility.DrawAlpha(gr, Config.InfoStartBackBmp, 100, 0, FormSize.Height - Config.InfoStartBackBmp.Height)
                        ' The text is centred in the strip: with height 320, strip 30 and text 14,
                        ' y = 290 + 8 = 298.
                        gr.DrawString(Config.InfoStartText, FntMenu, Brushes.White, _
                            Config.InfoStartPos, _
                            FormSize.Height - Config.InfoStartBackBmp.Height + _
                            (Config.InfoStartBackBmp.Height - InfoSize.Height) / 2)
                    ElseIf Config.InfoStartPos < -InfoSize.Width Then
                        Config.InfoStartText = String.Empty
                        Config.InfoStartBackBmp.Dispose()
                        Config.InfoStartBackBmp = Nothing
                    End If
                    ' At DimScale 2 the text moves 10 pixels per paint.
                    Config.InfoStartPos -= 20 / Config.DimScale
                End If
            End Using
            e.Graphics.DrawImage(bmp, 0, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Left empty so the background is never erased separately from OnPaint's single copy.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    ''' <summary>
    ''' Only Icons and ScrollList receive the press; Home only uses MouseIni for its swipe.
    ''' </summary>
    Private Sub iFonz_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MouseIni = New Point(e.X, e.Y)
        Select Case FrontPage
            Case "Icons"
                IconsPage.MouseDown(MouseIni)
            Case "ScrollList"
                ScrollListPage.MouseDown(MouseIni)
        End Select
    End Sub

    Private Sub iFonz_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Moves over the soft-key row are ignored.
        If e.Y > Config.MenuRect1.Top Then Exit Sub
        ' A drag counts once it leaves the 4 / DimScale dead zone on either axis.
        If Math.Abs(e.X - MouseIni.X) < 4 / Config.DimScale _
        And Math.Abs(e.Y - MouseIni.Y) < 4 / Config.DimScale Then Exit Sub
        ' After a Home swipe clears MouseIni, further moves are ignored until the next press.
        If MouseIni.IsEmpty Then Exit Sub
        Select Case FrontPage
            Case "Home"
                ' A leftward swipe of more than 60 / DimScale pixels (30 at DimScale 2), with the
                ' menu hidden and the page at rest, sets MenuPushed1 just like pressing the left
                ' key, switching to Icons.
                If Not HomePage.ShowMenu And HomePage.Position.X = 0 Then
                    If Not Config.MenuRect1.Contains(e.X, e.Y) And Not Config.MenuRect2.Contains(e.X, e.Y) _
                    And e.X - MouseIni.X < -(60 / Config.DimScale) Then
                        Config.MenuPushed1 = True
                        MouseIni = New Point
                    End If
                End If
            Case "Icons"
                IconsPage.MouseMove(New Point(e.X, e.Y))
            Case "ScrollList"
                ScrollListPage.MouseMove(New Point(e.X, e.Y))
        End Select
    End Sub

    Private Sub iFonz_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Skipped when there is no pending press, including after a Home swipe; Home receives no
        ' release.
        If MouseIni.IsEmpty Then Exit Sub
        Select Case FrontPage
            Case "Home"
            Case "Icons"
                IconsPage.MouseUp()
            Case "ScrollList"
                ScrollListPage.MouseUp(New Point(e.X, e.Y))
        End Select
        ' Clearing the press point ends the gesture for MouseMove as well.
        MouseIni = New Point
    End Sub
End Class
