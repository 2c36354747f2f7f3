Option Explicit On

Imports System.IO
Imports Xunit

'The rules and error paths that the jobs rest on.
Public Class RuleTests
    Inherits FormTest

    <Fact> Public Sub AReceivedNameIsStoredUnderItsBareNameInTheFolder()
        ' A raw peer sends frames directly, so names no real window would send can be tried.
        Dim a As FileXare.MainForm = Open(":" & Port), s As Stream = Peer(a)
        Environment.CurrentDirectory = Dest
        ' LIST announces how many files follow, then each one is sent as FILE, SIZE, DATA and
        ' STOP.
        Send(s, "LIST", "2")
        ' These names mix parent steps, both kinds of slash and a drive colon. Only "up.txt" and
        ' "in.txt" may be stored, directly in Dest.
        For Each Name As String In {"..\..\up.txt", "sub/../c:in.txt"}
            Send(s, "FILE", Name) : Send(s, "SIZE", "3") : Send(s, "DATA", "abc") : Send(s, "STOP")
        Next
        Send(s, "LAST")
        Assert.True(Until(Function() a.StatusBar.Text = "File transfer completed"))
        Assert.Equal({"in.txt", "up.txt"}, Directory.GetFiles(Dest).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal("abc", File.ReadAllText(Path.Combine(Dest, "up.txt")))
    End Sub

    <Fact> Public Sub APeerThatBreaksTheProtocolIsCutOff()
        Dim a As FileXare.MainForm = Open(":" & Port)
        ' "xxxx" is not a length and "ZZZZ" is no command. Either one must drop the peer.
        For Each Header As String In {"xxxxTEXT", "0000ZZZZ"}
            Peer(a).Write(Text.Encoding.Default.GetBytes(Header), 0, 8)
            Assert.True(Until(Function() a.StatusBar.Text = "Connection error"))
            Assert.Equal("Connect", a.Ok.Text)
            ' Ok makes the window wait again for the next peer.
            a.Ok.PerformClick()
        Next
    End Sub

    <Fact> Public Sub AFileThatCannotBeReadOrWrittenEndsTheTransferNotTheConnection()
        Dim p() As FileXare.MainForm = Pair(), a = p(0), b = p(1)
        ' The sender fails to read the missing file and reports the error, while the receiver only
        ' sees an abort.
        Drop(a, Path.Combine(Src, "missing.bin"))
        Assert.True(Until(Function() a.StatusBar.Text.StartsWith("Error reading file: ") And b.StatusBar.Text = "File transfer aborted"))
        ' A folder named like the part file blocks the write on the receiving side.
        Directory.CreateDirectory(Path.Combine(Dest, "data.bin.part"))
        Drop(a, MakeFile("data.bin", 100))
        Assert.True(Until(Function() a.StatusBar.Text = "File transfer aborted" And b.StatusBar.Text = "Error writing file: data.bin"))
        Assert.Equal("Disconnect", a.Ok.Text) : Assert.Equal("Disconnect", b.Ok.Text)
    End Sub

    <Fact> Public Sub ReadOnlyReceivesButWritesNothing()
        Dim p() As FileXare.MainForm = Pair(), a = p(0), b = p(1)
        ' In read-only mode the transfer still completes, but Dest must stay empty, without even a
        ' part file.
        b.mnReadOnly.PerformClick()
        Drop(a, MakeFile("data.bin", 20000))
        Assert.True(Both(a, b, "File transfer completed"))
        Assert.Empty(Directory.GetFileSystemEntries(Dest))
    End Sub

    <Fact> Public Sub PasteTakesAFileListOrLinesOfPaths()
        Dim p() As FileXare.MainForm = Pair(), a = p(0), b = p(1)
        Dim One As String = MakeFile("one.bin", 100), Two As String = MakeFile("two.bin", 200)
        ' The clipboard first holds a file list.
        Clipboard.SetData(DataFormats.FileDrop, New String() {One})
        a.mnPasteFiles.PerformClick()
        Assert.True(Until(Function() File.Exists(Path.Combine(Dest, "one.bin"))))
        File.Delete(Path.Combine(Dest, "one.bin"))
        ' Next it holds plain text with blank lines, which must be skipped. "one.bin" was deleted
        ' before this paste, so its return checks the first path too.
        Clipboard.SetText(vbCrLf & One & vbCrLf & vbCrLf & Two & vbCrLf)
        a.mnPasteFiles.PerformClick()
        Assert.True(Until(Function() File.Exists(Path.Combine(Dest, "two.bin"))))
        Assert.Equal(File.ReadAllBytes(One), File.ReadAllBytes(Path.Combine(Dest, "one.bin")))
    End Sub
End Class
