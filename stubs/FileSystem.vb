' Stand-in for the members of Visual Basic's run-time library (Microsoft.VisualBasic.FileSystem) that
' Expo calls on files. Mono's run-time reads and writes FileOpen files as UTF-8; on Windows they
' are in the ANSI code page, as here. Compiled into Expo, so that the calls in src/ bind to it.
Imports System.IO

Module FileSystem
    Private ReadOnly Files As New Dictionary(Of Integer, Object)

    Public Function FreeFile() As Integer
        FreeFile = 1
        While Files.ContainsKey(FreeFile)
            FreeFile = FreeFile + 1
        End While
    End Function

    ' Input or Output, in the current culture's ANSI code page.
    Public Sub FileOpen(ByVal FileNumber As Integer, ByVal FileName As String, ByVal Mode As OpenMode)
        Dim ansi = Text.Encoding.GetEncoding(Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
        If Mode = OpenMode.Input Then
            Files(FileNumber) = New StreamReader(FileName, ansi)
        Else
            Files(FileNumber) = New StreamWriter(FileName, False, ansi)
        End If
    End Sub

    Public Function LineInput(ByVal FileNumber As Integer) As String
        Return Files(FileNumber).ReadLine()
    End Function

    Public Function EOF(ByVal FileNumber As Integer) As Boolean
        Return Files(FileNumber).EndOfStream
    End Function

    Public Sub PrintLine(ByVal FileNumber As Integer, ByVal ParamArray Output() As Object)
        Files(FileNumber).Write(String.Concat(Output) & vbCrLf)
    End Sub

    ' With no number, closes every file.
    Public Sub FileClose(ByVal ParamArray FileNumbers() As Integer)
        If FileNumbers.Length = 0 Then FileNumbers = Files.Keys.ToArray()
        For Each number In FileNumbers
            Files(number).Dispose()
            Files.Remove(number)
        Next
    End Sub
End Module
