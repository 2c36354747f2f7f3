Option Explicit On

Imports System.IO
Imports Xunit

'One test for each job of the program (J1 to J10).
Public Class JobTests
    Inherits FormTest

    <Fact> Public Sub J1_StartShowsTheWindowAndReadsTheCommandLine()
        ' With no address, Open calls the dial off, so the window stays "Not connected".
        Dim f As FileXare.MainForm = Open()
        Assert.Equal("FileXare", f.Text)
        Assert.Equal("Not connected", f.StatusBar.Text)
        Assert.True(f.NotifyIcon.Visible And f.NotifyIcon.Icon IsNot Nothing)
        ' Open left the address box as read at start-up, which is the last space-separated word of
        ' the test host's command line.
        Assert.Equal(Split(Command(), " ").Last(), f.Url.Text)
    End Sub

    <Fact> Public Sub J2_ConnectDialsUntilTheOtherSideWaits()
        Dim a As FileXare.MainForm = Open(":" & Port)
        Assert.True(Until(Function() a.StatusBar.Text = "Waiting for connection …"))
        ' Clicking Ok while waiting cancels the wait.
        a.Ok.PerformClick()
        Assert.True(Until(Function() a.StatusBar.Text = "Not connected"))
        ' The processor time is sampled right as b starts dialling a port on which nobody is now
        ' listening.
        Dim b As FileXare.MainForm = Open("127.0.0.1:" & Port), Cpu As TimeSpan = Process.GetCurrentProcess().TotalProcessorTime
        Until(Function() False, 1)
        ' After a second with every dial refused, b still reports that it is connecting rather
        ' than failing.
        Assert.Equal("Connecting to 127.0.0.1 …", b.StatusBar.Text)
        Assert.InRange((Process.GetCurrentProcess().TotalProcessorTime - Cpu).TotalSeconds, 0, 0.5) 'a refused dial is retried, not spun
        ' a waits again, and b's next retry should find it.
        a.Ok.PerformClick()
        Assert.True(Both(a, b, "Connected to 127.0.0.1"))
        Assert.Equal("Disconnect", a.Ok.Text) : Assert.Equal("Disconnect", b.Ok.Text)
    End Sub

    <Fact> Public Sub J3_DisconnectClosesBothSidesAndAutoConnectWaitsAgain()
        Dim p() As FileXare.MainForm = Pair(), a = p(0), b = p(1)
        ' Either side can close the link, and both must report it.
        b.Ok.PerformClick()
        Assert.True(Both(a, b, "Connection closed"))
        Assert.Equal("Connect", a.Ok.Text) : Assert.Equal("Connect", b.Ok.Text)
        ' With auto-connect switched on, a should go back to waiting by itself once the link
        ' drops, as checked at the end.
        a.mnAutoConnect.PerformClick() : a.mnConnect.PerformClick()
        ' Enter in the address box dials, just as Ok does.
        Raise(b.Url, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.True(Both(a, b, "Connected to 127.0.0.1"))
        b.mnDisconnect.PerformClick()
        Assert.True(Until(Function() b.StatusBar.Text = "Connection closed" And a.StatusBar.Text = "Waiting for connection …"))
    End Sub

    <Fact> Public Sub J4_ChatShowsMeAndYouAndSendsNoEmptyLine()
        Dim p() As FileXare.MainForm = Pair(), a = p(0), b = p(1)
        ' This switches b's message balloon on, as checked on the last line.
        b.mnNotifyMessages.PerformClick()
        ' The empty send must add nothing. The anchored patterns below allow exactly one line in
        ' each log.
        a.TextMsg.Text = "" : a.SendMsg.PerformClick()
        ' Accented text checks that the message survives encoding on both sides.
        a.TextMsg.Text = "hello àé" : Raise(a.TextMsg, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.True(Until(Function() b.Log.Text <> ""))
        Assert.Matches("^\d{1,2}:\d\d  You:  hello àé$", b.Log.Text)
        Assert.Matches("^\d{1,2}:\d\d  Me:  hello àé$", a.Log.Text)
        Assert.Equal("", a.TextMsg.Text)
        Assert.Equal("hello àé", b.NotifyIcon.BalloonTipText)
    End Sub

    <Fact> Public Sub J5_DroppedFilesArriveByteForByte()
        ' Seen records b's status at every poll, so a short-lived "Receiving 1 of 2" message is
        ' caught even though later messages replace it.
        Dim p() As FileXare.MainForm = Pair(), a = p(0), b = p(1), Seen As New List(Of String)
        Dim f1 As String = MakeFile("data.bin", 40000), f2 As String = Path.Combine(Src, "note.txt")
        File.WriteAllText(f2, "Grüße" & vbCrLf, Text.Encoding.UTF8)
        Drop(a, f1, f2)
        Assert.True(Until(Function()
                              Seen.Add(b.StatusBar.Text)
                              Return a.StatusBar.Text = "File transfer completed" And b.StatusBar.Text = a.StatusBar.Text
                          End Function))
        Assert.Contains("Receiving 1 of 2:  data.bin", Seen)
        ' The bar keeps the last file's size. UTF8 writes a 3-byte mark, then "Grüße" takes 7
        ' bytes and vbCrLf takes 2, giving 12.
        Assert.Equal("100%  of  " & New FileInfo(f2).Length & " bytes", b.ProgressBar.Text)
        Assert.False(b.ProgressBar.Visible)
        Assert.Equal(File.ReadAllBytes(f1), File.ReadAllBytes(Path.Combine(Dest, "data.bin")))
        Assert.Equal(File.ReadAllBytes(f2), File.ReadAllBytes(Path.Combine(Dest, "note.txt")))
    End Sub

    <Fact> Public Sub J6_AnUnfinishedPartIsContinued()
        Dim p() As FileXare.MainForm = Pair(), a = p(0), b = p(1)
        ' Part(9999) holds 10000 zero bytes, placed as an unfinished copy in the receiving folder.
        Dim f As String = MakeFile("data.bin", 30000), Part(9999) As Byte
        File.WriteAllBytes(Path.Combine(Dest, "data.bin.part"), Part)
        Drop(a, f)
        Assert.True(Both(a, b, "File transfer completed"))
        Dim Want() As Byte = File.ReadAllBytes(f)
        ' The expected result keeps the first 10000 bytes from the part, followed by the source's
        ' bytes from offset 10000 on. This shows the part is continued, not overwritten.
        Array.Copy(Part, Want, Part.Length)
        Assert.Equal(Want, File.ReadAllBytes(Path.Combine(Dest, "data.bin")))
        Assert.False(File.Exists(Path.Combine(Dest, "data.bin.part")))
    End Sub

    <Fact> Public Sub J7_StopAbortsTheTransferAndStaysConnected()
        Dim p() As FileXare.MainForm = Pair(), a = p(0), b = p(1)
        ' 5,000,000 bytes keeps the transfer running long enough to stop it.
        Drop(a, MakeFile("big.bin", 5000000))
        ' While sending, the sender's Ok button turns into Stop.
        Assert.True(Until(Function() a.Ok.Text = "Stop" And b.StatusBar.Text = "Receiving:  big.bin"))
        ' Stopping from the receiving side must abort both ends.
        b.mnStopFiles.PerformClick()
        Assert.True(Both(a, b, "File transfer aborted"))
        Assert.Equal("Disconnect", a.Ok.Text) : Assert.Equal("Disconnect", b.Ok.Text)
        Assert.False(File.Exists(Path.Combine(Dest, "big.bin")))
    End Sub

    <Fact> Public Sub J8_TheFolderWordSetsWhereFilesGo()
        ' A "folder <path>" line in the settings file chooses where received files go.
        File.WriteAllText(Ini, "folder " & Dest)
        Dim a As FileXare.MainForm = Open(":" & Port), b As FileXare.MainForm = Open("127.0.0.1:" & Port)
        Assert.True(Both(a, b, "Connected to 127.0.0.1"))
        ' Loading that line changes the process's current directory.
        Assert.Equal(Dest, Environment.CurrentDirectory)
        ' Here b sends, so the files land in a's folder.
        Drop(b, MakeFile("data.bin", 100))
        Assert.True(Both(a, b, "File transfer completed"))
        Assert.True(File.Exists(Path.Combine(Dest, "data.bin")))
    End Sub

    <Fact> Public Sub J9_SaveConfigWritesTheOptionsThatTheNextStartReads()
        ' ":5" is only a marker, so that the saved address can be recognised in the file.
        Dim f As FileXare.MainForm = Open(":5")
        f.mnNotifyEvents.PerformClick() : f.mnDebugMode.PerformClick() : f.mnSaveConfig.PerformClick()
        ' The saved line is the address, the names of the checked options, the window's two
        ' coordinates, and then the folder.
        Assert.Matches("^:5 NotifyEvents DebugMode SaveConfig Window \d+ \d+ Folder ", File.ReadAllText(Ini))
        f.Close()
        ' With no address given, the new window takes its options and position from the file that
        ' was just saved.
        Dim g As FileXare.MainForm = Open()
        g.MainMenu.Show()
        Assert.True(g.mnNotifyEvents.Checked And g.mnDebugMode.Checked And g.mnSaveConfig.Checked)
        Assert.False(g.mnNotifyMessages.Checked Or g.mnReadOnly.Checked)
        Assert.Equal(f.Location, g.Location)
        g.MainMenu.Close()
        'debug mode logs the protocol, notify events shows events in a balloon
        g.Url.Text = ":" & Port : g.Ok.PerformClick()
        Dim b As FileXare.MainForm = Open("127.0.0.1:" & Port)
        Assert.True(Both(g, b, "Connected to 127.0.0.1"))
        Assert.Equal("Connected to 127.0.0.1", g.NotifyIcon.BalloonTipText)
        b.TextMsg.Text = "hello" : b.SendMsg.PerformClick()
        ' A debug log line holds the direction, the command, the data length, a tab and the data.
        Assert.True(Until(Function() g.Log.Text.Contains("R:TEXT·5" & vbTab & ":hello")))
    End Sub

    <Fact> Public Sub J10_TheMenuAndTheTrayIconShowAndHideTheWindow()
        Dim f As FileXare.MainForm = Open(), Caption As String = Nothing
        ' The State button opens the main menu.
        f.State.PerformClick()
        Assert.True(f.MainMenu.Visible)
        Assert.Equal("Hide window", f.mnShow.Text)
        f.mnShow.PerformClick() : f.MainMenu.Close()
        Assert.False(f.Visible)
        ' A left click on the tray icon brings the window back.
        Raise(f.NotifyIcon, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.True(f.Visible)
        f.WindowState = FormWindowState.Minimized
        ' Minimizing hides the window to the tray, though not necessarily at once.
        Assert.True(Until(Function() Not f.Visible, 3))
        f.Log.Text = "x" : f.TextMsg.Text = "y" : f.mnClearLog.PerformClick()
        Assert.Equal("", f.Log.Text & f.TextMsg.Text)
        ' Help opens a modal dialog that blocks PerformClick. This timer ticks inside the dialog's
        ' message loop, records its caption, stops itself and closes the dialog.
        Dim t As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler t.Tick, Sub()
                               Dim m As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Modal)
                               If m IsNot Nothing Then Caption = m.Text : t.Stop() : m.Close()
                           End Sub
        f.mnHelp.PerformClick()
        Assert.Equal("FileXare", Caption)
        ' Exit must also dispose of the window, not just hide it.
        f.mnExit.PerformClick()
        Assert.True(f.IsDisposed)
    End Sub
End Class
