Option Strict Off
Option Explicit On
Imports System.IO

Public Class IniFile
    ' Reads and writes profile files ([Section] and Key=Value lines) as Windows does:
    ' sections and keys match without regard to case, a missing file, section or key gives
    ' the default, and writing keeps every other line.

    Public Function ReadString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String, ByVal FileName As String) As String
        Dim Lines As List(Of String) = ReadLines(FileName)
        Dim i As Integer = FindKey(Lines, Section, Key, 0)
        If i < 0 Then Return DefaultValue
        Return Lines(i).Substring(Lines(i).IndexOf("=") + 1).Trim
    End Function

    Public Function ReadInteger(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Integer, ByVal FileName As String) As Integer
        Dim Value As String = ReadString(Section, Key, "", FileName)
        If Value = "" Then Return DefaultValue
        Return CInt(Val(Value))
    End Function

    Public Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String, ByVal FileName As String)
        Dim Lines As List(Of String) = ReadLines(FileName)
        Dim LastLine As Integer
        Dim i As Integer = FindKey(Lines, Section, Key, LastLine)
        If i >= 0 Then
            Lines(i) = Lines(i).Substring(0, Lines(i).IndexOf("=") + 1) + Value
        Else
            If LastLine < 0 Then
                Lines.Add("[" + Section + "]")
                LastLine = Lines.Count - 1
            End If
            Lines.Insert(LastLine + 1, Key + "=" + Value)
        End If
        File.WriteAllLines(FileName, Lines.ToArray())
    End Sub

    Public Sub WriteInteger(ByVal Section As String, ByVal Key As String, ByVal Value As Integer, ByVal FileName As String)
        WriteString(Section, Key, Trim(Str(Value)), FileName)
    End Sub

    Private Function ReadLines(ByVal FileName As String) As List(Of String)
        If Not File.Exists(FileName) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(FileName))
    End Function

    ' Returns the line of Key in Section, or -1. LastLine is the section's last non-empty line,
    ' or -1 when there is no such section.
    Private Function FindKey(ByVal Lines As List(Of String), ByVal Section As String, ByVal Key As String, ByRef LastLine As Integer) As Integer
        Dim InSection As Boolean = False
        LastLine = -1
        For i As Integer = 0 To Lines.Count - 1
            Dim Line As String = Lines(i).Trim
            If Line.StartsWith("[") AndAlso Line.IndexOf("]") > 0 Then
                If InSection Then Exit For
                InSection = String.Compare(Line.Substring(1, Line.IndexOf("]") - 1).Trim, Section, True) = 0
                If InSection Then LastLine = i
            ElseIf InSection AndAlso Line <> "" Then
                LastLine = i
                If Line.IndexOf("=") > 0 AndAlso String.Compare(Line.Substring(0, Line.IndexOf("=")).Trim, Key, True) = 0 Then Return i
            End If
        Next
        Return -1
    End Function
End Class
