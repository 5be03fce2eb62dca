Imports System.Net.Sockets
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts the stand-ins from stubs/ (the box on 127.0.0.1:21 and :23, the update site on
' 127.0.0.1:8000 over a copy of stubs/web) and drives Form1 as a user does.
Public Class Stands
    Implements IDisposable
    Public Shared ReadOnly ExePath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
    Public ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(ExePath, "..", "..", "..", "..", "stubs"))
    Public ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "ppsave-tests." & Guid.NewGuid().ToString("N"))
    Public ReadOnly Root As String = Path.Combine(Work, "root")
    Public ReadOnly Web As String = Path.Combine(Work, "web")
    Private ReadOnly Servers As New List(Of Process)

    Shared Sub New()
        ' Under Mono, xunit's test domain has no "/" at the end of its base folder, as the
        ' program's own start has and Form1's paths need.
        Dim Setup As Object = GetType(AppDomain).GetProperty("SetupInformationNoCopy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(AppDomain.CurrentDomain)
        CType(Setup, AppDomainSetup).ApplicationBase = ExePath
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Web)
        For Each f As String In Directory.GetFiles(Path.Combine(Stubs, "web"))
            File.Copy(f, Path.Combine(Web, Path.GetFileName(f)))
        Next
        Start(Path.Combine(Stubs, "dreambox.py") & " " & Work)
        Start("-m http.server 8000 --bind 127.0.0.1 --directory " & Web)
        For Each port As Integer In {21, 23, 8000}
            For i As Integer = 1 To 100
                Try
                    Using c As New TcpClient("127.0.0.1", port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
        Next
    End Sub

    Private Sub Start(ByVal Args As String)
        Dim Info As New ProcessStartInfo("/usr/bin/python3", Args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim p As Process = Process.Start(Info)
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Servers.Add(p)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In Servers
            p.Kill()
            p.WaitForExit()
        Next
        Directory.Delete(Work, True)
    End Sub

    Public Function TelnetLog() As String()
        Return File.ReadAllLines(Path.Combine(Work, "telnet.log"))
    End Function

    Public Function BoxFile(ByVal Name As String) As String
        Return Path.Combine(Root, Name.TrimStart("/"c))
    End Function

    ' Starts the program; Fresh writes a PPSave.conf that holds only IP=127.0.0.1 first.
    Public Function Open(Optional ByVal Fresh As Boolean = True) As PPSave.Form1
        If Fresh Then File.WriteAllText(Path.Combine(ExePath, "PPSave.conf"), "[DREAMBOX]" & vbLf & "IP=127.0.0.1" & vbLf)
        Dim Form As New PPSave.Form1
        Assert.Empty(Answer(DialogResult.OK, AddressOf Form.Show))
        Return Form
    End Function

    ' Runs Act and answers every modal dialog it opens with Result, after OnDialog has seen it.
    ' Returns the dialogs' captions in order.
    Public Shared Function Answer(ByVal Result As DialogResult, ByVal Act As Action, Optional ByVal OnDialog As Action = Nothing) As List(Of String)
        Dim Captions As New List(Of String)
        Dim Answered As New List(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each d As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal And Not Answered.Contains(x)).ToList()
                                       Answered.Add(d)
                                       Captions.Add(d.Text)
                                       If OnDialog IsNot Nothing Then OnDialog()
                                       d.DialogResult = Result
                                   Next
                               End Sub
            t.Start()
            Act()
        End Using
        Return Captions
    End Function
End Class

<CollectionDefinition("Stands")>
Public Class StandsCollection
    Implements ICollectionFixture(Of Stands)
End Class
