' One test a job of the program, through Form1 as a user drives it, against the stand-ins.
<Collection("Stands")>
Public Class JobTests
    Private ReadOnly Box As Stands
    Private ReadOnly Backup As String = Path.Combine(Stands.ExePath, "backup")
    Private Const Enigma As String = "var/tuxbox/config/enigma/"

    Public Sub New(ByVal Box As Stands)
        Me.Box = Box
    End Sub

    <Fact>
    Public Sub StartFetchesTheUpdateAndFillsCaptionsAndLists()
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
            Assert.Equal("Sends install.sh to /tmp; run the script Install to install it", f.StatusBarPanel1.Text)
            Assert.Empty(Stands.Answer(DialogResult.OK, AddressOf f.Button1.PerformClick))
            Assert.True(f.GroupBox4.Visible)
        End Using
        Assert.Equal(File.ReadAllBytes(Path.Combine(Box.Web, "install.sh")), File.ReadAllBytes(Box.BoxFile("tmp/install.sh")))
    End Sub

    <Fact>
    Public Sub TaskWhoseDownloadFailsSendsNothing()
        Dim Sent As String = Box.BoxFile("var/tuxbox/config/satellites.xml")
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
            File.Copy(Path.Combine(Box.Stubs, "web", "satellites.xml"), Path.Combine(Box.Web, "satellites.xml"))
        End Try
    End Sub

    <Fact>
    Public Sub ImageGoesToRootCramfsAndAnEmptyChoiceSendsNothing()
        Dim Image As String = Path.Combine(Box.Work, "image.cramfs")
        File.WriteAllBytes(Image, Enumerable.Range(0, 70000).Select(Function(i) CByte(i Mod 251)).ToArray())
        Using f As PPSave.Form1 = Box.Open()
            f.MenuItem3.PerformClick()
            Assert.Equal({"Choose the image to send"}, Stands.Answer(DialogResult.Cancel, AddressOf f.Button2.PerformClick))
            Assert.False(File.Exists(Box.BoxFile("tmp/root.cramfs")))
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
            Assert.Empty(Stands.Answer(DialogResult.OK, AddressOf f.Button7.PerformClick))
            Assert.InRange(Clock.ElapsedMilliseconds, 2000 + 2 * 1000, 60000)
        End Using
        Assert.Equal({"sync", "killall -9 enigma"}, Box.TelnetLog().Skip(Commands))
    End Sub

    <Fact>
    Public Sub BackupFetchesTheListedFilesAndTheirBouquets()
        If Directory.Exists(Backup) Then Directory.Delete(Backup, True)
        Using f As PPSave.Form1 = Box.Open()
            Assert.Empty(Stands.Answer(DialogResult.OK, AddressOf f.Button3.PerformClick))
        End Using
        Dim Names As String() = {"config", "services", "userbouquets.file.epl", "userbouquets.radio.epl", "userbouquets.tv.epl",
                                 "userbouquet.1.file", "userbouquet.1.radio", "userbouquet.1.tv", "userbouquet.2.tv"}
        Assert.Equal(Names.OrderBy(Function(n) n), Directory.GetFiles(Backup).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
        For Each Name As String In Names
            Assert.Equal(File.ReadAllBytes(Box.BoxFile(Enigma & Name)), File.ReadAllBytes(Path.Combine(Backup, Name)))
        Next
    End Sub

    <Fact>
    Public Sub RestoreSendsTheBackupAndRebootsOnYes()
        Directory.CreateDirectory(Backup)
        For Each Name As String In Directory.GetFiles(Box.BoxFile(Enigma))
            File.Copy(Name, Path.Combine(Backup, Path.GetFileName(Name)), True)
        Next
        File.WriteAllText(Path.Combine(Backup, "userbouquet.2.tv"), "#NAME Changed" & vbLf)
        Using f As PPSave.Form1 = Box.Open()
            Assert.Equal({"Information"}, Stands.Answer(DialogResult.Yes, AddressOf f.Button4.PerformClick))
        End Using
        Assert.Equal("#NAME Changed" & vbLf, File.ReadAllText(Box.BoxFile(Enigma & "userbouquet.2.tv")))
        Assert.Equal("reboot", Box.TelnetLog().Last())
    End Sub

    <Fact>
    Public Sub RestoreWithNoBackupShowsTheErrorAndDoesNotReboot()
        If Directory.Exists(Backup) Then Directory.Delete(Backup, True)
        Dim Commands As Integer = Box.TelnetLog().Length
        Using f As PPSave.Form1 = Box.Open()
            Assert.Equal({"Error"}, Stands.Answer(DialogResult.Yes, AddressOf f.Button4.PerformClick))
        End Using
        Assert.Equal(Commands, Box.TelnetLog().Length)
    End Sub

    <Fact>
    Public Sub ChosenLanguageIsShownAtTheNextStart()
        Using f As PPSave.Form1 = Box.Open()
            Assert.Equal({"Information"}, Stands.Answer(DialogResult.OK, Sub() f.ComboBox3.SelectedIndex = 1))
        End Using
        Using f As PPSave.Form1 = Box.Open(False)
            Assert.Equal(1, f.ComboBox3.SelectedIndex)
            Assert.Equal("Sikkerhetskopi (hent oppsett)", f.Button3.Text)
        End Using
    End Sub

    <Fact>
    Public Sub BoxSettingsAreKeptForTheNextStart()
        Using f As PPSave.Form1 = Box.Open()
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
        Dim Ftp As New PPSave.cFTP("127.0.0.1", 21)
        AddHandler Ftp.ErrorOccured, Sub(Code, Message) Errors.Add(Message)
        Ftp.IdVerify("root", "dreambox")
        Assert.True(Ftp.FolderOp("/tmp/new"))
        Assert.True(Directory.Exists(Box.BoxFile("tmp/new")))
        Assert.True(Ftp.FolderOp("/tmp/new", False))
        Assert.False(Directory.Exists(Box.BoxFile("tmp/new")))
        File.WriteAllText(Box.BoxFile("tmp/old.txt"), "x")
        Assert.True(Ftp.RenameFile("/tmp/old.txt", "/tmp/renamed.txt"))
        Assert.Contains(" renamed.txt", Ftp.DirList("/tmp"))
        Assert.True(Ftp.DeleteFile("/tmp/renamed.txt"))
        Assert.False(File.Exists(Box.BoxFile("tmp/renamed.txt")))
        Ftp.Close()
        Assert.Empty(Errors)
    End Sub
End Class
