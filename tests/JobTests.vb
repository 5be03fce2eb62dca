' One test a job of the program, through Form1 as a user drives it, against the stand-ins.
<Collection("Stands")>
Public Class JobTests
    ''' <summary>
    ''' One Stands instance serves the whole collection, so files changed under the box root or web
    ''' folder stay changed for later tests; tests that delete or edit them copy them back in
    ''' Finally.
    ''' </summary>
    Private ReadOnly Box As Stands
    Private ReadOnly Backup As String = Path.Combine(Stands.ExePath, "backup")
    ''' <summary>
    ''' Relative with no leading slash, so BoxFile combines it under the box root.
    ''' </summary>
    Private Const Enigma As String = "var/tuxbox/config/enigma/"

    Public Sub New(ByVal Box As Stands)
        Me.Box = Box
    End Sub

    ''' <summary>
    ''' Overwrites any earlier copies, so calling it again or after a test has edited a file gives a
    ''' full, current set of the box's enigma config to restore from.
    ''' </summary>
    Private Sub CopyBoxToBackup()
        Directory.CreateDirectory(Backup)
        For Each Name As String In Directory.GetFiles(Box.BoxFile(Enigma))
            File.Copy(Name, Path.Combine(Backup, Path.GetFileName(Name)), True)
        Next
    End Sub

    ' A cFTP logged in to the box stand-in, whose errors go to Errors.
    Private Shared Function LogIn(ByVal Errors As List(Of String)) As PPSave.cFTP
        Dim Ftp As New PPSave.cFTP("127.0.0.1", 21)
        ' Collects every reported error message so that a test can assert that there were none, or
        ' count them.
        AddHandler Ftp.ErrorOccured, Sub(Code, Message) Errors.Add(Message)
        Ftp.IdVerify("root", "dreambox")
        Return Ftp
    End Function

    ' Fails, rather than hangs, when Act has not ended after 20 s.
    Private Shared Sub Within(ByVal Act As Action)
        ' Wait returns False on timeout, which fails the assert; the task itself is not stopped
        ' and keeps running.
        Assert.True(Threading.Tasks.Task.Run(Act).Wait(20000), "Still waiting after 20 s")
    End Sub

    <Fact>
    Public Sub StartFetchesTheUpdateAndFillsCaptionsAndLists()
        ' After start the local PPSave.ini must equal the web copy byte for byte, so Form1 has to
        ' replace this file with the fetched one.
        File.WriteAllText(Path.Combine(Stands.ExePath, "PPSave.ini"), "[UPDATE]" & vbLf & "Path=http://127.0.0.1:8000/" & vbLf)
        Using f As PPSave.Form1 = Box.Open()
            Assert.Equal("Backup (get config)", f.Button3.Text)
            Assert.Equal("&Task", f.MainMenu1.MenuItems(0).Text)
            Assert.Equal("Language", f.MenuItem7.Text)
            Assert.Equal({"Satellite list", "Install package"}, f.ComboBox1.Items.Cast(Of String))
            Assert.Equal({"Install", "Restart Enigma"}, f.ComboBox2.Items.Cast(Of String))
            Assert.Equal({"English", "Norsk"}, f.ComboBox3.Items.Cast(Of String))
        End Using
        Assert.Equal(File.ReadAllBytes(Path.Combine(Box.Web, "PPSave.ini")), File.ReadAllBytes(Path.Combine(Stands.ExePath, "PPSave.ini")))
    End Sub

    <Fact>
    Public Sub EachTaskMenuItemShowsItsOwnPanel()
        Using f As PPSave.Form1 = Box.Open()
            ' Each click must leave exactly its own panel visible and the form at the same height
            ' of 382.
            Dim Panels As GroupBox() = {f.GroupBox1, f.GroupBox2, f.GroupBox3, f.GroupBox4, f.GroupBox5}
            For Each Item As Tuple(Of MenuItem, GroupBox) In {Tuple.Create(f.MenuItem5, f.GroupBox1), Tuple.Create(f.MenuItem3, f.GroupBox2),
                                                               Tuple.Create(f.MenuItem2, f.GroupBox3), Tuple.Create(f.MenuItem4, f.GroupBox4), Tuple.Create(f.MenuItem7, f.GroupBox5)}
                Item.Item1.PerformClick()
                Assert.Equal({Item.Item2}, Panels.Where(Function(p) p.Visible))
                Assert.Equal(382, f.Height)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TaskSendsItsFileAndItsCommand()
        Using f As PPSave.Form1 = Box.Open()
            f.MenuItem5.PerformClick()
            f.ComboBox1.SelectedIndex = 0
            ' Only one question appears, and it is answered Yes; the file then has to reach the
            ' box's config folder and the last telnet command has to stop enigma.
            Assert.Equal({"Question"}, Stands.Answer(DialogResult.Yes, AddressOf f.Button1.PerformClick))
        End Using
        Assert.Equal(File.ReadAllBytes(Path.Combine(Box.Web, "satellites.xml")), File.ReadAllBytes(Box.BoxFile("var/tuxbox/config/satellites.xml")))
        Assert.Equal("killall -9 enigma", Box.TelnetLog().Last())
    End Sub

    <Fact>
    Public Sub SetupTaskShowsItsDescriptionSendsItsFileAndOpensTheScriptPanel()
        Using f As PPSave.Form1 = Box.Open()
            f.MenuItem5.PerformClick()
            f.ComboBox1.SelectedIndex = 1
            ' The status text changes on selection alone, before anything is sent.
            Assert.Equal("Sends install.sh to /tmp; run the script Install to install it", f.StatusBarPanel1.Text)
            ' No dialog appears; afterwards GroupBox4, the panel MenuItem4 shows, is open.
            Assert.Empty(Stands.Answer(DialogResult.OK, AddressOf f.Button1.PerformClick))
            Assert.True(f.GroupBox4.Visible)
        End Using
        Assert.Equal(File.ReadAllBytes(Path.Combine(Box.Web, "install.sh")), File.ReadAllBytes(Box.BoxFile("tmp/install.sh")))
    End Sub

    <Fact>
    Public Sub TaskWhoseDownloadFailsSendsNothing()
        Dim Sent As String = Box.BoxFile("var/tuxbox/config/satellites.xml")
        ' With both the box copy and the web source gone, the download fails; the telnet log
        ' length recorded next proves that no command followed.
        File.Delete(Sent)
        File.Delete(Path.Combine(Box.Web, "satellites.xml"))
        Dim Commands As Integer = Box.TelnetLog().Length
        Try
            Using f As PPSave.Form1 = Box.Open()
                f.MenuItem5.PerformClick()
                f.ComboBox1.SelectedIndex = 0
                Assert.Equal({"Error", "Error"}, Stands.Answer(DialogResult.OK, AddressOf f.Button1.PerformClick))
            End Using
            Assert.False(File.Exists(Sent))
            Assert.Equal(Commands, Box.TelnetLog().Length)
        Finally
            ' The file was deleted above, so copying from stubs without overwrite brings back what
            ' later tests fetch.
            File.Copy(Path.Combine(Box.Stubs, "web", "satellites.xml"), Path.Combine(Box.Web, "satellites.xml"))
        End Try
    End Sub

    <Fact>
    Public Sub ImageGoesToRootCramfsAndAnEmptyChoiceOrAWrongPasswordSendsNothing()
        Dim Image As String = Path.Combine(Box.Work, "image.cramfs")
        ' The bytes run 0 to 250 and repeat, so most dropped or doubled chunks in transfer make
        ' the comparison at the end fail.
        File.WriteAllBytes(Image, Enumerable.Range(0, 70000).Select(Function(i) CByte(i Mod 251)).ToArray())
        Using f As PPSave.Form1 = Box.Open()
            f.MenuItem3.PerformClick()
            ' Cancelling the chooser ends the job with no further dialog.
            Assert.Equal({"Choose the image to send"}, Stands.Answer(DialogResult.Cancel, AddressOf f.Button2.PerformClick))
            f.passord.Text = "wrong"
            ' OnDialog sets FileName while the chooser is open, before it is answered; with the
            ' wrong password the send shows Error and writes nothing.
            Assert.Equal({"Choose the image to send", "Error"}, Stands.Answer(DialogResult.OK, AddressOf f.Button2.PerformClick, Sub() f.OpenFileDialog1.FileName = Image))
            Assert.False(File.Exists(Box.BoxFile("tmp/root.cramfs")))
            f.passord.Text = "dreambox"
            Dim Captions As List(Of String) = Stands.Answer(DialogResult.OK, AddressOf f.Button2.PerformClick, Sub() f.OpenFileDialog1.FileName = Image)
            Assert.Equal({"Choose the image to send", "Information"}, Captions)
        End Using
        Assert.Equal(File.ReadAllBytes(Image), File.ReadAllBytes(Box.BoxFile("tmp/root.cramfs")))
    End Sub

    <Fact>
    Public Sub ScriptSendsItsCommandsInOrderAndWaitsAtPause()
        Dim Commands As Integer = Box.TelnetLog().Length
        Using f As PPSave.Form1 = Box.Open()
            f.MenuItem4.PerformClick()
            f.ComboBox2.SelectedIndex = 1
            Dim Clock As Stopwatch = Stopwatch.StartNew()
            ' Answer returns only after the click handler returns, so the clock measures the whole
            ' script run, which must take at least 4000 ms.
            Assert.Empty(Stands.Answer(DialogResult.OK, AddressOf f.Button7.PerformClick))
            Assert.InRange(Clock.ElapsedMilliseconds, 2000 + 2 * 1000, 60000)
        End Using
        ' Skip drops the commands that earlier tests logged, leaving only this script's two.
        Assert.Equal({"sync", "killall -9 enigma"}, Box.TelnetLog().Skip(Commands))
    End Sub

    <Fact>
    Public Sub BackupFetchesTheListedFilesAndTheirBouquets()
        ' Starting without a backup folder means that only files fetched now can match the exact
        ' set checked below.
        If Directory.Exists(Backup) Then Directory.Delete(Backup, True)
        Using f As PPSave.Form1 = Box.Open()
            Assert.Empty(Stands.Answer(DialogResult.OK, AddressOf f.Button3.PerformClick))
        End Using
        ' The config files plus the bouquets that the three .epl lists name; both sides are
        ' sorted, so fetch order does not matter.
        Dim Names As String() = {"config", "services", "userbouquets.file.epl", "userbouquets.radio.epl", "userbouquets.tv.epl",
                                 "userbouquet.1.file", "userbouquet.1.radio", "userbouquet.1.tv", "userbouquet.2.tv"}
        Assert.Equal(Names.OrderBy(Function(n) n), Directory.GetFiles(Backup).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
        For Each Name As String In Names
            Assert.Equal(File.ReadAllBytes(Box.BoxFile(Enigma & Name)), File.ReadAllBytes(Path.Combine(Backup, Name)))
        Next
    End Sub

    <Fact>
    Public Sub RestoreSendsTheBackupAndRebootsOnYes()
        CopyBoxToBackup()
        ' The changed content must reach the box, which shows the backup was sent rather than the
        ' box left as it was.
        File.WriteAllText(Path.Combine(Backup, "userbouquet.2.tv"), "#NAME Changed" & vbLf)
        Using f As PPSave.Form1 = Box.Open()
            Assert.Equal({"Information"}, Stands.Answer(DialogResult.Yes, AddressOf f.Button4.PerformClick))
        End Using
        Assert.Equal("#NAME Changed" & vbLf, File.ReadAllText(Box.BoxFile(Enigma & "userbouquet.2.tv")))
        Assert.Equal("reboot", Box.TelnetLog().Last())
    End Sub

    <Fact>
    Public Sub RestoreWithNoBackupOrAWrongPasswordShowsTheErrorAndDoesNotReboot()
        ' With no backup folder the first restore must fail; the second has a backup but a wrong
        ' password; the unchanged telnet log length shows that neither one rebooted.
        If Directory.Exists(Backup) Then Directory.Delete(Backup, True)
        Dim Commands As Integer = Box.TelnetLog().Length
        Using f As PPSave.Form1 = Box.Open()
            Assert.Equal({"Error"}, Stands.Answer(DialogResult.Yes, AddressOf f.Button4.PerformClick))
            CopyBoxToBackup()
            f.passord.Text = "wrong"
            Assert.Equal({"Error"}, Stands.Answer(DialogResult.Yes, AddressOf f.Button4.PerformClick))
        End Using
        Assert.Equal(Commands, Box.TelnetLog().Length)
    End Sub

    <Fact>
    Public Sub RestoreGoesPastAMissingBouquetListAndTakesLongOnes()
        CopyBoxToBackup()
        ' Fifty-one lines that each name userbouquet.2.tv make a long bouquet list.
        File.WriteAllText(Path.Combine(Backup, "long.epl"), String.Concat(Enumerable.Repeat("#SERVICE: 4097:7:0:0:0:0:0:0:0:0:/" & Enigma & "userbouquet.2.tv" & vbLf, 51)))
        File.WriteAllText(Path.Combine(Backup, "userbouquet.2.tv"), "#NAME Changed" & vbLf)
        Dim Ini As String = Path.Combine(Box.Web, "PPSave.ini")
        ' Form1 fetches this ini at start, so Parse2 now names a list missing from the backup and
        ' Parse3 the long one.
        File.WriteAllText(Ini, File.ReadAllText(Ini).Replace("Parse2=userbouquets.radio.epl", "Parse2=none.epl").Replace("Parse3=userbouquets.tv.epl", "Parse3=long.epl"))
        Try
            Using f As PPSave.Form1 = Box.Open()
                ' The missing list gives one Error, yet the restore goes on to Information and
                ' still sends the changed bouquet.
                Assert.Equal({"Error", "Information"}, Stands.Answer(DialogResult.No, AddressOf f.Button4.PerformClick))
            End Using
            Assert.Equal("#NAME Changed" & vbLf, File.ReadAllText(Box.BoxFile(Enigma & "userbouquet.2.tv")))
        Finally
            ' Overwrite is needed here because the edited ini still exists.
            File.Copy(Path.Combine(Box.Stubs, "web", "PPSave.ini"), Ini, True)
        End Try
    End Sub

    <Fact>
    Public Sub ChosenLanguageIsShownAtTheNextStart()
        Using f As PPSave.Form1 = Box.Open()
            ' Choosing Norsk shows one Information dialog.
            Assert.Equal({"Information"}, Stands.Answer(DialogResult.OK, Sub() f.ComboBox3.SelectedIndex = 1))
        End Using
        ' Open(False) keeps the PPSave.conf the previous start left, so the saved language is what
        ' sets the index and captions.
        Using f As PPSave.Form1 = Box.Open(False)
            Assert.Equal(1, f.ComboBox3.SelectedIndex)
            Assert.Equal("Sikkerhetskopi (hent oppsett)", f.Button3.Text)
        End Using
    End Sub

    <Fact>
    Public Sub BoxSettingsAreKeptForTheNextStart()
        Using f As PPSave.Form1 = Box.Open()
            ' These values are read back at the next start without a fresh PPSave.conf, so Form1
            ' must have stored them by the time it is disposed.
            f.logon.Text = "admin"
            f.passord.Text = "secret"
        End Using
        Using f As PPSave.Form1 = Box.Open(False)
            Assert.Equal({"127.0.0.1", "admin", "secret"}, {f.ip.Text, f.logon.Text, f.passord.Text})
        End Using
    End Sub

    <Fact>
    Public Sub FtpClientListsMakesRenamesAndRemoves()
        Dim Errors As New List(Of String)
        Dim Ftp As PPSave.cFTP = LogIn(Errors)
        Assert.True(Ftp.FolderOp("/tmp/new"))
        Assert.True(Directory.Exists(Box.BoxFile("tmp/new")))
        ' Passing False removes the folder that the default call created.
        Assert.True(Ftp.FolderOp("/tmp/new", False))
        Assert.False(Directory.Exists(Box.BoxFile("tmp/new")))
        File.WriteAllText(Box.BoxFile("tmp/old.txt"), "x")
        Assert.True(Ftp.RenameFile("/tmp/old.txt", "/tmp/renamed.txt"))
        ' The listing entry has a space before the name, which keeps the match from taking a
        ' longer name that ends the same way.
        Assert.Contains(" renamed.txt", Ftp.DirList("/tmp"))
        Assert.True(Ftp.DeleteFile("/tmp/renamed.txt"))
        Assert.False(File.Exists(Box.BoxFile("tmp/renamed.txt")))
        Ftp.Close()
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub FtpClientMovesWholeFilesAndStopsAtMissingPaths()
        Dim Errors As New List(Of String)
        Dim Ftp As PPSave.cFTP = LogIn(Errors)
        Dim Data As Byte() = Enumerable.Range(0, 100000).Select(Function(i) CByte(i Mod 251)).ToArray()
        File.WriteAllBytes(Box.BoxFile("tmp/data.bin"), Data)
        Dim Copy As String = Path.Combine(Box.Work, "data.bin")
        ' Size 0 reads until the server closes the data connection, as does a size that is too big.
        For Each Size As Long In {0, Data.Length + 10}
            ' Within fails the test instead of letting a transfer that never ends hang it.
            Within(Sub() Ftp.FtpGetFile("/tmp/data.bin", Copy, Size))
            Assert.Equal(Data, File.ReadAllBytes(Copy))
        Next
        Assert.Contains(" data.bin", Ftp.FileDet("/tmp/data.bin"))
        ' FtpCommand returns the server's reply text, here code 200.
        Assert.StartsWith("200 ", Ftp.FtpCommand("NOOP"))
        Assert.Empty(Errors)
        ' Each call on a missing path returns Nothing and raises one error, so the four calls give
        ' exactly four messages, and the failed get leaves no local file.
        Within(Sub() Assert.Null(Ftp.FtpGetFile("/tmp/missing", Path.Combine(Box.Work, "missing"), 0)))
        Within(Sub() Assert.Null(Ftp.FileDet("/tmp/missing")))
        Within(Sub() Assert.Null(Ftp.DirList("/tmp/missing")))
        Within(Sub() Assert.Null(Ftp.FtpPutFile(Copy, "/missing/data.bin", Data.Length)))
        Assert.False(File.Exists(Path.Combine(Box.Work, "missing")))
        Assert.Equal(4, Errors.Count)
        Ftp.Close()
    End Sub
End Class
