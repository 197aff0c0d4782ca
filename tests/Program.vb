''' <summary>
''' Starts the program as its Sub Main does, on a settings file written by the test, and reaches
''' the private parts of the main form that the jobs run through.
''' </summary>
Module Program

    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' Writes Settings.xml beside the program with these elements of appSettings and shows the main
    ''' form, which loads it.
    ''' </summary>
    Public Function Start(ByVal SettingsXml As String) As iFonz
        Config.DirProgram = Dir
        IO.File.WriteAllText(IO.Path.Combine(Dir, "Settings.xml"), "<configuration><appSettings>" & SettingsXml & "</appSettings></configuration>")
        Config.MenuPushed1 = False
        Config.MenuPushed2 = False
        Dim Form As New iFonz
        Form.Show()
        Return Form
    End Function

    Public Function GetField(ByVal Obj As Object, ByVal Name As String) As Object
        Return Obj.GetType.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Obj)
    End Function

    ''' <summary>
    ''' Runs ticks of the form's timer.
    ''' </summary>
    Public Sub Ticks(ByVal Form As iFonz, ByVal Count As Integer)
        For i As Integer = 1 To Count
            GetType(iFonz).GetMethod("tmr_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Form, EventArgs.Empty})
        Next
    End Sub

    ''' <summary>
    ''' Paints one frame of the form, as the timer's Invalidate has it done.
    ''' </summary>
    Public Sub Paint(ByVal Form As iFonz)
        Using Frame As New Bitmap(Form.ClientSize.Width, Form.ClientSize.Height), g As Graphics = Graphics.FromImage(Frame)
            GetType(iFonz).GetMethod("OnPaint", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {New PaintEventArgs(g, Form.ClientRectangle)})
        End Using
    End Sub

    ''' <summary>
    ''' An executable script at a lower-case path (icons' links are lower-cased) that writes the
    ''' file Name.ran when it runs.
    ''' </summary>
    Public Function Script(ByVal Name As String) As String
        Dim ScriptPath As String = IO.Path.Combine("/tmp", "jalveto-" & Name & ".sh")
        IO.File.WriteAllText(ScriptPath, "#!/bin/sh" & vbLf & "touch '" & Ran(ScriptPath) & "'" & vbLf)
        Process.Start("chmod", "+x " & ScriptPath).WaitForExit()
        If IO.File.Exists(Ran(ScriptPath)) Then IO.File.Delete(Ran(ScriptPath))
        Return ScriptPath
    End Function

    Public Function Ran(ByVal ScriptPath As String) As String
        Return ScriptPath & ".ran"
    End Function

    ''' <summary>
    ''' Whether the script runs within five seconds.
    ''' </summary>
    Public Function HasRun(ByVal ScriptPath As String) As Boolean
        For i As Integer = 1 To 50
            If IO.File.Exists(Ran(ScriptPath)) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

End Module
