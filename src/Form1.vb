Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Net
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows-generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Declared WithEvents so that the Transferring event of a cFTP assigned here is routed to
    ''' oFTP_Transferring. The transfer routines below create their own local cFTP objects, so they
    ''' update the progress bar by calling oFTP_Transferring directly.
    ''' </summary>
    Private WithEvents oFTP As cFTP

    ''' <summary>
    ''' Entry point; Windows Forms needs a single-threaded apartment for dialogs such as
    ''' OpenFileDialog1.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub
#End Region
#Region " Varaiables, constants & others"

    Dim Quit As Boolean = False
    Private Const CopyrightText As String = "(c) April 2004"
    ''' <summary>
    ''' Used when a menu item opens one of the panels; Min_WindowHeight is the compact height at
    ''' start-up, which leaves the panel area below the buttons out of view.
    ''' </summary>
    Private Const WindowHeight As Int32 = 382 ' Height with scripts
    Private Const Min_WindowHeight As Int32 = 268 ' Height without scripts
    ''' <summary>
    ''' Fixes the number of command columns in ScriptArray (keys Cmd1..Cmd20) and the number of
    ''' steps DoScript walks for any script, even when most lines are empty.
    ''' </summary>
    Private Const MaxScriptLine As Int32 = 20 ' Max script lines

    ''' <summary>
    ''' BaseDirectory ends with a path separator, so the file and folder names below are appended
    ''' without adding one.
    ''' </summary>
    Dim ExePath As String = System.AppDomain.CurrentDomain.BaseDirectory
    Dim Filename As String = ExePath & "PPSave.ini"   ' General ini-file
    Dim ConfigFile As String = ExePath & "PPSave.conf" ' Config ini-file
    Dim BackupFolder As String = ExePath & "backup\" ' Backup Folder   
    Dim MyIni As New IniFile
    ''' <summary>
    ''' Resized in Form1_Load to (Scripts, MaxScriptLine): column 0 holds the script name and
    ''' columns 1..20 its command lines; row 0 stays empty, so a ComboBox2 index plus 1 selects the
    ''' row.
    ''' </summary>
    Dim ScriptArray(0, 0) As String
    ''' <summary>
    ''' Resized in Form1_Load to (Tasks, 5) with columns Name, Adress, Destination, Temp,
    ''' Description, Command; row 0 is never filled, which is why every lookup uses
    ''' ComboBox1.SelectedIndex + 1.
    ''' </summary>
    Dim TaskArray(0, 0) As String

    ''' <summary>
    ''' Holds the translated texts for the chosen language in slots 0..30; handlers elsewhere rely
    ''' on fixed slots, for example 5/6 busy and idle status, 7/8 error texts, 9 the yes/no
    ''' question, 16 the link opened by the picture, 23 the update notice and 29 the missing-file
    ''' message.
    ''' </summary>
    Dim LangArray(50) As String
    Dim Langs As Int32 = 0
    ''' <summary>
    ''' Rebuilt by ParseTextFile each time it is called: slot 0 is unused, and UBound gives the
    ''' number of names found, so callers loop from 1 to UBound.
    ''' </summary>
    Dim Bouquets(50) As String
    Dim lngMS As Long 'Milliseconds
    Dim lngS As Long 'Seconds
    Dim lngBytesTransferred As Long
    Dim lngSize As Long
#End Region
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form starts narrow and at the compact height; the panels become visible only
            ' after a menu item enlarges the window.
            Me.Width = 306
            Me.Height = Min_WindowHeight

            ' Setting places for hidden buttons
            GroupBox1.Left = 0
            ' All five group boxes share the same position, so they overlap and Disable_GroupBox
            ' plus one Visible = True decides which panel is seen.
            GroupBox1.Top = 192
            GroupBox2.Left = 0
            GroupBox2.Top = 192
            GroupBox3.Left = 0
            GroupBox3.Top = 192
            GroupBox4.Left = 0
            GroupBox4.Top = 192
            GroupBox5.Left = 0
            GroupBox5.Top = 192
            ' Retrieving information from config file
            ip.Text = MyIni.ReadString("DREAMBOX", "IP", "192.168.0.24", ConfigFile)
            logon.Text = MyIni.ReadString("DREAMBOX", "User", "root", ConfigFile)
            passord.Text = MyIni.ReadString("DREAMBOX", "Pass", "dreambox", ConfigFile)
            ' Downloading update-file if new update is avaiable
            DownloadUpdate()
            ' Reading languages
            Dim Lang As Int32 = MyIni.ReadInteger("DREAMBOX", "Lang", 1, ConfigFile)
            ' DownloadUpdate runs before this, so when it succeeds, the languages, tasks and
            ' scripts below are read from the newly downloaded PPSave.ini; if it fails, it shows
            ' its own error box and the existing file is read.
            Langs = MyIni.ReadInteger("TRANSLATION", "Value", 1, Filename)
            For i As Integer = 1 To Langs
                ComboBox3.Items.Add(MyIni.ReadString("TRANSLATION" + Trim(Str(i)), "Name", "", Filename))
            Next
            ' Setting the index raises ComboBox3_SelectedIndexChanged, but LangArray(23) has not
            ' been read yet, so Trim of the unset slot gives "" and no notice appears during
            ' start-up. A stored Lang outside 1..Langs throws here and jumps to the Catch,
            ' skipping all translation, task and script loading.
            ComboBox3.SelectedIndex = Lang - 1
            ' Reading one translation
            LangArray(0) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_100", "", Filename)    'DeskTop Location
            ' Array slots do not follow the key numbers (slot 4 holds DB_105, slot 10 holds
            ' DB_106), so a new text must get a free slot here and be used by that slot number
            ' elsewhere.
            LangArray(1) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_101", "", Filename)    'DreamBox Location
            LangArray(2) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_102", "", Filename)    'Kongfig Location
            LangArray(3) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_103", "", Filename)    'Get Config
            LangArray(4) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_105", "", Filename)    'Send Config
            LangArray(5) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_110", "", Filename)    'DB IP address
            LangArray(6) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_111", "", Filename)    'DB Logon
            LangArray(7) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_900", "", Filename)    'Error
            LangArray(8) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_910", "", Filename)    'Error Tekst
            LangArray(9) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_200", "", Filename)    'Ønsker du å Avslutte Enigma?
            LangArray(10) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_106", "", Filename)    'DeskTop Location:
            LangArray(11) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_112", "", Filename)   'File Transfer to Dreambox
            LangArray(12) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_113", "", Filename)   'Script Input on Dreambox
            LangArray(13) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_107", "", Filename)   'Task
            LangArray(14) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_108", "", Filename)   'Enigma Config
            LangArray(15) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_109", "", Filename)   'Overføring av file fullført
            LangArray(16) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_114", "", Filename)   'Updates URL
            LangArray(17) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_115", "", Filename)   'Run Program on Dreambox
            LangArray(18) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_116", "", Filename)   'About
            LangArray(19) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_120", "", Filename)   'Enable EPL File
            LangArray(20) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_121", "", Filename)   'Script Name
            LangArray(21) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_122", "", Filename)   'Execute script
            LangArray(22) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_911", "", Filename)  'Error when uploading cramfs
            LangArray(23) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_123", "", Filename)  'INFORMATION FOR NEW UPDATE
            LangArray(24) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_124", "", Filename)  'Download Config
            LangArray(25) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_125", "", Filename)  'Exit
            LangArray(26) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_126", "", Filename)  'Settings
            LangArray(27) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_127", "", Filename)  'DownLoad Config
            LangArray(28) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_128", "", Filename)  'Upload Config
            LangArray(29) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_912", "", Filename)  'Directory or Files not Found
            LangArray(30) = MyIni.ReadString("TRANSLATION" + Trim(Str(Lang)), "DB_129", "", Filename)  'About
            ' Setting up language text
            Label1.Text = LangArray(0)
            Label3.Text = LangArray(1)
            Label2.Text = LangArray(2)
            Label4.Text = LangArray(10)
            Label5.Text = LangArray(17)
            Label6.Text = LangArray(20)
            Label7.Text = LangArray(26)
            Button1.Text = LangArray(3)
            Button2.Text = LangArray(4)
            Button3.Text = LangArray(27)
            Button4.Text = LangArray(28)
            MainMenu1.MenuItems(0).Text = LangArray(13)
            MainMenu1.MenuItems(1).Text = LangArray(18)
            MainMenu1.MenuItems(0).MenuItems(0).Text = LangArray(14)
            MainMenu1.MenuItems(0).MenuItems(1).Text = LangArray(19)
            MainMenu1.MenuItems(0).MenuItems(2).Text = LangArray(24)
            MainMenu1.MenuItems(0).MenuItems(4).Text = LangArray(30)
            MainMenu1.MenuItems(0).MenuItems(6).Text = LangArray(25)
            Button7.Text = LangArray(21)
            GroupBox1.Text = LangArray(11)
            GroupBox2.Text = LangArray(12)
            GroupBox4.Text = LangArray(19)
            GroupBox5.Text = LangArray(25)
            OpenFileDialog1.Title = LangArray(10)
            ' Reading Task file
            Dim Tasks As Int32 = MyIni.ReadInteger("TASKS", "Value", 0, Filename)
            ' A TASKS Value of 0 gives a one-row array that has only the unused row 0, and the
            ' loop below adds nothing to ComboBox1.
            ReDim TaskArray(Tasks, 5)
            For i As Integer = 1 To Tasks
                TaskArray(i, 0) = MyIni.ReadString("TASK" + Trim(Str(i)), "Name", "", Filename)
                TaskArray(i, 1) = MyIni.ReadString("TASK" + Trim(Str(i)), "Adress", "", Filename)
                TaskArray(i, 2) = MyIni.ReadString("TASK" + Trim(Str(i)), "Destination", "", Filename)
                TaskArray(i, 3) = MyIni.ReadString("TASK" + Trim(Str(i)), "Temp", "", Filename)
                TaskArray(i, 4) = MyIni.ReadString("TASK" + Trim(Str(i)), "Description", "", Filename)
                TaskArray(i, 5) = MyIni.ReadString("TASK" + Trim(Str(i)), "Command", "", Filename)
                ComboBox1.Items.Add(TaskArray(i, 0))
            Next i
            ' Reading script files
            Dim Scripts As Int32 = MyIni.ReadInteger("SCRIPTS", "Value", 0, Filename)
            ' Every script gets all 20 command slots; missing Cmd keys read as "" and DoScript
            ' skips them.
            ReDim ScriptArray(Scripts, MaxScriptLine)
            For i As Integer = 1 To Scripts
                ScriptArray(i, 0) = MyIni.ReadString("SCRIPT" + Trim(Str(i)), "Name", "", Filename)
                For j As Int32 = 1 To MaxScriptLine
                    ScriptArray(i, j) = MyIni.ReadString("SCRIPT" + Trim(Str(i)), "Cmd" + Trim(Str(j)), "", Filename)
                Next
                ComboBox2.Items.Add(ScriptArray(i, 0))
            Next
        Catch ex As Exception
            ' Any failure while loading ends all loading at that point; if it happens before slot
            ' 7 is read, the box shows only the file name.
            MsgBox(LangArray(7) + vbCrLf + "Filename: " + Filename)
        End Try
        If ComboBox1.Items.Count > 0 Then ComboBox1.SelectedIndex = 0
        If ComboBox2.Items.Count > 0 Then ComboBox2.SelectedIndex = 0
        StatusBarPanel1.Text = CopyrightText

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' The combo position plus 1 gives the TaskArray row, and column 4 is the description; for
        ' example, the first entry shows TaskArray(1, 4).
        StatusBarPanel1.Text = TaskArray(ComboBox1.SelectedIndex + 1, 4)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ComboBox1.Enabled = False ' Disable Combobox
        DisableALL()            ' Disable all buttons
        Try
            ' Runs a task in two transfers: the file at the task's Adress is downloaded to ExePath
            ' + Temp, and that local copy is sent by FTP to Destination + Temp on the box, so
            ' Destination must end with a separator.
            If DownloadFile(TaskArray(ComboBox1.SelectedIndex + 1, 1), ExePath + TaskArray(ComboBox1.SelectedIndex + 1, 3)) Then
                UploadFile(ip.Text, ExePath + TaskArray(ComboBox1.SelectedIndex + 1, 3), TaskArray(ComboBox1.SelectedIndex + 1, 2) + TaskArray(ComboBox1.SelectedIndex + 1, 3), logon.Text, passord.Text)

                ' The Command column selects what follows the upload: empty does nothing, "SETUP"
                ' in any letter case opens a panel, and any other text is sent to the box after
                ' the user confirms.
                If TaskArray(ComboBox1.SelectedIndex + 1, 5) = "" Then
                    'Nothing
                ElseIf TaskArray(ComboBox1.SelectedIndex + 1, 5).ToUpper = "SETUP" Then
                    ' Reuses the menu handler to enlarge the window and show GroupBox4.
                    MenuItem4_Click(sender, e)
                Else
                    ' The four-argument UploadFile overload sends the command text over port 23
                    ' after the login lines; it does not transfer a file.
                    If MsgBox(LangArray(9), vbYesNo, "Question") = MsgBoxResult.Yes Then
                        UploadFile(ip.Text, TaskArray(ComboBox1.SelectedIndex + 1, 5), logon.Text, passord.Text)
                    End If
                End If

            Else
                MsgBox(LangArray(8), Microsoft.VisualBasic.MsgBoxStyle.Information, "Error")
            End If
        Catch

            MsgBox(LangArray(22), Microsoft.VisualBasic.MsgBoxStyle.Information, "Error")
        End Try
        EnableALL()
        ComboBox1.Enabled = True
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        OpenFileDialog1.ShowDialog()
        ' Continues only when the dialog has a file name set.
        If (Trim(OpenFileDialog1.FileName) <> "") Then
            DisableALL()
            ' The chosen file is always stored under the fixed remote name /tmp/root.cramfs,
            ' whatever its local name.
            If UploadFile(ip.Text, OpenFileDialog1.FileName, "/tmp/root.cramfs", logon.Text, passord.Text) Then
                MsgBox(LangArray(15), MsgBoxStyle.OkOnly, "Information")
            End If
            StatusBarPanel2.Text = LangArray(6)
            EnableALL()
        End If
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        DisableALL()
        ' With no script selected, SelectedIndex is -1, so row 0, which has no commands, is run
        ' and DoScript only logs in.
        DoScript(ip.Text, ComboBox2.SelectedIndex + 1, logon.Text, passord.Text)
        EnableALL()
    End Sub

#Region " Functions"
    ''' <summary>
    ''' Credentials are set only when both user name and password are given; the callers in this
    ''' form pass neither. Any failure shows LangArray(8) here and returns False, and the WebClient
    ''' is disposed in every case.
    ''' </summary>
    Private Function DownloadFile(ByVal uri As String, ByVal destFile As String, Optional ByVal username As String = Nothing, Optional ByVal pwd As String = Nothing) As Boolean
        Dim wc As New WebClient
        Try
            If Not (username Is Nothing) AndAlso Not (pwd Is Nothing) Then
                wc.Credentials = New System.Net.NetworkCredential(username, pwd)
            End If
            wc.DownloadFile(uri, destFile)
            Return True
        Catch e As Exception
            MsgBox(LangArray(8), Microsoft.VisualBasic.MsgBoxStyle.Information, "Error")

            Return False
        Finally
            wc.Dispose()
            wc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends one local file over FTP on port 21 and returns True on success. A missing source file
    ''' makes GetFileSize throw before the transfer, which ends in the error box and False.
    ''' </summary>
    Private Function UploadFile(ByVal ip As String, ByVal sourceFile As String, ByVal destFile As String, ByVal username As String, ByVal pwd As String) As Boolean
        Dim File As New cFTP(ip, 21)
        Try

            If Not IsNothing(File) Then
                File.IdVerify(username, pwd)
                ' IdVerify does not stop on a failed login by itself here, so the Connected check
                ' turns that case into an exception and the Catch branch.
                If Not File.Connected Then Throw New IOException("No FTP connection to " & ip)
                File.FtpPutFile(sourceFile, destFile, GetFileSize(sourceFile))
            End If
            If Not IsNothing(File) Then
                File.Close()
                File = Nothing
            End If
            UploadFile = True
        Catch e As Exception
            If Not IsNothing(File) Then
                File.Close()
                File = Nothing
            End If
            MsgBox(LangArray(8), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Error")
            UploadFile = False
        End Try
    End Function

    ''' <summary>
    ''' Overload with four arguments: it opens port 23 and sends user name, password and one command
    ''' line in that order, spaced 500 ms apart, then closes. The wait times are its only pacing;
    ''' replies are not read.
    ''' </summary>
    Private Function UploadFile(ByVal ip As String, ByVal FTPcommand As String, ByVal username As String, ByVal pwd As String) As Boolean
        Dim File As New cFTP(ip, 23)
        Try

            If Not IsNothing(File) Then
                File.FtpCommand(username)
                System.Threading.Thread.Sleep(500)
                File.FtpCommand(pwd)
                System.Threading.Thread.Sleep(500)
                File.FtpCommand(FTPcommand)
                System.Threading.Thread.Sleep(500)
            End If
            If Not IsNothing(File) Then
                File.Close()
                File = Nothing
            End If
            UploadFile = True
        Catch e As Exception
            If Not IsNothing(File) Then
                File.Close()
                File = Nothing
            End If
            MsgBox(LangArray(8), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Error")
            UploadFile = False
        End Try
    End Function

    Public Sub RebootDB()
        ' Same login sequence as DoScript but without a Try, so a connection error reaches the
        ' caller; it ends by sending reboot and waiting one second before closing.
        Dim File As New cFTP(ip.Text, 23)
        If Not IsNothing(File) Then
            File.FtpCommand(logon.Text)
            System.Threading.Thread.Sleep(500)
            File.GetResponse()
            File.FtpCommand(passord.Text)
            System.Threading.Thread.Sleep(500)
            File.GetResponse()
            File.FtpCommand("reboot")
            System.Threading.Thread.Sleep(1000)
        End If
        If Not IsNothing(File) Then
            File.Close()
            File = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Logs in on port 23 and sends the non-empty lines of script row i in column order 1..20. The
    ''' progress bar moves one step per slot, including empty slots. Each sent line is followed by a
    ''' one-second wait, so a script with 20 lines takes at least 20 seconds plus the login waits.
    ''' </summary>
    Public Function DoScript(ByVal ip As String, ByVal i As Int32, ByVal username As String, ByVal pwd As String) As Boolean
        Dim File As New cFTP(ip, 23)
        Try
            If Not IsNothing(File) Then
                Dim FTPstr As String
                File.FtpCommand(username)
                System.Threading.Thread.Sleep(500)
                File.GetResponse()
                File.FtpCommand(pwd)
                System.Threading.Thread.Sleep(500)
                File.GetResponse()
                ' The progress bar is driven directly with step counts; 0 of 20 resets it before
                ' the first line.
                oFTP_Transferring(0, MaxScriptLine)
                For j As Integer = 1 To MaxScriptLine
                    FTPstr = File.FTPResponse
                    oFTP_Transferring(j, MaxScriptLine)
                    ' Lines that are empty or hold only spaces are skipped without the one-second
                    ' wait.
                    If Trim(ScriptArray(i, j)) <> "" Then
                        ' InStr returns a position, so any line containing PAUSE in any letter
                        ' case is treated as a delay rather than sent; with Option Strict Off a
                        ' non-zero position counts as True.
                        If InStr(ScriptArray(i, j).ToUpper, "PAUSE") Then
                            ' The delay is the text after the first space. For "PAUSE 2000", k is
                            ' 6, Substring(6) gives "2000", and the wait is 2000 ms plus the
                            ' normal 1000 ms. A line with no space or a non-numeric remainder
                            ' throws in CLng and ends the script with the error box.
                            Dim k As Long = InStr(ScriptArray(i, j), " ")
                            Threading.Thread.Sleep(CLng(ScriptArray(i, j).Substring(k).Trim))
                        Else
                            File.FtpCommand(ScriptArray(i, j).Trim)
                        End If
                        System.Threading.Thread.Sleep(1000)
                    End If
                Next
            End If
            If Not IsNothing(File) Then
                File.Close()
                File = Nothing
            End If
            DoScript = True
        Catch e As Exception
            If Not IsNothing(File) Then
                File.Close()
                File = Nothing
            End If
            MsgBox(LangArray(8), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Error")
            DoScript = False
        Finally
            ' File is set to Nothing after every Close above, so this Close runs only if the
            ' object is still held.
            If Not (File Is Nothing) Then
                File.Close()
                File = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' FileInfo.Length throws FileNotFoundException when the file does not exist; the callers rely
    ''' on their own Catch blocks for that.
    ''' </summary>
    Private Function GetFileSize(ByVal Filename As String) As Long
        Dim fi As New FileInfo(Filename)
        Return fi.Length
    End Function
#End Region
    ''' <summary>
    ''' Serves both as the handler for cFTP progress events and as a step counter called directly
    ''' with (done, total).
    ''' </summary>
    Private Sub oFTP_Transferring(ByVal intTransferred As Integer, ByVal intTotalFile As Integer) Handles oFTP.Transferring
        Try
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = intTotalFile
            ' Raises the maximum when the value overshoots, since Value must stay within
            ' Minimum..Maximum; for example, 25 of 20 sets Maximum to 25.
            If intTransferred > intTotalFile Then
                ProgressBar1.Maximum = intTransferred
            End If
            ProgressBar1.Value = intTransferred
            ProgressBar1.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' Slot 16 is the translated update address from the ini; it is passed to Process.Start, so
        ' it opens with the system's default handler.
        Diagnostics.Process.Start(LangArray(16))
    End Sub
    ''' <summary>
    ''' Called before every long transfer; EnableALL must follow on every path so the buttons come
    ''' back, and the callers place it after their Try blocks.
    ''' </summary>
    Public Sub DisableALL()
        StatusBarPanel2.Text = LangArray(5)
        ProgressBar1.Visible = True
        Button1.Enabled = False
        Button2.Enabled = False
        Button3.Enabled = False
        Button4.Enabled = False
        Button7.Enabled = False
    End Sub
    Public Sub EnableALL()
        StatusBarPanel2.Text = LangArray(6)
        ProgressBar1.Visible = False
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Enabled = True
        Button4.Enabled = True
        Button7.Enabled = True
    End Sub

    ''' <summary>
    ''' Hides every panel so that the caller can show exactly one.
    ''' </summary>
    Public Sub Disable_GroupBox()
        GroupBox1.Visible = False
        GroupBox2.Visible = False
        GroupBox3.Visible = False
        GroupBox4.Visible = False
        GroupBox5.Visible = False
    End Sub
    Private Sub ComboBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox3.SelectedIndexChanged
        ' Shows the update notice when the language changes; the new language is only stored and
        ' read elsewhere, since this form reads LangArray only in Form1_Load.
        If Trim(LangArray(23)) <> "" Then MsgBox(LangArray(23), MsgBoxStyle.OkOnly, "Information")
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        ' Each menu handler follows the same steps: enlarge the window, hide all panels and show
        ' one. This one shows GroupBox2.
        Me.Height = WindowHeight
        Disable_GroupBox()
        GroupBox2.Visible = True
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Me.Height = WindowHeight
        Disable_GroupBox()
        GroupBox4.Visible = True
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Me.Height = WindowHeight
        Disable_GroupBox()
        GroupBox1.Visible = True
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Height = WindowHeight
        Disable_GroupBox()
        GroupBox3.Visible = True
    End Sub

    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        Me.Height = WindowHeight
        Disable_GroupBox()
        GroupBox5.Visible = True
    End Sub

    ''' <summary>
    ''' Reads a local list file and collects into Bouquets the text after the last "/" of each line
    ''' that contains one; lines without "/" are ignored. A missing file or folder shows
    ''' LangArray(29) and leaves Bouquets with no entries.
    ''' </summary>
    Private Function ParseTextFile(ByVal ParseFile As String)
        Dim objReader As StreamReader
        Dim ii As Integer
        Dim Parser As String
        ' The reset happens before the file is opened, so when opening fails, UBound(Bouquets) is
        ' 0 and the callers' loops run zero times.
        ReDim Bouquets(0)
        Try
            ' Collapses doubled backslashes; for example, "C:\app\\backup\x.epl" becomes
            ' "C:\app\backup\x.epl".
            ParseFile = Replace(ParseFile, "\\", "\")
            objReader = File.OpenText(ParseFile)
        Catch e As FileNotFoundException
            If Not objReader Is Nothing Then objReader.Close()
            objReader = Nothing
            MsgBox(LangArray(29), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Error")
            Return False
        Catch e As DirectoryNotFoundException
            If Not objReader Is Nothing Then objReader.Close()
            objReader = Nothing
            MsgBox(LangArray(29), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Error")
            Return False
        End Try
        ii = 0
        ' Peek returns -1 at end of stream, so the loop reads every remaining line.
        Do While objReader.Peek() <> -1
            Parser = objReader.ReadLine()
            If InStr(Parser, "/") > 0 Then
                ii = ii + 1
                ReDim Preserve Bouquets(ii)
                ' InStrRev gives the 1-based position of the last "/", which equals the 0-based
                ' index just after it. For "a/b/c.tv" the position is 4, and Substring(4) yields
                ' "c.tv".
                Bouquets(ii) = Parser.Substring(InStrRev(Parser, "/", -1, CompareMethod.Binary))
            End If
        Loop
        objReader.Close()
        objReader = Nothing
    End Function

    ''' <summary>
    ''' Fetches Path + File from the box into BackupFolder under the same name. The size comes from
    ''' a fixed slice of the FileDet text, 15 characters from character 28; CLng throws if that
    ''' slice is not numeric, which ends the whole backup in the caller's Catch.
    ''' </summary>
    Private Sub DownloadFromDB(ByVal oFTP As cFTP, ByVal Path As String, ByVal File As String)
        If Not IsNothing(oFTP) Then
            oFTP.IdVerify(logon.Text, passord.Text)
            Dim strTmp As String
            Dim lngFSize As Long
            strTmp = oFTP.FileDet(Path + File)
            lngFSize = CLng(Mid(strTmp, 28, 15))
            oFTP.FtpGetFile(Path + File, BackupFolder + File, lngFSize)
        End If
    End Sub
    ''' <summary>
    ''' Reverse of DownloadFromDB: it sends BackupFolder + File to Path + File, so the file must
    ''' already exist locally, normally from an earlier backup run.
    ''' </summary>
    Private Sub UpLoadToDB(ByVal oFTP As cFTP, ByVal Path As String, ByVal File As String)
        Dim lngFSize As Long
        If Not IsNothing(oFTP) Then
            oFTP.IdVerify(logon.Text, passord.Text)
            If Not oFTP.Connected Then Throw New IOException("No FTP connection to " & ip.Text)
            lngFSize = GetFileSize(BackupFolder + File)
            oFTP.FtpPutFile(BackupFolder + File, Path + File, lngFSize)
        End If
    End Sub
    ''' <summary>
    ''' Errors from MkDir, such as the folder already existing, are ignored, so this can be called
    ''' on every backup.
    ''' </summary>
    Private Sub MakeFolder(ByVal folder As String)
        Try
            MkDir(folder)
        Catch
        End Try

    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim strFile As String
        Dim i As Int32
        Dim objIni As New IniFile
        ' One cFTP object on port 21 is shared by every download in this run; DownloadFromDB
        ' repeats IdVerify before each file, and the connection is closed once in Finally.
        Dim oFTP As New cFTP(ip.Text, 21)
        DisableALL()
        MakeFolder(BackupFolder)
        Try
            Dim Files As Int32
            Dim Path As String = objIni.ReadString("BACKUP", "Path", "/var/tuxbox/config/enigma/", Filename)
            Files = objIni.ReadInteger("BACKUP", "Files", 0, Filename)
            ' Progress restarts for each stage: the fixed file list, then the names from each of
            ' the three list files.
            oFTP_Transferring(0, Files)
            For i = 1 To Files
                oFTP_Transferring(i, Files)
                strFile = objIni.ReadString("BACKUP", "File" + Trim(Str(i)), "", Filename)
                DownloadFromDB(oFTP, Path, strFile)
            Next
            ' The list file is parsed from BackupFolder, so it must already be there, either
            ' fetched by the loop above when it is named in the BACKUP File keys, or left from an
            ' earlier run; each name found is then fetched from the same remote Path.
            ParseTextFile(BackupFolder + objIni.ReadString("BACKUP", "Parse1", "userbouquets.file.epl", Filename))
            oFTP_Transferring(0, UBound(Bouquets))
            For i = 1 To UBound(Bouquets)
                oFTP_Transferring(i, UBound(Bouquets))
                DownloadFromDB(oFTP, Path, Bouquets(i))
            Next
            ParseTextFile(BackupFolder + objIni.ReadString("BACKUP", "Parse2", "userbouquets.radio.epl", Filename))
            oFTP_Transferring(0, UBound(Bouquets))
            For i = 1 To UBound(Bouquets)
                oFTP_Transferring(i, UBound(Bouquets))
                DownloadFromDB(oFTP, Path, Bouquets(i))
            Next
            ParseTextFile(BackupFolder + objIni.ReadString("BACKUP", "Parse3", "userbouquets.tv.epl", Filename))
            oFTP_Transferring(0, UBound(Bouquets))
            For i = 1 To UBound(Bouquets)
                oFTP_Transferring(i, UBound(Bouquets))
                DownloadFromDB(oFTP, Path, Bouquets(i))
            Next
        Catch ex As Exception
            MsgBox(LangArray(8), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Error")
        Finally
            If Not IsNothing(oFTP) Then
                oFTP.Close()
                oFTP = Nothing
            End If
            objIni = Nothing
        End Try
        EnableALL()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim strFile As String
        Dim i As Int32
        Dim RebootIsSelected As Boolean = False
        Dim objIni As New IniFile
        Dim oFTP As New cFTP(ip.Text, 21)

        DisableALL()
        Try
            Dim Files As Int32
            ' Uses the same BACKUP keys as Button3_Click, so the restore sends the same set of
            ' files that the backup fetched, naming the list entries from the local copies of the
            ' three list files.
            Dim Path As String = objIni.ReadString("BACKUP", "Path", "/var/tuxbox/config/enigma/", Filename)
            Files = objIni.ReadInteger("BACKUP", "Files", 0, Filename)
            oFTP_Transferring(0, Files)
            For i = 1 To Files
                oFTP_Transferring(i, Files)
                strFile = objIni.ReadString("BACKUP", "File" + Trim(Str(i)), "", Filename)
                UpLoadToDB(oFTP, Path, strFile)
            Next
            ParseTextFile(BackupFolder + objIni.ReadString("BACKUP", "Parse1", "userbouquets.file.epl", Filename))
            oFTP_Transferring(0, UBound(Bouquets))
            For i = 1 To UBound(Bouquets)
                oFTP_Transferring(i, UBound(Bouquets))
                UpLoadToDB(oFTP, Path, Bouquets(i))
            Next
            ParseTextFile(BackupFolder + objIni.ReadString("BACKUP", "Parse2", "userbouquets.radio.epl", Filename))
            oFTP_Transferring(0, UBound(Bouquets))
            For i = 1 To UBound(Bouquets)
                oFTP_Transferring(i, UBound(Bouquets))
                UpLoadToDB(oFTP, Path, Bouquets(i))
            Next
            ParseTextFile(BackupFolder + objIni.ReadString("BACKUP", "Parse3", "userbouquets.tv.epl", Filename))
            oFTP_Transferring(0, UBound(Bouquets))
            For i = 1 To UBound(Bouquets)
                oFTP_Transferring(i, UBound(Bouquets))
                UpLoadToDB(oFTP, Path, Bouquets(i))
            Next

            ' Asked only when every upload succeeded, since an exception skips to the Catch and
            ' leaves RebootIsSelected False.
            If MsgBox(LangArray(9), vbYesNo, "Information") = MsgBoxResult.Yes Then
                RebootIsSelected = True
            End If

        Catch ex As Exception
            MsgBox(LangArray(8), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Error")
        Finally
            If Not IsNothing(oFTP) Then
                oFTP.Close()
                oFTP = Nothing
            End If
            objIni = Nothing
        End Try
        EnableALL()
        ' Runs after the FTP connection is closed and the buttons are enabled again, and outside
        ' the Try, so any exception from RebootDB is not caught here.
        If RebootIsSelected Then RebootDB()
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        ' On success the program ends at once with End, so the new PPSave.ini takes effect at the
        ' next start through Form1_Load.
        If DownloadUpdate() Then
            MsgBox(LangArray(23), MsgBoxStyle.OkOnly, "Information")
            End
        End If
    End Sub
    ''' <summary>
    ''' The UPDATE Path is read from the current PPSave.ini and "PPSave.ini" is appended directly,
    ''' so the path must end with "/"; the download overwrites the local file in place.
    ''' </summary>
    Private Function DownloadUpdate() As Boolean
        Dim DwStr As String
        DwStr = MyIni.ReadString("UPDATE", "Path", "", Filename)
        If DownloadFile(DwStr + "PPSave.ini", ExePath + "PPSave.ini") Then Return True
        Return False
    End Function

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Only GroupBox1 follows the form width; the other panels keep their designed sizes.
        GroupBox1.Width = Me.Width
    End Sub
End Class
