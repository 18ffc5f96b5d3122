' Stand-in for the maker's back-end server "MF01": the attachments, one text file each in <data>/attachments.
Imports System.Globalization
Imports System.Text

''' <summary>
''' One attachment. File "<data>/attachments/NNNNNNNNN.att": a "Name: value" line per field, then a
''' line "Content:" followed by the content exactly as uploaded.
''' </summary>
Public Class Attachment
    Public Property Number As Integer
    Public Property App As String = ""
    Public Property DocType As String = ""
    Public Property Key As String = ""
    Public Property District As String = ""
    Public Property Year As String = ""
    Public Property FileType As String = ""
    Public Property Description As String = ""
    Public Property URL As String = ""
    Public Property UploadDate As String = ""   ' MM/dd/yyyy
    Public Property Deleted As Boolean
    Public Property TimesViewed As Integer
    Public Property LastViewedDate As String = ""  ' MM/dd/yyyy
    Public Property LastViewedTime As String = ""  ' HH:mm
    Public Property Content As String = ""

    Public Function ToText() As String
        Dim sb As New StringBuilder()
        For Each f In {"Number: " & Number, "App: " & App, "DocType: " & DocType, "Key: " & Key, "District: " & District,
                       "Year: " & Year, "FileType: " & FileType, "Description: " & Description, "URL: " & URL,
                       "UploadDate: " & UploadDate, "Deleted: " & If(Deleted, "Y", "N"), "TimesViewed: " & TimesViewed,
                       "LastViewedDate: " & LastViewedDate, "LastViewedTime: " & LastViewedTime}
            sb.Append(f.Replace(vbCr, " ").Replace(vbLf, " ")).Append(vbLf)
        Next
        sb.Append("Content:").Append(vbLf).Append(Content)
        Return sb.ToString()
    End Function

    Public Shared Function FromText(text As String) As Attachment
        Dim a As New Attachment()
        Dim i As Integer = 0
        Do While i < text.Length
            Dim nl As Integer = text.IndexOf(vbLf, i)
            Dim lineEnd As Integer = If(nl < 0, text.Length, nl)
            Dim line As String = text.Substring(i, lineEnd - i).TrimEnd(ChrW(13))
            i = lineEnd + 1
            If line = "Content:" Then
                If i < text.Length Then a.Content = text.Substring(i)
                Exit Do
            End If
            Dim c As Integer = line.IndexOf(":"c)
            If c < 0 Then Continue Do
            Dim v As String = line.Substring(c + 1).Trim()
            Select Case line.Substring(0, c).Trim()
                Case "Number" : a.Number = CInt(v)
                Case "App" : a.App = v
                Case "DocType" : a.DocType = v
                Case "Key" : a.Key = v
                Case "District" : a.District = v
                Case "Year" : a.Year = v
                Case "FileType" : a.FileType = v
                Case "Description" : a.Description = v
                Case "URL" : a.URL = v
                Case "UploadDate" : a.UploadDate = v
                Case "Deleted" : a.Deleted = (v = "Y")
                Case "TimesViewed" : a.TimesViewed = If(IsNumeric(v), CInt(v), 0)
                Case "LastViewedDate" : a.LastViewedDate = v
                Case "LastViewedTime" : a.LastViewedTime = v
            End Select
        Loop
        Return a
    End Function
End Class

''' <summary>The attachments folder. Every call takes the one lock, so clients may work at once.</summary>
Public Module AttachmentStore
    Private ReadOnly _lock As New Object()
    Private ReadOnly _reserved As New HashSet(Of Integer)

    Public ReadOnly Property Folder As String
        Get
            Dim f As String = Path.Combine(DataFolder, "attachments")
            Directory.CreateDirectory(f)
            Return f
        End Get
    End Property

    Private Function FileOf(number As Integer) As String
        Return Path.Combine(Folder, number.ToString("000000000") & ".att")
    End Function

    Public Function All() As List(Of Attachment)
        SyncLock _lock
            Dim list As New List(Of Attachment)
            For Each f In Directory.GetFiles(Folder, "*.att").OrderBy(Function(x) x)
                list.Add(Attachment.FromText(File.ReadAllText(f, Encoding.UTF8)))
            Next
            Return list
        End SyncLock
    End Function

    ''' <summary>The attachment with this number (any padding), or Nothing.</summary>
    Public Function Find(docID As String) As Attachment
        docID = If(docID, "").Trim()
        If docID = "" OrElse Not docID.All(AddressOf Char.IsDigit) Then Return Nothing
        SyncLock _lock
            Dim f As String = FileOf(CInt(docID))
            If Not File.Exists(f) Then Return Nothing
            Return Attachment.FromText(File.ReadAllText(f, Encoding.UTF8))
        End SyncLock
    End Function

    Public Sub Save(a As Attachment)
        SyncLock _lock
            File.WriteAllText(FileOf(a.Number), a.ToText(), New UTF8Encoding(False))
            _reserved.Remove(a.Number)
        End SyncLock
    End Sub

    Public Sub Remove(a As Attachment)
        SyncLock _lock
            File.Delete(FileOf(a.Number))
        End SyncLock
    End Sub

    ''' <summary>The next free number (above every file and every upload in progress), kept until Save or Release.</summary>
    Public Function ReserveNumber() As Integer
        SyncLock _lock
            Dim n As Integer = 0
            For Each f In Directory.GetFiles(Folder, "*.att")
                Dim name As String = Path.GetFileNameWithoutExtension(f)
                If IsNumeric(name) Then n = Math.Max(n, CInt(name))
            Next
            If _reserved.Count > 0 Then n = Math.Max(n, _reserved.Max())
            _reserved.Add(n + 1)
            Return n + 1
        End SyncLock
    End Function

    Public Sub Release(number As Integer)
        SyncLock _lock
            _reserved.Remove(number)
        End SyncLock
    End Sub

    Public Function Today() As String
        Return Now.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
    End Function
End Module
