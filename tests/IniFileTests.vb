' The rules of IniFile, through which Form1 reads PPSave.ini and PPSave.conf and writes PPSave.conf.
Public Class IniFileTests
    Implements IDisposable
    Private ReadOnly Ini As New PPSave.IniFile
    ''' <summary>
    ''' Each test gets a fresh name in the temp folder, and nothing creates the file until a write,
    ''' so a read before any write finds no file.
    ''' </summary>
    Private ReadOnly FileName As String = Path.Combine(Path.GetTempPath(), "ppsave-ini." & Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete does not throw when the file is absent, so a test that never wrote still
        ' disposes cleanly.
        File.Delete(FileName)
    End Sub

    <Fact>
    Public Sub ReadingIgnoresCaseAndGivesTheDefaultForAMissingFileSectionOrKey()
        Assert.Equal("none", Ini.ReadString("UPDATE", "Path", "none", FileName))
        File.WriteAllText(FileName, "[Update]" & vbLf & " Path = http://127.0.0.1:8000/ " & vbLf & "[Tasks]" & vbLf & "Value=2" & vbLf)
        Assert.Equal("http://127.0.0.1:8000/", Ini.ReadString("UPDATE", "path", "", FileName))
        Assert.Equal(2, Ini.ReadInteger("tasks", "VALUE", 0, FileName))
        ' Path exists only under [Update], so the [Tasks] scan finds nothing, ReadString returns
        ' "" and ReadInteger falls back to 7.
        Assert.Equal(7, Ini.ReadInteger("TASKS", "Path", 7, FileName))
        Assert.Equal("none", Ini.ReadString("SCRIPTS", "Value", "none", FileName))
    End Sub

    <Fact>
    Public Sub WritingReplacesInPlaceAddsWhatIsMissingAndKeepsEveryOtherLine()
        Ini.WriteString("DREAMBOX", "IP", "dreambox", FileName)
        ' Str(2) gives " 2" with a sign space, which Trim removes before it is written as Lang=2.
        Ini.WriteInteger("DREAMBOX", "Lang", 2, FileName)
        File.AppendAllText(FileName, vbLf & "[Other]" & vbLf & "Key=1" & vbLf)
        ' Only the text after "=" is rewritten, so the line keeps its original spelling, IP.
        Ini.WriteString("dreambox", "ip", "127.0.0.1", FileName)
        ' User goes after Lang=2, the section's last non-empty line, so the blank line before
        ' [Other] stays in place.
        Ini.WriteString("DREAMBOX", "User", "root", FileName)
        Ini.WriteString("New", "Key", "v", FileName)
        Assert.Equal({"[DREAMBOX]", "IP=127.0.0.1", "Lang=2", "User=root", "", "[Other]", "Key=1", "[New]", "Key=v"}, File.ReadAllLines(FileName))
    End Sub
End Class
