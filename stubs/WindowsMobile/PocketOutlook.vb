' Stand-in for the device's Microsoft.WindowsMobile.PocketOutlook: the contacts of the phone's
' Outlook store, kept here in a plain text file beside the program, Contacts.txt, one contact a
' line: name;mobile;home;work;picture (the picture path may be left out). No file, no contacts.
Namespace PocketOutlook

    Public Class OutlookSession
        Implements IDisposable

        Private m_Contacts As New ContactFolder

        Public ReadOnly Property Contacts() As ContactFolder
            Get
                Return m_Contacts
            End Get
        End Property

        ''' <summary>
        ''' Unlike the device's session, which reads the phone's live Outlook store, this one reads
        ''' the text file only once, when it is made, so later edits to the file are not seen.
        ''' </summary>
        Public Sub New()
            Dim StorePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Contacts.txt")
            If Not IO.File.Exists(StorePath) Then Exit Sub
            For Each Line As String In IO.File.ReadAllLines(StorePath)
                Dim Fields() As String = (Line & ";;;;").Split(";"c)
                If Fields(0).Trim <> String.Empty Then
                    m_Contacts.Items.Add(New Contact(Fields(0).Trim, Fields(1).Trim, Fields(2).Trim, Fields(3).Trim, Fields(4).Trim))
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each c As Contact In m_Contacts.Items
                If c.Picture IsNot Nothing Then c.Picture.Dispose()
            Next
            m_Contacts.Items.Clear()
        End Sub
    End Class

    Public Class ContactFolder
        Private m_Items As New List(Of Contact)

        Public ReadOnly Property Items() As List(Of Contact)
            Get
                Return m_Items
            End Get
        End Property
    End Class

    Public Class Contact
        Public ReadOnly FileAs As String
        Public ReadOnly MobileTelephoneNumber As String
        Public ReadOnly HomeTelephoneNumber As String
        Public ReadOnly BusinessTelephoneNumber As String
        Public ReadOnly Picture As Bitmap

        Public Sub New(ByVal Name As String, ByVal Mobile As String, ByVal Home As String, ByVal Work As String, ByVal PicturePath As String)
            FileAs = Name
            MobileTelephoneNumber = Mobile
            HomeTelephoneNumber = Home
            BusinessTelephoneNumber = Work
            If PicturePath <> String.Empty AndAlso IO.File.Exists(PicturePath) Then Picture = New Bitmap(PicturePath)
        End Sub
    End Class

End Namespace
