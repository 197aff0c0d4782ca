''' <summary>
''' Starts the program with each StartWithIcons value, checks the stored setting and the chosen
''' front page, then ticks ten times and expects that page at the form's origin.
''' </summary>
Public Class StartTests

    <Theory>
    <InlineData("True", "Icons")>
    <InlineData("False", "Home")>
    Public Sub StartsOnThePageThatStartWithIconsNames(ByVal StartWithIcons As String, ByVal Page As String)
        Using Form As iFonz = Program.Start("<StartWithIcons Value=""" & StartWithIcons & """ />")
            Assert.Equal(StartWithIcons, Config.SettingsOps.GetSetting("StartWithIcons"))
            Assert.Equal(Page, Program.GetField(Form, "FrontPage"))
            ' The page slides in from beside the form and lands on it.
            Program.Ticks(Form, 10)
            ' The field name is the page name plus "Page", so the "Icons" case reads the IconsPage
            ' field.
            Dim FrontPage As Object = Program.GetField(Form, Page & "Page")
            Assert.Equal(New Point(0, 0), FrontPage.Position.Location)
        End Using
    End Sub

End Class
