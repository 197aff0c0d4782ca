''' <summary>
''' Tests the picking list on a folder made beside the tests, and on a one-contact Contacts.txt for
''' the stub PocketOutlook. Most tests reach the list through the icons page's menu and the form's
''' timer, pick rows with Tap and Row, finish with Done, then reload Settings.xml to see what was
''' saved. The last two build a ScrollList directly and read its private rows and tab through
''' Program.GetField.
''' </summary>
Public Class ScrollListTests

    ''' <summary>
    ''' A folder beside the tests with a sub-folder, a picture and a text file. The picture is red,
    ''' twice as wide as high, with a blue top-left pixel: the colour its icon is keyed with.
    ''' </summary>
    Private Function Folder() As String
        Dim FolderPath As String = IO.Path.Combine(Program.Dir, "pictures")
        IO.Directory.CreateDirectory(IO.Path.Combine(FolderPath, "sub"))
        Using Picture As New Bitmap(32, 16)
            Using g As Graphics = Graphics.FromImage(Picture)
                g.Clear(Color.Red)
            End Using
            Picture.SetPixel(0, 0, Color.Blue)
            Picture.Save(IO.Path.Combine(FolderPath, "photo.png"), Imaging.ImageFormat.Png)
        End Using
        IO.File.WriteAllText(IO.Path.Combine(FolderPath, "notes.txt"), "notes")
        Return FolderPath
    End Function

    ''' <summary>
    ''' Goes to the icons page at rest, chooses the menu entry at Top and, for customizing, taps the
    ''' first icon; the timer then slides the list up over the page.
    ''' </summary>
    Private Function OpenList(ByVal Form As iFonz, ByVal Top As Integer) As ScrollList
        Program.Ticks(Form, 10)
        Dim IconsPage As Icons = Program.GetField(Form, "IconsPage")
        IconsPage.ShowMenu = True
        Dim RectBackMenu As Rectangle = Program.GetField(IconsPage, "RectBackMenu")
        ' 60 pixels is 120 units at DimScale 2, the middle of the left column, and (Top + 35) /
        ' DimScale is the middle of a 70-unit entry: Top 5 gives 20 pixels below the menu's top.
        IconsPage.MouseClick(New Point(RectBackMenu.X + 60, RectBackMenu.Y + (Top + 35) / Config.DimScale))
        If IconsPage.CustActive Then IconsPage.MouseClick(New Point(Config.SettingsOps.Icons(0).Position.X + 5, Config.SettingsOps.Icons(0).Position.Y + 5))
        ' One tick puts the list in front, and twelve more let it slide and stop; the adding test
        ' checks that it rests at (0, 0).
        Program.Ticks(Form, 1)
        Assert.Equal("ScrollList", Program.GetField(Form, "FrontPage"))
        Program.Ticks(Form, 12)
        Return Program.GetField(Form, "ScrollListPage")
    End Function

    ''' <summary>
    ''' A tap on the list, as the form hands it on.
    ''' </summary>
    Private Sub Tap(ByVal List As ScrollList, ByVal Pos As Point)
        List.MouseDown(Pos)
        List.MouseUp(Pos)
    End Sub

    Private Function Row(ByVal List As ScrollList, ByVal NRow As Integer) As Point
        Dim ListRect As Rectangle = Program.GetField(List, "ListRect")
        Dim RowSize As Size = Program.GetField(List, "RowSize")
        ' This is the centre of row NRow: with ListRect.Top 30 and rows 40 high, row 3 would sit
        ' at 30 + 120 + 20 = 170, halfway across the list.
        Return New Point(ListRect.Width \ 2, ListRect.Top + RowSize.Height * NRow + RowSize.Height \ 2)
    End Function

    ''' <summary>
    ''' Done on the list: the left soft key, whose work runs in the next paint.
    ''' </summary>
    Private Sub Done(ByVal Form As iFonz)
        Config.MenuPushed1 = True
        Program.Paint(Form)
        Program.Ticks(Form, 1)
        Assert.Equal("Icons", Program.GetField(Form, "FrontPage"))
    End Sub

    <Fact>
    Public Sub AddingMakesAnIconOfEachFileAndContactPicked()
        Dim Pictures As String = Folder()
        ' The stub reads this line as the name Ann Lee with mobile 555 0101 and empty home, work
        ' and picture fields.
        IO.File.WriteAllText(IO.Path.Combine(Program.Dir, "Contacts.txt"), "Ann Lee;555 0101;;;")
        Using Form As iFonz = Program.Start("<StartWithIcons Value=""True"" /><IconWidth Value=""96"" /><IconHeight Value=""64"" />")
            Dim List As ScrollList = OpenList(Form, 5)
            Assert.Equal(New Point(0, 0), List.Position.Location)

            List.CreateList("Files", Pictures)
            ' Row 3 is photo.png, after the up row, sub and notes.txt; the tap on row 0 after (90,
            ' 35) adds the contact as the second icon.
            Tap(List, Row(List, 3))
            Tap(List, New Point(90, 35))
            Tap(List, Row(List, 0))
            Done(Form)

            Dim Added As New Settings(IO.Path.Combine(Program.Dir, "Settings.xml"))
            Added.Load(False, True)
            Assert.Equal(2, Added.Icons.Count)
            Assert.Equal("photo", Added.Icons(0).Name)
            Assert.Equal(IO.Path.Combine(Pictures, "photo.png"), Added.Icons(0).Link)
            ' The cached picture is named after the icon plus its link's length: a 30-character
            ' link would give photo30.png in IconsCache.
            Assert.Equal(IO.Path.Combine(Program.Dir, "IconsCache", "photo" & Added.Icons(0).Link.Length & ".png"), Added.Icons(0).Image)
            Assert.NotNull(Added.Icons(0).BitmapImage)
            ' The picture fits inside the wider icon, on the keyed ground above and below it.
            Using Cached As New Bitmap(Added.Icons(0).Image)
                ' Fitting 32 by 16 into 96 by 64 scales by the smaller of 3 and 4, to 96 by 48,
                ' leaving 16 rows of blue keyed ground; y 2 lies in that ground and y 32 inside
                ' the red picture.
                Assert.Equal(Color.Blue.ToArgb, Cached.GetPixel(48, 2).ToArgb)
                Assert.Equal(Color.Red.ToArgb, Cached.GetPixel(48, 32).ToArgb)
            End Using
            Assert.Equal("Ann Lee", Added.Icons(1).Name)
            Assert.Equal("Call:555 0101", Added.Icons(1).Link)
        End Using
    End Sub

    <Fact>
    Public Sub CustomizingGivesTheTappedIconThePicturePicked()
        Dim Pictures As String = Folder()
        Using Form As iFonz = Program.Start("<StartWithIcons Value=""True"" /><Icon Order=""0"" Name=""App"" Image="""" Link=""app"" LinkArgs="""" OpenAnimation=""False"" />")
            Dim List As ScrollList = OpenList(Form, 155)
            Assert.False(List.MultipleSelection)

            List.CreateList("Files", Pictures)
            ' Row 2 gives photo.png here where the adding test needed row 3, so the list opened
            ' for customizing leaves notes.txt out, as ShowExts does in the last test.
            Tap(List, Row(List, 2))
            Done(Form)

            Dim Customized As New Settings(IO.Path.Combine(Program.Dir, "Settings.xml"))
            Customized.Load(False, True)
            ' Customizing stores the picture's own path as the image, with no cached copy of the
            ' kind adding makes.
            Assert.Equal(IO.Path.Combine(Pictures, "photo.png"), Customized.Icons(0).Image)
        End Using
    End Sub

    <Fact>
    Public Sub ATapOnASelectedRowRemovesItAndTheLastRemovedLeadsBackToTheFirstTab()
        Dim Pictures As String = Folder()
        Using Form As iFonz = Program.Start("")
            Dim List As New ScrollList(New Rectangle(0, 0, 240, 294))
            List.FilesActive = True
            List.MultipleSelection = True
            List.CreateList("Files", Pictures)
            Tap(List, Row(List, 3))
            Assert.Equal({"File: " & IO.Path.Combine(Pictures, "photo.png")}, List.AddedRows)

            List.CreateList("Added", "")
            ' On the Added tab a tap on a picked row removes it; with none left, the list is back
            ' on Files.
            Tap(List, Row(List, 0))
            Assert.Empty(List.AddedRows)
            Assert.Equal("Files", Program.GetField(List, "TypeList"))
        End Using
    End Sub

    <Fact>
    Public Sub AFolderListsTheUpRowThenFoldersThenTheFilesShown()
        Dim Pictures As String = Folder()
        Using Form As iFonz = Program.Start("")
            Dim List As New ScrollList(New Rectangle(0, 0, 240, 294))
            List.FilesActive = True
            List.CreateList("Files", Pictures)
            Dim Rows As List(Of MyFile) = CType(Program.GetField(List, "ListRows"), SortedList(Of String, Object)).Values.Cast(Of MyFile).ToList
            ' Type 0 is the up row, 1 a folder and 2 a file; the up row comes first, then folders,
            ' then files, each in name order.
            Assert.Equal({0, 1, 2, 2}, Rows.Select(Function(r) r.Type))
            Assert.Equal({"..", "sub", "notes.txt", "photo.png"}, Rows.Select(Function(r) r.Name))
            Assert.Equal(Program.Dir.TrimEnd("/"c), Rows(0).FullPath)
            Assert.Equal(Rows(0).Rect.Bottom, Rows(1).Rect.Top)

            ' The semicolon-separated extensions filter only files; sub still shows.
            List.ShowExts = ".png;.jpg"
            List.CreateList("Files", Pictures)
            Rows = CType(Program.GetField(List, "ListRows"), SortedList(Of String, Object)).Values.Cast(Of MyFile).ToList
            Assert.Equal({"..", "sub", "photo.png"}, Rows.Select(Function(r) r.Name))

            ' The root has no up row.
            List.CreateList("Files", "")
            Rows = CType(Program.GetField(List, "ListRows"), SortedList(Of String, Object)).Values.Cast(Of MyFile).ToList
            Assert.Equal(1, Rows(0).Type)
        End Using
    End Sub

End Class
