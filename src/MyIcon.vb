''' <summary>
''' Holds one launcher entry: its order, name, link and link arguments, an animation flag and a
''' rectangle position, plus an image path paired with a Bitmap loaded from that path. The
''' constructor and the Image setter keep the path and the bitmap in step: a path is kept only when
''' it is non-empty and names an existing file, otherwise the path becomes String.Empty and the
''' bitmap Nothing. Assigning Image disposes whatever bitmap was loaded before, while assigning
''' BitmapImage directly leaves the stored path untouched.
''' </summary>
Public Class MyIcon
    Private m_Order As Integer
    Public Property Order() As Integer
        Get
            Return m_Order
        End Get
        Set(ByVal Value As Integer)
            m_Order = Value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Private m_Image As String
    Public Property Image() As String
        Get
            Return m_Image
        End Get
        Set(ByVal Value As String)
            ' The old bitmap is disposed first, so every assignment reloads from disk, even with
            ' the same path, and a bad path leaves no stale picture behind.
            If m_BitmapImage IsNot Nothing Then
                m_BitmapImage.Dispose()
                m_BitmapImage = Nothing
            End If
            ' Callers can test BitmapImage for Nothing instead of checking the file again; for
            ' example, a path to a deleted file ends with m_Image empty and no bitmap.
            If Value <> String.Empty AndAlso IO.File.Exists(Value) Then
                m_BitmapImage = New Bitmap(Value)
                m_Image = Value
            Else
                m_BitmapImage = Nothing
                m_Image = String.Empty
            End If
        End Set
    End Property

    Private m_BitmapImage As Bitmap
    Public Property BitmapImage() As Bitmap
        Get
            Return m_BitmapImage
        End Get
        Set(ByVal Value As Bitmap)
            ' Stores the bitmap as given, without disposing the previous one or changing m_Image.
            m_BitmapImage = Value
        End Set
    End Property

    Private m_Link As String
    Public Property Link() As String
        Get
            Return m_Link
        End Get
        Set(ByVal Value As String)
            m_Link = Value
        End Set
    End Property

    Private m_LinkArgs As String
    Public Property LinkArgs() As String
        Get
            Return m_LinkArgs
        End Get
        Set(ByVal Value As String)
            m_LinkArgs = Value
        End Set
    End Property

    Private m_OpenAnimation As Boolean
    Public Property OpenAnimation() As Boolean
        Get
            Return m_OpenAnimation
        End Get
        Set(ByVal Value As Boolean)
            m_OpenAnimation = Value
        End Set
    End Property

    Private m_Position As Rectangle
    Public Property Position() As Rectangle
        Get
            Return m_Position
        End Get
        Set(ByVal Value As Rectangle)
            m_Position = Value
        End Set
    End Property
    Public Sub New(ByVal Ord As Integer, ByVal Nam As String, ByVal Ima As String, _
    ByVal Lnk As String, ByVal LnkArgs As String, ByVal OpA As Boolean)
        m_Order = Ord
        m_Name = Nam
        ' Same rule as the Image setter; there is no earlier bitmap to dispose here.
        If Ima <> String.Empty AndAlso IO.File.Exists(Ima) Then
            m_BitmapImage = New Bitmap(Ima)
            m_Image = Ima
        Else
            m_BitmapImage = Nothing
            m_Image = String.Empty
        End If
        m_Link = Lnk
        m_LinkArgs = LnkArgs
        m_OpenAnimation = OpA
    End Sub
End Class
