Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module Utility

#Region "AlphaBlending"
    Declare Function BitBlt Lib "coredll.dll" (ByVal hdc As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
    Public Const SRCCOPY = &HCC0020 ' Copies the Source Bitmap to the Destination Bitmap

    Public Enum BlendOperation As Byte
        AC_SRC_OVER = &H0
    End Enum
    ' Specifies how to treat the source image.
    Public Enum BlendFlags As Byte
        Zero = &H0
    End Enum
    ' Specifies how to treat the source image.
    Public Enum SourceConstantAlpha As Byte
        Transparent = &H0
        Opaque = &HFF
    End Enum
    ' Specifies how to treat the source bitmap.
    Public Enum AlphaFormat As Byte
        AC_SRC_ALPHA = &H1    ' Treat as an ARGB bitmap.
    End Enum

    ''' <summary>
    ''' Sequential layout keeps the four bytes in the order of the native BLENDFUNCTION that
    ''' AlphaBlend takes by value.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BlendFunction
        Public BlendOp As Byte   '//can currently only be AC_SRC_OVER
        Public BlendFlags As Byte '// must be 0 for now
        Public SourceConstantAlpha As Byte
        Public AlphaFormat As Byte
    End Structure

    <DllImport("coredll.dll")> _
    Public Function AlphaBlend(ByVal hdcDest As IntPtr, ByVal xDest As Integer, ByVal yDest As Integer, ByVal cxDest As Integer, ByVal cyDest As Integer, _
    ByVal hdcSrc As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, _
    ByVal blendFunction As BlendFunction) As Integer

    End Function

#End Region

#Region "Icons"
    'Used to load an icon from an exe file.
    <DllImport("coredll.dll")> _
    Private Function ExtractIconEx(ByVal szFileName As String, _
       ByVal nIconIndex As Integer, ByVal phiconLarge() As IntPtr, ByVal phiconSmall() As IntPtr, _
       ByVal nIcons As UInt32) As Integer
    End Function

    <DllImport("coredll.dll", SetLastError:=True)> _
    Private Function DestroyIcon(ByVal hIcon As IntPtr) As Integer
    End Function
#End Region

#Region "Bitmap screenshot"

    ''' <summary>
    ''' Restituisce un bitmap della desktop
    ''' </summary>
    Public Function GetScreenshot(ByVal gx As Graphics, ByVal rect As Rectangle) As Bitmap
        Dim Immagine As New Bitmap(rect.Width, rect.Height)

        Using g As Graphics = Graphics.FromImage(Immagine)
            ' Copies rect from gx's surface to the new bitmap at 0,0; the caller owns the returned
            ' bitmap. Both device contexts are released before the Graphics are used again.
            Dim hdcDest As IntPtr = g.GetHdc
            Dim hdcSrc As IntPtr = gx.GetHdc
            BitBlt(hdcDest, 0, 0, rect.Width, rect.Height, hdcSrc, rect.Left, rect.Top, SRCCOPY)
            gx.ReleaseHdc(hdcSrc)
            g.ReleaseHdc(hdcDest)
        End Using

        Return Immagine
    End Function
#End Region

#Region "Bitmap from file"
    ''' <summary>
    ''' Get icon from an exe
    ''' </summary>
    Public Function ExtractIconFromExe(ByVal file As String, ByVal large As Boolean) As Icon
        Dim Icon As Icon = Nothing
        Try
            Dim retVal As Integer = 0 'reset the return value

            'Prepare the variables that will contain the icons
            Dim hDummy() As IntPtr = New IntPtr() {IntPtr.Zero}
            Dim hIconEx() As IntPtr = New IntPtr() {IntPtr.Zero}

            'Work with the link
            If file.EndsWith(".lnk") Then
                Dim StrReader As New IO.StreamReader(file)
                Dim line As String = StrReader.ReadLine()
                Dim dotExe As Integer
                Dim questionMark As Integer
                Dim separator As Integer
                While Not line Is Nothing
                    ' Shortcut lines are scanned for the first one holding a backslash. ":MS", and
                    ' "#" on lines without a backslash, are turned into "\Windows\" so such a line
                    ' yields a path.
                    If line.IndexOf(":MS") >= 0 Then
                        line = line.Replace(":MS", "\Windows\")
                    End If
                    If line.IndexOf("\") = -1 And line.IndexOf("#") >= 0 Then
                        line = line.Replace("#", "\Windows\")
                    End If
                    separator = line.IndexOf("\")
                    questionMark = line.IndexOf("?")
                    dotExe = line.IndexOf(".exe")
                    ' The path runs from the first backslash to the "?" that starts arguments,
                    ' else through ".exe", else to the end of the line. The first such line ends
                    ' the loop. Example: 12#"\Windows\calc.exe"?x gives \Windows\calc.exe" before
                    ' quotes are stripped.
                    If separator >= 0 Then
                        If questionMark > separator Then
                            file = line.Substring(separator, questionMark - separator)
                            Exit While
                        ElseIf dotExe > separator Then
                            file = line.Substring(separator, dotExe + 4 - separator)
                            Exit While
                        Else
                            file = line.Substring(separator)
                            Exit While
                        End If
                    End If

                    line = StrReader.ReadLine()
                End While

                file = file.Replace("""", "")
                file = file.Trim()

                ' If no line held a backslash, file is still the shortcut path here and becomes
                ' "name.lnk.exe".
                If Not file.EndsWith(".exe") Then file += ".exe"

                StrReader.Close()
                StrReader = Nothing
            End If


            'Try to extract icons from the exe
            Try
                If large Then
                    ' One icon at index 0 is requested and the other size goes to hDummy. Any
                    ' handle left in either array is destroyed in Finally.
                    retVal = ExtractIconEx(file, 0, hIconEx, hDummy, 1) ' large icon
                Else
                    retVal = ExtractIconEx(file, 0, hDummy, hIconEx, 1) ' small icon
                End If

                'If any icons are extracted
                If (retVal > 0) Then
                    If hIconEx(0) <> IntPtr.Zero Then
                        'Cast the handle to an icon
                        Icon = CType(System.Drawing.Icon.FromHandle(hIconEx(0)).Clone, Icon)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
                   MessageBoxDefaultButton.Button1)
                ' A failure shows this message, then the outer Catch shows it again and the
                ' function returns Nothing.
                Throw New ApplicationException("Could not extract icon", ex)

            Finally
                For Each ptr As IntPtr In hIconEx
                    If ptr <> IntPtr.Zero Then
                        DestroyIcon(ptr)
                    End If
                Next
                For Each ptr As IntPtr In hDummy
                    If ptr <> IntPtr.Zero Then
                        DestroyIcon(ptr)
                    End If
                Next
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
           MessageBoxDefaultButton.Button1)
        End Try

        Return Icon
    End Function


    'I created this function to list bitmap and ico file
    Public Function FileToBMP(ByVal FilePath As String, ByVal Large As Boolean, ByVal Wdt As Integer, ByVal Hgt As Integer, ByVal IconDefault As Bitmap, Optional ByVal Transparent As Boolean = True) As Bitmap
        Dim Icona As Icon = Nothing
        ' Immagine starts as IconDefault, so a missing file, an unsupported extension or a load
        ' error (swallowed below) falls back to it. When it is used, the Dispose below also
        ' disposes IconDefault, so the caller gives it up.
        Dim Immagine As Bitmap = IconDefault
        Dim Bmp As Bitmap = Nothing

        Try
            If File.Exists(FilePath) Then
                Dim Est As String = Path.GetExtension(FilePath).ToLower
                If Est = ".exe" Or Est = ".lnk" Then
                    Icona = ExtractIconFromExe(FilePath, Large)
                ElseIf Est = ".bmp" Or Est = ".jpg" Or Est = ".png" Or Est = ".gif" Or Est = ".tga" Or Est = ".tif" Or Est = ".tiff" Or _
                       Est = ".jpeg" Or Est = ".2bp" Then
                    Immagine = New Bitmap(FilePath)
                End If
            End If
        Catch ex As Exception

        End Try

        If Not Icona Is Nothing Then
            Immagine = New Bitmap(Icona.Width, Icona.Height)
            Using g As Graphics = Graphics.FromImage(Immagine)
                g.DrawIcon(Icona, 0, 0)
            End Using
            Icona.Dispose()
        End If

        If Not Immagine Is Nothing Then
            Bmp = New Bitmap(Wdt, Hgt)
            Using g As Graphics = Graphics.FromImage(Bmp)
                If Transparent Then
                    g.Clear(Immagine.GetPixel(0, 0))
                Else
                    g.Clear(Color.Fuchsia)
                End If
                'Resize immagine per adattarla allo spazio a schermo
                Dim ImmagineAttr As New Imaging.ImageAttributes
                ' The top-left pixel is taken as the transparent colour: the background is filled
                ' with it and the same colour is keyed out of the drawn image. With Transparent
                ' False the background is Fuchsia but the key still applies.
                ImmagineAttr.SetColorKey(Immagine.GetPixel(0, 0), Immagine.GetPixel(0, 0))
                ' FitImage keeps the whole image inside Bmp, so the result is always Wdt x Hgt.
                g.DrawImage(Immagine, FitImage(New Size(Immagine.Width, Immagine.Height), New Size(Bmp.Width, Bmp.Height)), 0, 0, Immagine.Width, Immagine.Height, GraphicsUnit.Pixel, ImmagineAttr)
            End Using
            Immagine.Dispose()
            Immagine = Nothing
        End If

        Return Bmp
    End Function

    'spoilertab alla grande!
    Public Function BmpToIco(ByVal bmp As Bitmap, ByVal Wdt As Integer, ByVal Hgt As Integer, Optional ByVal Transparent As Boolean = True) As Bitmap
        Dim Retval As Bitmap = Nothing

        ' Returns Nothing for a Nothing bmp. Unlike FileToBMP it leaves bmp for the caller to
        ' dispose. Without Transparent the image is drawn unkeyed on Fuchsia.
        If Not bmp Is Nothing Then
            Retval = New Bitmap(Wdt, Hgt)
            Using g As Graphics = Graphics.FromImage(Retval)
                If Transparent Then
                    g.Clear(bmp.GetPixel(0, 0))
                    'Resize immagine per adattarla allo spazio a schermo
                    Dim ImmagineAttr As New Imaging.ImageAttributes
                    ImmagineAttr.SetColorKey(bmp.GetPixel(0, 0), bmp.GetPixel(0, 0))
                    g.DrawImage(bmp, FitImage(New Size(bmp.Width, bmp.Height), New Size(Retval.Width, Retval.Height)), 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, ImmagineAttr)
                Else
                    g.Clear(Color.Fuchsia)
                    'Resize immagine per adattarla allo spazio a schermo
                    g.DrawImage(bmp, FitImage(New Size(bmp.Width, bmp.Height), New Size(Retval.Width, Retval.Height)), New Rectangle(0, 0, bmp.Width, bmp.Height), GraphicsUnit.Pixel)
                End If
            End Using
        End If


        Return Retval
    End Function

    'Draw an image with alpha
    Public Sub DrawAlpha(ByVal gx As Graphics, ByVal image As Bitmap, ByVal transp As Integer, ByVal x As Integer, ByVal y As Integer)
        ' Clamping keeps the CByte below from overflowing.
        If transp < 0 Then transp = 0
        If transp > 255 Then
            transp = 255
        End If
        If transp > 0 Then
            Using g As Graphics = Graphics.FromImage(image)
                Dim hdcLayeredWindow As IntPtr = gx.GetHdc
                Dim hdcLayeredUiElement As IntPtr = g.GetHdc
                Dim blend As New BlendFunction
                blend.BlendOp = BlendOperation.AC_SRC_OVER
                blend.BlendFlags = BlendFlags.Zero
                blend.SourceConstantAlpha = CByte(transp)
                ' AlphaFormat 0 ignores per-pixel alpha and applies transp to the whole image: 0
                ' skips drawing, 255 copies it opaque.
                blend.AlphaFormat = 0
                AlphaBlend(hdcLayeredWindow, x, y, image.Width, image.Height, hdcLayeredUiElement, 0, 0, image.Width, image.Height, blend)

                gx.ReleaseHdc(hdcLayeredWindow)
                g.ReleaseHdc(hdcLayeredUiElement)
            End Using
        End If
    End Sub
#End Region

    Public Sub TextWrap(ByRef g As Graphics, ByVal Text As String, ByVal fnt As Font, ByVal brs As SolidBrush, ByVal strForm As StringFormat, ByVal Pos As Point, ByVal MaxSpace As Integer)
        Dim textVar As String = String.Empty
        Dim PosY As Integer = Pos.Y

        'Write label
        Dim Size As Size

        If Text.Split(" "c).Length <= 1 Then
            textVar = Text
        Else
            For Each itm As String In Text.Split(" "c)
                Size = g.MeasureString(textVar & " " & itm, fnt).ToSize
                ' A word starts a new line only when the current line is not empty, so a single
                ' word wider than MaxSpace is still drawn on its own line. The line height is that
                ' of the measured candidate string.
                If Size.Width >= MaxSpace And (Not textVar.Trim = String.Empty) Then
                    'Scrive la riga (OmbraItem)
                    g.DrawString(textVar.Trim, fnt, brs, Pos.X, PosY, strForm)
                    textVar = String.Empty
                    PosY += Size.Height
                End If
                textVar &= " " & itm
            Next
        End If

        If Not textVar.Trim = String.Empty Then
            g.DrawString(textVar.Trim, fnt, brs, Pos.X, PosY, strForm)
        End If
    End Sub

    'Disegna del testo evidenziando alcune lettere
    Public Sub WriteTextLights(ByRef g As Graphics, ByVal Txt As String, ByVal Fnt As Font, ByVal PosTex As Point, ByRef CharLight As Integer, ByVal NumCharLight As Byte)
        Dim CharNo As Integer = 0
        Dim StrDraw As String
        Dim BrushNorm As SolidBrush
        Dim StringSize As Size
        For Each w As Char In Txt
            StrDraw = w
            BrushNorm = New SolidBrush(Color.Gray)

            ' Example with NumCharLight 2 and CharLight 5: characters 3 to 5 are WhiteSmoke, 2 and
            ' 6 LightGray, 1 and 7 Silver, 0 and 8 DarkGray, the rest Gray.
            If CharNo >= CharLight - NumCharLight And CharNo <= CharLight Then
                BrushNorm.Color = Color.WhiteSmoke
            ElseIf CharNo = CharLight - NumCharLight - 1 Or CharNo = CharLight + 1 Then
                BrushNorm.Color = Color.LightGray
            ElseIf CharNo = CharLight - NumCharLight - 2 Or CharNo = CharLight + 2 Then
                BrushNorm.Color = Color.Silver
            ElseIf CharNo = CharLight - NumCharLight - 3 Or CharNo = CharLight + 3 Then
                BrushNorm.Color = Color.DarkGray
            End If

            If StrDraw = " " Then
                ' Spaces get a fixed width scaled by Config.DimScale instead of a measured one.
                StringSize.Width = 10 / Config.DimScale
            Else
                StringSize = g.MeasureString(StrDraw, Fnt).ToSize
            End If


            g.DrawString(StrDraw, Fnt, BrushNorm, PosTex.X, PosTex.Y)
            BrushNorm.Dispose()

            PosTex = New Point(PosTex.X + StringSize.Width, PosTex.Y)

            CharNo += 1
        Next


        ' CharLight is ByRef and advances once per call, so repeated calls sweep the highlight
        ' across the text. With Txt length 5 and NumCharLight 2 it runs up to 9 and then restarts
        ' at -4, so the highlight enters from before the first character.
        CharLight += 1
        If CharLight > (Txt.Length + NumCharLight * 2) Then
            CharLight = -(NumCharLight * 2)
        End If
    End Sub

    Public Function ToFirstUpper(ByVal Text As String, Optional ByVal FirstOnly As Boolean = False) As String
        Dim RetVal As String = String.Empty
        Dim present As Boolean = True
        For Each l As String In Text
            If present Then
                RetVal &= l.ToUpper
                present = False
            Else
                RetVal &= l
            End If
            ' Each character after a space is upper-cased unless FirstOnly; others keep their
            ' case, e.g. "ciao mONDO" gives "Ciao MONDO".
            If l = " " And (Not FirstOnly) Then present = True
        Next
        Return RetVal
    End Function

    'Scrive un testo con ombra
    Public Sub WriteShadowText(ByRef g As Graphics, ByVal Txt As String, ByVal Fnt As Font, ByVal Col As Color, ByVal Shadow As Color, ByVal X As Integer, ByVal Y As Integer, ByVal OffsetX As Integer, ByVal OffsetY As Integer)
        'Write cloneText
        Using ShadowBrush As New SolidBrush(Shadow), TextBrush As New SolidBrush(Col)
            g.DrawString(Txt, Fnt, ShadowBrush, X + OffsetX, Y + OffsetY)
            ' The shadow is drawn first so the text covers it.
            g.DrawString(Txt, Fnt, TextBrush, X, Y)
        End Using
    End Sub

    'Scrive un testo con ombra (Metodo che serve per scrivere testo multiriga)
    Public Sub WriteShadowText(ByRef g As Graphics, ByVal Txt As String, ByVal Fnt As Font, ByVal Col As Color, ByVal Shadow As Color, ByVal TxtRect As Rectangle, ByVal OffsetX As Integer, ByVal OffsetY As Integer, ByVal Center As Boolean)

        Dim Strfrmt As New StringFormat

        If Center Then
            Strfrmt.Alignment = StringAlignment.Center
            Strfrmt.LineAlignment = StringAlignment.Center
        End If

        Dim TextRectangleShadow As New Rectangle(TxtRect.X + OffsetX, TxtRect.Y + OffsetY, TxtRect.Width, TxtRect.Height)

        'Write cloneText
        Using ShadowBrush As New SolidBrush(Shadow), TextBrush As New SolidBrush(Col)
            g.DrawString(Txt, Fnt, ShadowBrush, TextRectangleShadow, Strfrmt)
            g.DrawString(Txt, Fnt, TextBrush, TxtRect, Strfrmt)
        End Using
    End Sub

    'Run an app
    Public Sub StartProgram(ByVal Link As String, ByVal LinkArgs As String)
        ' Accepted are an existing file, a name found under \windows, an http or https link,
        ' "ctlpnl" and "call:" numbers. The \windows check only gates entry; Link is started as
        ' given.
        If File.Exists(Link) Or File.Exists(Path.Combine("\windows", Link)) Or Link.StartsWith("http://") Or Link.StartsWith("https://") Or Link = "ctlpnl" Or Link.StartsWith("call:") Then
            Try
                If Link.StartsWith("call:") Then
                    Dim Caller As New Microsoft.WindowsMobile.Telephony.Phone
                    ' Only the text between the first and second colon is dialled. Errors here and
                    ' in starting a process are shown below.
                    Caller.Talk(Link.Split(":"c)(1), False)
                    Caller = Nothing
                Else
                    Dim Proc As New Process
                    Proc.StartInfo.FileName = Link
                    Proc.StartInfo.WorkingDirectory = Path.GetDirectoryName(Link)
                    Proc.StartInfo.Arguments = LinkArgs
                    Proc.Start()
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error")
            End Try
        Else
            MessageBox.Show("File """ & Link & """ not exist!", "Error")
        End If
    End Sub

    'Calculate form position
    Public Function FormMoveTo(ByVal PosNow As Point, ByVal PosEnd As Point, ByVal Speed As Integer) As Point
        ' Returns a step, not a position: each axis gets -Speed, Speed, or 0 when already at the
        ' target. The step is always the full Speed and is never shortened near the target.
        Dim Risultato As Point

        'Muove il form per raggiungere la destinazione
        If PosNow.X <> PosEnd.X Then
            If PosNow.X > PosEnd.X Then
                Risultato.X = -Speed
            Else
                Risultato.X = Speed
            End If
        End If

        If PosNow.Y <> PosEnd.Y Then
            If PosNow.Y > PosEnd.Y Then
                Risultato.Y = -Speed
            Else
                Risultato.Y = Speed
            End If
        End If

        Return Risultato
    End Function

    'Fit image in a rectangle spaces
    Public Function FitImage(ByVal ImageSize As Size, ByVal SpaceSize As Size) As Rectangle
        Dim Wdt As Integer
        ' In every branch one side is set to the matching side of the space, or to less where the
        ' other side would then exceed the space, and the other follows the aspect ratio with
        ' integer division, so the result fits inside the space. A zero image width or height
        ' throws DivideByZeroException. Square images and square spaces take the Else branches.
        Dim Hgt As Integer

        ' Controllo se la foto è orizzontale o no
        If ImageSize.Width > ImageSize.Height Then
            If SpaceSize.Width > SpaceSize.Height Then
                ' Worked example: image 200x100 into an 80x60 space. The width of the space gives
                ' height 100*80\200 = 40, which fits, and width 200*40\100 = 80, so the rectangle
                ' is (0, 10, 80, 40). Into an 80x30 space the height is cut to 30 and the width
                ' follows, 60, giving (10, 0, 60, 30).
                Hgt = (ImageSize.Height * SpaceSize.Width) \ ImageSize.Width
                If Hgt > SpaceSize.Height Then Hgt = SpaceSize.Height
                Wdt = (ImageSize.Width * Hgt) \ ImageSize.Height
            Else
                ' Landscape image into a portrait or square space, e.g. 200x100 into 40x80: width
                ' 40, height 100*40\200 = 20, centred at (0, 30).
                Wdt = (ImageSize.Width * SpaceSize.Height) \ ImageSize.Height
                If Wdt <> SpaceSize.Width Then Wdt = SpaceSize.Width
                Hgt = (ImageSize.Height * Wdt) \ ImageSize.Width
            End If
        Else
            If SpaceSize.Width > SpaceSize.Height Then
                ' Portrait image into a landscape space, e.g. 100x200 into 80x40: width 100*40\200
                ' = 20 and height 200*20\100 = 40, giving (30, 0, 20, 40).
                Wdt = (ImageSize.Width * SpaceSize.Height) \ ImageSize.Height
                If Wdt > SpaceSize.Width Then Wdt = SpaceSize.Width
                Hgt = (ImageSize.Height * Wdt) \ ImageSize.Width
            Else
                Hgt = (ImageSize.Height * SpaceSize.Width) \ ImageSize.Width
                If Hgt > SpaceSize.Height Then Hgt = SpaceSize.Height
                Wdt = (ImageSize.Width * Hgt) \ ImageSize.Height
            End If
        End If

        Return New Rectangle((SpaceSize.Width - Wdt) \ 2, (SpaceSize.Height - Hgt) \ 2, Wdt, Hgt)
    End Function

    Public Function IsNumber(ByVal s As String) As Boolean
        Try
            ' Nothing, values outside the Int32 range and text with a decimal point return False.
            ' Surrounding white space and a sign are accepted.
            Int32.Parse(s)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    'Min e max value
    Public Function MinValue(ByVal First As Single, ByVal Second As Single) As Single
        If First > Second Then
            Return Second
        Else
            Return First
        End If
    End Function

    Public Function MaxValue(ByVal First As Single, ByVal Second As Single) As Single
        If First > Second Then
            Return First
        Else
            Return Second
        End If
    End Function

    'Trova la cartella genitore
    Function GetParentDir(ByVal Dir As String) As String
        Dim RetDir As String = String.Empty

        ' With "/" as the separator: "/usr/share" gives "/usr", "/usr" gives "/", "/" is returned as
        ' is, "/usr/" gives "/usr", and a name without a separator gives an empty string.
        Dim Tree() As String = Dir.Split(Path.DirectorySeparatorChar)
        If Tree.Length = 2 AndAlso Tree(1) = String.Empty Then
            RetDir = Dir
        Else
            For x As Integer = 0 To Tree.Length - 2
                RetDir &= Tree(x) & Path.DirectorySeparatorChar
            Next

            If RetDir.Length > 1 AndAlso RetDir.EndsWith(Path.DirectorySeparatorChar) Then
                RetDir = RetDir.Substring(0, RetDir.Length - 1)
            End If
        End If

        Return RetDir
    End Function

    'Open userSetting
    Public Sub OpenSettings()
        MessageBox.Show("Under construction!", "iFonz 2", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
    End Sub

    'Donate www.paypal.com/donate
    Public Sub Donate()
        StartProgram("https://www.paypal.com/cgi-bin/webscr?cmd=_donations&business=donations%40mail%2eexample&item_name=iFonz&no_shipping=1&tax=0&currency_code=EUR&lc=IT&bn=PP%2dDonationsBF&charset=UTF%2d8", "")
    End Sub

    'Show about
    Public Sub ShowAbout()
        About.ShowDialog()
    End Sub

#Region "Registry"

    Public Function GetMyReg(ByVal NameVal As String) As String
        Dim RetVal As String = String.Empty
        Try
            ' A missing key or value reads as an empty string; other errors are swallowed too.
            RetVal = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\DorriBex\jalveTo", NameVal, ""))
        Catch ex As Exception

        End Try
        Return RetVal
    End Function

    Public Sub SetMyReg(ByVal NameVal As String, ByVal Val As String)
        ' SetValue creates the key when absent; Nothing is stored as an empty string.
        If Val Is Nothing Then Val = String.Empty
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\DorriBex\jalveTo", NameVal, Val)
    End Sub

    Public Sub DelMyReg()
        ' DeleteSubKeyTree throws when the key does not exist.
        Registry.LocalMachine.DeleteSubKeyTree("Software\DorriBex\jalveTo")
    End Sub

#End Region

End Module
