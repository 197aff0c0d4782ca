''' <summary>
''' Drives the home page through Program.Start with inline settings, then calls MouseClick at points
''' on the 240-wide form, where DimScale is 2. Links are scripts that leave a .ran file, so a
''' started link shows up as that file appearing. The missed-calls test sets the variable that the
''' stub Status reads and clears it in Finally, so later tests read 0 again. The other tests read
''' the soft-key flags in Config, which Start resets.
''' </summary>
Public Class HomeTests

    ' The second button of the top row, as the page lays it out on the 240 pixels wide form.
    Private ReadOnly SmsButton As New Point(120, 159)
    ''' <summary>
    ''' With DimScale 2, ButtonRect(1) spans x 16 to 64 and y 135 to 183, so (40, 159) is its
    ''' centre; (120, 159) is likewise the centre of button 2.
    ''' </summary>
    Private ReadOnly PhoneButton As New Point(40, 159)

    <Fact>
    Public Sub ATapOnAButtonStartsItsLink()
        Dim Sms As String = Program.Script("sms")
        Using Form As iFonz = Program.Start("<HomeBtn2Link Value=""" & Sms & """ />")
            Dim HomePage As Home = Program.GetField(Form, "HomePage")
            HomePage.MouseClick(SmsButton)
            Assert.True(Program.HasRun(Sms))
        End Using
    End Sub

    <Fact>
    Public Sub ThePhoneButtonShowsTheMissedCallsWhileThereAreAny()
        Dim Phone As String = Program.Script("phone")
        Dim Missed As String = Program.Script("missed")
        Environment.SetEnvironmentVariable("PHONE_MISSED_CALLS", "2")
        Try
            Using Form As iFonz = Program.Start("<HomeBtn1Link Value=""" & Phone & """ /><HomePhoneMissLink Value=""" & Missed & """ />")
                Dim HomePage As Home = Program.GetField(Form, "HomePage")
                HomePage.MouseClick(PhoneButton)
                Assert.True(Program.HasRun(Missed))
                ' HasRun has already waited for the missed link, so the phone script is checked
                ' once, without a wait of its own.
                Assert.False(IO.File.Exists(Program.Ran(Phone)))
            End Using
        Finally
            Environment.SetEnvironmentVariable("PHONE_MISSED_CALLS", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ALevelSwipeToTheLeftActsAsTheLeftKey()
        Using Form As iFonz = Program.Start("")
            Program.Ticks(Form, 10)
            ' Down, then a move 50 pixels to the left on the same line, raised as the form's events.
            Dim Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
            GetType(Control).GetMethod("OnMouseDown", Flags).Invoke(Form, {New MouseEventArgs(MouseButtons.Left, 1, 200, 100, 0)})
            GetType(Control).GetMethod("OnMouseMove", Flags).Invoke(Form, {New MouseEventArgs(MouseButtons.Left, 1, 150, 100, 0)})
            Assert.True(Config.MenuPushed1)
        End Using
    End Sub

    <Fact>
    Public Sub ATapOutsideTheMenuShutsIt()
        Using Form As iFonz = Program.Start("")
            Dim HomePage As Home = Program.GetField(Form, "HomePage")
            Config.MenuPushed2 = True
            HomePage.ShowMenu = True
            HomePage.MouseClick(New Point(120, 20))
            Assert.False(HomePage.ShowMenu)
            Assert.False(Config.MenuPushed2)
        End Using
    End Sub

End Class
