''' <summary>
''' Defines three data holders: MyFile for a file path and its derived name and extension, MyContact
''' for a contact entry, and Settings, which holds built-in defaults and reads overrides plus a
''' launcher icon list from an XML file and writes them back. For Settings, Load must run before
''' GetSetting, since the defaults table is only built there. SetSetting also needs an earlier Load
''' with Settings true and an existing file, because m_settings is created only on that path. Icons
''' live in a SortedList keyed by their position. RemoveIcon and MoveIcon renumber the keys
''' 0..Count-1, and Save writes a fresh running count as Order, so positions stay contiguous.
''' </summary>
Public Class MyFile
#Region "Variables"

    Private m_Type As Integer
    Private m_Name As String
    Private m_FullPath As String
    Private m_Ext As String
    Private m_Rect As Rectangle
    Private m_Icon As Bitmap

#End Region

#Region "Properties"

    Public Property Type() As Integer
        Get
            Return m_Type
        End Get
        Set(ByVal value As Integer)
            m_Type = value

        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property [FullPath]() As String
        Get
            Return m_FullPath
        End Get
        Set(ByVal value As String)
            m_FullPath = value
        End Set
    End Property

    Public Property Ext() As String
        Get
            Return m_Ext
        End Get
        Set(ByVal value As String)
            m_Ext = value
        End Set
    End Property

    Public Property Rect() As Rectangle
        Get
            Return m_Rect
        End Get
        Set(ByVal value As Rectangle)
            m_Rect = value
        End Set
    End Property

    Public Property Icon() As Bitmap
        Get
            Return m_Icon
        End Get
        Set(ByVal value As Bitmap)
            m_Icon = value
        End Set
    End Property

#End Region

    ' Costruttori
    Sub New(ByVal TypeFile As Integer, ByVal FullPathFile As String)
        ' Type is stored as given and never interpreted here.
        m_Type = TypeFile
        m_FullPath = FullPathFile
        ' Name is the last path segment and Ext is that name's extension, lower-cased with its
        ' dot. For example, "\Docs\Photo.JPG" gives Name "Photo.JPG" and Ext ".jpg", and a name
        ' without a dot gives an empty Ext.
        m_Name = IO.Path.GetFileName(m_FullPath)
        m_Ext = IO.Path.GetExtension(m_Name).ToLower
    End Sub

    Sub New(ByVal TypeFile As Integer, ByVal FullPathFile As String, ByVal NameFile As String)
        m_Type = TypeFile
        m_FullPath = FullPathFile
        m_Name = NameFile
        ' The extension comes from the supplied NameFile, not from FullPathFile, so the two can
        ' disagree.
        m_Ext = IO.Path.GetExtension(m_Name).ToLower
    End Sub

End Class

Public Class MyContact
#Region "Variables"

    Private m_Name As String
    Private m_TypeN As String

    Private m_Number As String
    Private m_Rect As Rectangle

#End Region

#Region "Properties"

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property TypeN() As String
        Get
            Return m_TypeN
        End Get
        Set(ByVal value As String)
            m_TypeN = value
        End Set
    End Property

    Public Property Number() As String
        Get
            Return m_Number
        End Get
        Set(ByVal value As String)
            m_Number = value
        End Set
    End Property

    Public Property Rect() As Rectangle
        Get
            Return m_Rect
        End Get
        Set(ByVal value As Rectangle)
            m_Rect = value
        End Set
    End Property

#End Region

    Sub New(ByVal Nam As String, ByVal TypeNumb As String, ByVal Numb As String)
        ' Rect is not set here, so it stays an empty Rectangle until a caller assigns it.
        m_Name = Nam
        m_TypeN = TypeNumb
        m_Number = Numb
    End Sub


End Class

Public Class Settings
#Region "Variables"

    ''' <summary>
    ''' Holds the values read from the file or set through SetSetting. It stays Nothing until Load
    ''' runs with Settings true and the file exists.
    ''' </summary>
    Private m_settings As Collections.Specialized.NameValueCollection
    Private m_settingsFilePath As String
    ''' <summary>
    ''' Holds the default value for every recognized key. It is also the whitelist: Load keeps only
    ''' file elements whose names appear here.
    ''' </summary>
    Private m_settingsList As Dictionary(Of String, String)

    ''' <summary>
    ''' Keys are icon positions. RemoveIcon and MoveIcon index it by key as if the keys ran
    ''' 0..Count-1.
    ''' </summary>
    Private m_icons As New SortedList(Of Integer, MyIcon)
    Public ReadOnly Property Icons() As SortedList(Of Integer, MyIcon)
        Get
            Return m_icons
        End Get
    End Property

#End Region

    Sub New(ByVal FilePath As String)
        m_settingsFilePath = FilePath
    End Sub

    Private Sub InitializeSettingsList()
        If Not m_settingsList Is Nothing Then
            m_settingsList.Clear()
        End If

        ' The whole defaults table is rebuilt on each Load, so defaults that depend on runtime
        ' state are evaluated again each time.
        m_settingsList = New Dictionary(Of String, String)
        With m_settingsList
            .Add("DirGfx", "gfxVGA")
            .Add("FontName", "Calibri")
            .Add("AnimationsSpeed", "60")

            .Add("StartWithIcons", "False")
            .Add("PushIcons", "True")
            .Add("ConfirmClose", "True")

            ' The ARGB Integer is converted implicitly to its decimal text, because the dictionary
            ' stores strings.
            .Add("BackHomeColor", Color.Black.ToArgb)
            .Add("BackHomeImage", "Back.png")

            .Add("ClockArrowType", "FullArrows")
            .Add("ClockBackArrow", "False")
            .Add("ClockColorSec", Color.Red.ToArgb)
            .Add("ClockDimSec", "2")
            .Add("ClockColorMin", Color.White.ToArgb)
            .Add("ClockDimMin", "3")
            .Add("ClockColorHour", Color.White.ToArgb)
            .Add("ClockDimHour", "4")

            .Add("HomeBtn1", "True")
            .Add("HomeBtn2", "True")
            .Add("HomeBtn3", "True")
            .Add("HomeBtn4", "True")
            .Add("HomeBtn5", "True")
            .Add("HomeBtn6", "True")
            .Add("HomeBtn1Type", "Phone")
            .Add("HomeBtn2Type", "SMS")
            .Add("HomeBtn3Type", "MMS")
            .Add("HomeBtn4Type", "Mail")
            .Add("HomeBtn5Type", "Calendar")
            .Add("HomeBtn6Type", "Task")
            .Add("HomeBtn1Imm", "Phone.png")
            .Add("HomeBtn2Imm", "Text.png")
            .Add("HomeBtn3Imm", "MMS.png")
            .Add("HomeBtn4Imm", "Mail.png")
            .Add("HomeBtn5Imm", "Calendar.png")
            .Add("HomeBtn6Imm", "Task.png")
            .Add("HomeBtn1Link", "cprog.exe")
            ' Built from Config.DirProgram when InitializeSettingsList runs, unlike the other
            ' links, which are bare executable names.
            .Add("HomePhoneMissLink", IO.Path.Combine(Config.DirProgram, "utils\missedcalls.exe"))
            .Add("HomeBtn2Link", "tmail.exe")
            .Add("HomeBtn3Link", "tmail.exe")
            .Add("HomeBtn4Link", "tmail.exe")
            .Add("HomeBtn5Link", "calendar.exe")
            .Add("HomeBtn6Link", "tasks.exe")

            .Add("TextColorCalCenter", Color.Black.ToArgb)
            .Add("TextSizeCalCenter", "26")
            .Add("TextColorCalTop", Color.White.ToArgb)
            .Add("TextSizeCalTop", "6,5")

            .Add("IconWidth", "96")
            .Add("IconHeight", "96")
            .Add("ShowNameIcons", "True")
            .Add("BackColorIconsPage", Color.Black.ToArgb)
        End With
    End Sub

    Public Sub Load(ByVal Settings As Boolean, ByVal Icons As Boolean)
        ' inizializza elenco impostazioni
        InitializeSettingsList()

        ' carica impostazioni/icone
        If IO.File.Exists(m_settingsFilePath) And (Settings Or Icons) Then
            Dim xmlDoc As New Xml.XmlDocument
            xmlDoc.Load(m_settingsFilePath)
            Dim root As Xml.XmlElement = xmlDoc.DocumentElement
            ' Entries are read from the children of the root's first child, which matches the
            ' configuration/appSettings nesting that Save writes.
            Dim xmlNodeList As Xml.XmlNodeList = root.ChildNodes.Item(0).ChildNodes

            ' With Settings false, any previously loaded values in m_settings survive this Load
            ' unchanged.
            If Settings Then
                ' ripulisce l'elenco delle impostazioni
                If Not m_settings Is Nothing Then
                    m_settings.Clear()
                End If
                'inizializza memoria impostazioni
                m_settings = New Collections.Specialized.NameValueCollection
            End If
            If Icons Then
                ' ripulisce l'elenco delle icone
                If Not m_icons Is Nothing Then
                    ' Each cached bitmap is disposed before the list is dropped, because the new
                    ' list starts without images.
                    For Each k As MyIcon In m_icons.Values
                        If Not k.BitmapImage Is Nothing Then
                            k.BitmapImage.Dispose()
                            k.BitmapImage = Nothing
                        End If
                    Next
                    m_icons.Clear()
                End If
                'inizializza memoria icone
                m_icons = New SortedList(Of Integer, MyIcon)
            End If

            ' Any failing statement in the loop is skipped and the loop goes on, such as a missing
            ' attribute, a non-numeric Order or a duplicate Order key. That element is then lost
            ' silently.
            On Error Resume Next
            For Each xNode As Xml.XmlNode In xmlNodeList
                ' Dictionary lookup is case-sensitive here, so an element named "fontname" is
                ' ignored. A repeated key is appended, and NameValueCollection.Get then returns
                ' the values joined by commas.
                If m_settingsList.ContainsKey(xNode.Name) Then
                    If Settings Then
                        m_settings.Add(xNode.Name, xNode.Attributes("Value").Value)
                    End If
                ElseIf xNode.Name.ToLower = "icon" Then
                    If Icons Then
                        ' The Order and OpenAnimation attribute strings are converted implicitly
                        ' to Integer and Boolean by the AddIcon parameters.
                        AddIcon(xNode.Attributes("Order").Value, xNode.Attributes("Name").Value, xNode.Attributes("Image").Value, xNode.Attributes("Link").Value, xNode.Attributes("LinkArgs").Value, xNode.Attributes("OpenAnimation").Value)
                    End If
                End If
            Next
            On Error GoTo 0

            xmlDoc = Nothing
        End If
    End Sub

    Public Sub Save()
        ' fa il backup
        If IO.File.Exists(m_settingsFilePath) Then
            ' The previous file is first copied to a ".bak" file, which replaces any older backup.
            IO.File.Copy(m_settingsFilePath, m_settingsFilePath & ".bak", True)
        End If

        ' costruisce il file XML
        Dim xmlWrite As New Xml.XmlTextWriter(m_settingsFilePath, System.Text.Encoding.UTF8)
        With xmlWrite
            .WriteStartDocument()
            .WriteStartElement("configuration")
            .WriteStartElement("appSettings")

            ' scrive le impostazioni
            If Not m_settings Is Nothing Then
                ' Each setting becomes an element named after its key, with its text in a Value
                ' attribute. This is the shape Load reads back.
                For i As Integer = 0 To m_settings.Count - 1
                    .WriteStartElement(m_settings.GetKey(i))
                    .WriteStartAttribute("Value", String.Empty)
                    .WriteString(m_settings.Get(i))
                    .WriteEndAttribute()
                    .WriteEndElement()

                Next
            End If

            ' scrive le icone
            Dim tmpIcons As MyIcon
            If Not m_icons Is Nothing Then
                ' Order is rewritten from 0 in key order, so gaps in the loaded orders, such as 0,
                ' 2, 5, are saved as 0, 1, 2.
                Dim count As Integer = 0
                For Each tmpIcons In m_icons.Values
                    .WriteStartElement("Icon")
                    .WriteStartAttribute("Order", String.Empty)
                    .WriteRaw(count)
                    .WriteEndAttribute()
                    .WriteStartAttribute("Name", String.Empty)
                    .WriteString(tmpIcons.Name)
                    .WriteEndAttribute()
                    .WriteStartAttribute("Image", String.Empty)
                    .WriteString(tmpIcons.Image)
                    .WriteEndAttribute()
                    .WriteStartAttribute("Link", String.Empty)
                    .WriteString(tmpIcons.Link)
                    .WriteEndAttribute()
                    .WriteStartAttribute("LinkArgs", String.Empty)
                    .WriteString(tmpIcons.LinkArgs)
                    .WriteEndAttribute()
                    .WriteStartAttribute("OpenAnimation", String.Empty)
                    ' The Boolean is written as "True" or "False", which the implicit Boolean
                    ' conversion in Load accepts.
                    .WriteRaw(tmpIcons.OpenAnimation)
                    .WriteEndAttribute()
                    .WriteEndElement()
                    count += 1
                Next
            End If

            'Scrive il file di setup
            .WriteEndElement()
            .WriteEndElement()
        End With
        xmlWrite.Close()
    End Sub

    ''' <summary>
    ''' The name is matched case-insensitively against the defaults table, and unknown names return
    ''' Nothing. The return type is an Integer when Utility.IsNumber accepts the default, and a
    ''' String otherwise.
    ''' </summary>
    Public Function GetSetting(ByVal Name As String) As Object
        ' cerca l'impostazione
        For Each u As KeyValuePair(Of String, String) In m_settingsList
            If u.Key.ToLower = Name.ToLower Then
                ' trovata
                If Not m_settings Is Nothing Then
                    ' restituisce dal file di setup
                    Dim res As String = m_settings.Get(Name)

                    '' ripristina default se il valore non è stato editato
                    If Utility.IsNumber(u.Value) Then
                        'se ci sono errori, ripristina default
                        If Not Utility.IsNumber(res) Then
                            ' If the default is numeric and the stored text is not, the default is
                            ' used instead. For example, "AnimationsSpeed" stored as "abc" returns
                            ' 60.
                            res = u.Value
                        End If
                        Return Integer.Parse(res)
                    Else
                        If res = String.Empty Then
                            res = u.Value
                        End If
                        Return res
                    End If
                Else
                    ' restituisce dall'elenco dei default
                    If Utility.IsNumber(u.Value) Then
                        Return Integer.Parse(u.Value)
                    Else
                        Return u.Value
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Names are not checked against the defaults table. An unknown name is still written by Save,
    ''' but the next Load drops it.
    ''' </summary>
    Public Sub SetSetting(ByVal Name As String, ByVal Value As String)
        ' imposta l'impostazione
        If m_settings.Get(Name) Is Nothing Then
            m_settings.Add(Name, Value)
        Else
            m_settings.Set(Name, Value)
        End If

    End Sub

    Public Sub AddIcon(ByVal Order As Integer, ByVal Name As String, ByVal Image As String, ByVal Link As String, ByVal LinkArgs As String, ByVal OpenAnimation As Boolean)
        ' aggiunge l'icona
        m_icons.Add(Order, New MyIcon(Order, Name, Image, Link, LinkArgs, OpenAnimation))
    End Sub

    Public Sub RemoveIcon(ByVal NIcon As Integer)
        ' inizializza l'elenco delle icone ordinate
        If Not m_icons Is Nothing Then
            ' A new list is built with consecutive keys that skip NIcon. For example, with keys
            ' 0..3 and NIcon = 1, the new keys 0, 1, 2 hold the old icons 0, 2, 3.
            Dim sortIcons As New SortedList(Of Integer, MyIcon)
            Dim count As Integer = 0

            ' inserisce le nuove icone
            For i As Integer = 0 To m_icons.Count - 1
                If i <> NIcon Then
                    ' Fresh MyIcon objects are created from the stored fields, so the copies start
                    ' without a bitmap.
                    sortIcons.Add(count, New MyIcon(count, m_icons(i).Name, m_icons(i).Image, m_icons(i).Link, m_icons(i).LinkArgs, m_icons(i).OpenAnimation))
                    count += 1
                End If
                ' Every bitmap is disposed, including those of icons that are kept, because the
                ' rebuilt entries no longer reference them.
                If Not m_icons(i).BitmapImage Is Nothing Then
                    m_icons(i).BitmapImage.Dispose()
                    m_icons(i).BitmapImage = Nothing
                End If
            Next

            m_icons.Clear()
            m_icons = sortIcons
        End If
    End Sub

    Public Sub MoveIcon(ByVal OldIcon As Integer, ByVal NewIcon As Integer)
        ' inizializza l'elenco delle icone ordinate
        If Not m_icons Is Nothing Then
            ' The list is rebuilt so that the icon at NewIcon sits just before the one at OldIcon.
            ' For example, with A, B, C, D, OldIcon = 1 and NewIcon = 3, the result is A, D, B, C.
            ' With OldIcon = 3 and NewIcon = 0, it is B, C, A, D.
            Dim sortIcons As New SortedList(Of Integer, MyIcon)
            Dim count As Integer = 0

            ' inserisce le nuove icone
            For i As Integer = 0 To m_icons.Count - 1
                If i = OldIcon Then
                    sortIcons.Add(count, New MyIcon(count, m_icons(NewIcon).Name, m_icons(NewIcon).Image, m_icons(NewIcon).Link, m_icons(NewIcon).LinkArgs, m_icons(NewIcon).OpenAnimation))
                    count += 1
                    sortIcons.Add(count, New MyIcon(count, m_icons(i).Name, m_icons(i).Image, m_icons(i).Link, m_icons(i).LinkArgs, m_icons(i).OpenAnimation))
                    count += 1
                Else
                    ' The moved icon is skipped at its original position, because it was already
                    ' inserted at OldIcon.
                    If i <> NewIcon Then
                        sortIcons.Add(count, New MyIcon(count, m_icons(i).Name, m_icons(i).Image, m_icons(i).Link, m_icons(i).LinkArgs, m_icons(i).OpenAnimation))
                        count += 1
                    End If
                End If
                If Not m_icons(i).BitmapImage Is Nothing Then
                    m_icons(i).BitmapImage.Dispose()
                    m_icons(i).BitmapImage = Nothing
                End If
            Next

            m_icons.Clear()
            m_icons = sortIcons
        End If
    End Sub

End Class
