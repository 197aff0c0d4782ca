''' <summary>
''' The program's shared state: its folder and settings, the scale of the screen against the 480
''' pixels the sizes are written for, the soft keys and the start-up ticker.
''' </summary>
Module Config

    Public DirProgram As String = Application.StartupPath
    Public SettingsOps As Settings
    ' 480 divided by the form's width: 2 on a 240 wide screen. Every size is divided by it.
    Public DimScale As Single = 1
    ' Pixels a sliding page or list moves per tick.
    Public AnimationsSpeed As Integer
    Public ia As New Imaging.ImageAttributes

    Public MenuRect1, MenuRect2 As Rectangle
    Public MenuPushed1, MenuPushed2 As Boolean
    Public MenuTxt1 As String = String.Empty
    Public MenuTxt2 As String = String.Empty

    Public InfoStartText As String = String.Empty
    Public InfoStartPos As Integer
    Public InfoStartBackBmp As Bitmap

    ''' <summary>
    ''' A picture of the art folder that the DirGfx setting names, or Nothing when there is no such file.
    ''' </summary>
    Public Function LoadGfx(ByVal Name As String) As Bitmap
        Dim GfxPath As String = IO.Path.Combine(DirProgram, SettingsOps.GetSetting("DirGfx"), Name)
        If Not IO.File.Exists(GfxPath) Then Return Nothing
        Return New Bitmap(GfxPath)
    End Function

End Module
