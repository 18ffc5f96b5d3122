' Stand-in for the maker's attachment viewer TELTANORNetAttachmentsManager.exe: shows the arguments it was started with.
Imports System.IO

Public Module Program
    Public Sub Main(args As String())
        Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & String.Join(" ", args)
        Console.WriteLine("TELTANORNetAttachmentsManager started with: " & String.Join(" ", args))
        File.AppendAllText(Path.Combine(Directory.GetCurrentDirectory(), "TELTANORNetAttachmentsManager.log"), line & Environment.NewLine)
    End Sub
End Module
