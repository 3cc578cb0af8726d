Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Runs the built Expo.exe as a user would, under xvfb-run and mono, pressing Return on any message box it
' shows, and reads back what it wrote.
Module Expo
    Private ReadOnly Exe As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../src/bin/Debug/net48/Expo.exe"))

    Public Class Run
        Public ExitCode As Integer
        ' The texts of the message boxes shown, from mono's trace of MsgBox.
        Public Messages As New List(Of String)
    End Class

    Public Function Fields(ParamArray Values() As String) As String
        Return String.Join(vbTab, Values)
    End Function

    ' A file in a new folder, its lines ended by LF, each character written as the byte of its code.
    Public Function NewFile(Name As String, ParamArray Lines() As String) As String
        Dim file = Path.Combine(Directory.CreateTempSubdirectory("expo").FullName, Name)
        IO.File.WriteAllText(file, String.Join(vbLf, Lines) & vbLf, Encoding.Latin1)
        Return file
    End Function

    Public Function Start(File As String, Optional Switch As String = "", Optional Name As String = Nothing, Optional Value As String = Nothing) As Run
        Dim trace = Path.GetTempFileName()
        Dim info As New ProcessStartInfo("xvfb-run") With {.RedirectStandardOutput = True, .RedirectStandardError = True}
        ' Mono connects to the display twice; with no reset in between, the second connection can't fail.
        For Each argument In {"-a", "-s", "-screen 0 1280x1024x24 -noreset", "bash", "-c",
            "mono --trace=M:Microsoft.VisualBasic.Interaction:MsgBox ""$0"" ""$@"" > ""$TRACE"" 2>&1 & p=$!; " &
            "while kill -0 $p 2>/dev/null; do grep -q Interaction:MsgBox ""$TRACE"" && xdotool search --name '^Expo$' key --window %@ Return; sleep 0.5; done; wait $p",
            Exe, File}
            info.ArgumentList.Add(argument)
        Next
        If Switch <> "" Then info.ArgumentList.Add(Switch)
        info.Environment("TRACE") = trace
        info.Environment("LANG") = "C"
        If Name IsNot Nothing Then info.Environment(Name) = Value
        Using p = Process.Start(info)
            p.StandardOutput.ReadToEndAsync()
            p.StandardError.ReadToEndAsync()
            If Not p.WaitForExit(180000) Then p.Kill(True)
            p.WaitForExit()
            Dim result As New Run With {.ExitCode = p.ExitCode}
            For Each found As Match In Regex.Matches(IO.File.ReadAllText(trace), "Interaction:MsgBox \([^)]*\)\(\[STRING:0x[0-9a-f]+:(.*?)\], ", RegexOptions.Singleline)
                result.Messages.Add(found.Groups(1).Value)
            Next
            Return result
        End Using
    End Function

    ' The workbook written for File: its name with "xls" for its three-letter extension.
    Public Function Workbook(File As String) As HSSFWorkbook
        Using stream = IO.File.OpenRead(Path.ChangeExtension(File, "xls"))
            Return New HSSFWorkbook(stream)
        End Using
    End Function
End Module
