' Stand-in for OpenOffice, a host program reached through COM that cannot run here: its service manager
' (ProgId com.sun.star.ServiceManager) and the objects it hands on, with only the members Expo calls. A
' new Calc document keeps its cells in memory; nothing is pasted into it by itself.
Imports System.Runtime.InteropServices

Namespace OpenOffice

    <ProgId("com.sun.star.ServiceManager")>
    Public Class ServiceManager
        Public Function createInstance(ByVal ServiceSpecifier As String) As Object
            If ServiceSpecifier = "com.sun.star.frame.Desktop" Then Return New Desktop
            Return Nothing
        End Function
    End Class

    Public Class Desktop
        ' A new document, whatever the URL: the only one Expo asks for is a new Calc document.
        Public Function loadComponentFromURL(ByVal URL As String, ByVal TargetFrameName As String, ByVal SearchFlags As Integer, ByVal Arguments As Object) As SpreadsheetDocument
            Return New SpreadsheetDocument
        End Function
    End Class

    Public Class SpreadsheetDocument
        Private ReadOnly Sheets As New Spreadsheets

        Public Function getSheets() As Spreadsheets
            Return Sheets
        End Function
    End Class

    Public Class Spreadsheets
        Private ReadOnly Sheets As New List(Of Spreadsheet) From {New Spreadsheet}

        Public Function getByIndex(ByVal Index As Integer) As Spreadsheet
            Return Sheets(Index)
        End Function
    End Class

    Public Class Spreadsheet
        Private ReadOnly Cells As New Dictionary(Of String, Cell)

        Public Function getCellByPosition(ByVal Column As Integer, ByVal Row As Integer) As Cell
            Dim key = Column & "," & Row
            If Not Cells.ContainsKey(key) Then Cells(key) = New Cell
            Return Cells(key)
        End Function
    End Class

    Public Class Cell
        Public Property [String] As String = ""
        Public Property CellBackColor As Integer = -1
        Public Property CharHeight As Single = 10
        Public Property CharWeight As Single = 100

        ' Expo writes only text, which Calc keeps as the cell's text.
        Public Sub Setformula(ByVal Formula As String)
            [String] = Formula
        End Sub
    End Class

End Namespace
