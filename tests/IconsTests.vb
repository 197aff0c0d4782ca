Public Class IconsTests

    ''' <summary>
    ''' The program started on the icons page, with an icon for each of these links.
    ''' </summary>
    Private Function StartOnIcons(ByVal ParamArray Links() As String) As iFonz
        Dim Xml As String = "<StartWithIcons Value=""True"" />"
        For i As Integer = 0 To Links.Length - 1
            Xml &= "<Icon Order=""" & i & """ Name=""Icon " & i & """ Image="""" Link=""" & Links(i) & """ LinkArgs="""" OpenAnimation=""False"" />"
        Next
        Return Program.Start(Xml)
    End Function

    ''' <summary>
    ''' A finger's tap as the form hands it on: down, click, up.
    ''' </summary>
    Private Sub Tap(ByVal Page As Icons, ByVal Pos As Point)
        Page.MouseDown(Pos)
        Page.MouseClick(Pos)
        Page.MouseUp()
    End Sub

    Private Function IconAt(ByVal NIcon As Integer) As Point
        Dim IconRect As Rectangle = Config.SettingsOps.Icons(NIcon).Position
        Return New Point(IconRect.X + IconRect.Width \ 2, IconRect.Y + IconRect.Height \ 2)
    End Function

    ''' <summary>
    ''' Opens the menu, as the right soft key does, and taps the entry of the left column at Top.
    ''' </summary>
    Private Sub ChooseFromMenu(ByVal Page As Icons, ByVal Top As Integer)
        Page.ShowMenu = True
        Dim RectBackMenu As Rectangle = Program.GetField(Page, "RectBackMenu")
        Tap(Page, New Point(RectBackMenu.X + 120 / Config.DimScale, RectBackMenu.Y + (Top + 35) / Config.DimScale))
    End Sub

    Private Function SavedNames() As String
        Dim Saved As New Settings(IO.Path.Combine(Program.Dir, "Settings.xml"))
        Saved.Load(False, True)
        Return String.Join(",", Saved.Icons.Values.Select(Function(i) i.Name))
    End Function

    <Fact>
    Public Sub ATapOnAnIconStartsItsLinkAndATapOnEmptySpaceStartsNothing()
        Dim App As String = Program.Script("app")
        Using Form As iFonz = StartOnIcons(App)
            Dim IconsPage As Icons = Program.GetField(Form, "IconsPage")
            Tap(IconsPage, IconAt(0))
            Assert.True(Program.HasRun(App))
            IO.File.Delete(Program.Ran(App))

            Tap(IconsPage, New Point(120, 200))
            Threading.Thread.Sleep(1000)
            Assert.False(IO.File.Exists(Program.Ran(App)))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheTappedIcon()
        Using Form As iFonz = StartOnIcons("a", "b", "c")
            Dim IconsPage As Icons = Program.GetField(Form, "IconsPage")
            ChooseFromMenu(IconsPage, 305)
            Assert.True(IconsPage.DelActive)
            Tap(IconsPage, IconAt(1))
            Assert.Equal("Icon 0,Icon 2", String.Join(",", Config.SettingsOps.Icons.Values.Select(Function(i) i.Name)))
            Assert.Equal("Icon 0,Icon 2", SavedNames())
        End Using
    End Sub

    <Fact>
    Public Sub MoveDropsTheDraggedIconBeforeTheOneUnderIt()
        Using Form As iFonz = StartOnIcons("a", "b", "c")
            Dim IconsPage As Icons = Program.GetField(Form, "IconsPage")
            ChooseFromMenu(IconsPage, 230)
            Assert.True(IconsPage.MoveActive)
            Dim Target As Point = IconAt(2)
            IconsPage.MouseDown(IconAt(0))
            IconsPage.MouseMove(Target)
            IconsPage.MouseClick(Target)
            IconsPage.MouseUp()
            Assert.Equal("Icon 1,Icon 0,Icon 2", SavedNames())
        End Using
    End Sub

    <Fact>
    Public Sub IconsAreLaidOutInPagesOfWhatFitsAboveThePageDots()
        Using Form As iFonz = StartOnIcons(Enumerable.Repeat("a", 13).ToArray)
            Dim IconsPage As Icons = Program.GetField(Form, "IconsPage")
            ' Four columns and three rows on the 240x294 form; the thirteenth icon opens page 2.
            Assert.Equal(12, Program.GetField(IconsPage, "NumIconsXPage"))
            Assert.Equal(2, Program.GetField(IconsPage, "NumPages"))
            Assert.True(Config.SettingsOps.Icons(11).Position.Bottom < Config.MenuRect1.Top)
            Assert.Equal(Config.SettingsOps.Icons(0).Position, Config.SettingsOps.Icons(12).Position)

            ' After icons were added the last page shows.
            IconsPage.InitializeIcons(True)
            Assert.Equal(2, Program.GetField(IconsPage, "PageActive"))

            ' The active page stays within the pages there are, and there is always one.
            Config.SettingsOps.RemoveIcon(12)
            IconsPage.InitializeIcons(False)
            Assert.Equal(1, Program.GetField(IconsPage, "NumPages"))
            Assert.Equal(1, Program.GetField(IconsPage, "PageActive"))
            For i As Integer = 1 To 12
                Config.SettingsOps.RemoveIcon(0)
            Next
            IconsPage.InitializeIcons(False)
            Assert.Equal(1, Program.GetField(IconsPage, "NumPages"))
        End Using
    End Sub

End Class
