Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Drives real MainForm windows against each other, or against a raw peer, over 127.0.0.1.
Public MustInherit Class FormTest
    Implements IDisposable

    ''' <summary>
    ''' The settings file sits beside the program's assembly. J8 and J9 write it, and Dispose
    ''' deletes it so no saved option leaks into the next test.
    ''' </summary>
    Protected Shared ReadOnly Ini As String = Path.Combine(Path.GetDirectoryName(GetType(FileXare.MainForm).Assembly.Location), "FileXare.ini")
    ''' <summary>
    ''' Every window a test opens is kept here so Dispose can disconnect and close it, even if the
    ''' test already closed it.
    ''' </summary>
    Protected ReadOnly Forms As New List(Of FileXare.MainForm)
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own fresh, empty source and
    ''' destination folders.
    ''' </summary>
    Protected ReadOnly Src As String = NewFolder(), Dest As String = NewFolder()
    Protected ReadOnly Port As Integer

    Protected Sub New()
        ' Port 0 makes the system pick a free port. The listener is stopped at once, so only the
        ' number is kept for a window to listen on.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start() : Port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
    End Sub
    '----------------------------------------------------------------------
    Private Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "FileXare." & Guid.NewGuid().ToString("N"))).FullName
    End Function
    '----------------------------------------------------------------------
    'A new window. It reads the test host's command line, whose last word it would dial as an address:
    'Address replaces that word before the first tick, or with none the dial is called off.
    Protected Function Open(Optional ByVal Address As String = Nothing) As FileXare.MainForm
        Dim f As New FileXare.MainForm
        Forms.Add(f) : f.Show()
        If Address Is Nothing Then f.mnDisconnect.PerformClick() Else f.Url.Text = Address
        Return f
    End Function
    '----------------------------------------------------------------------
    'Two connected windows: the first waits, the second dials; received files go to Dest.
    Protected Function Pair() As FileXare.MainForm()
        Dim a As FileXare.MainForm = Open(":" & Port), b As FileXare.MainForm = Open("127.0.0.1:" & Port)
        Assert.True(Both(a, b, "Connected to 127.0.0.1"))
        Environment.CurrentDirectory = Dest
        Return {a, b}
    End Function
    '----------------------------------------------------------------------
    'A raw peer connected to a waiting window, speaking the protocol by hand.
    Protected Function Peer(ByVal a As FileXare.MainForm) As NetworkStream
        ' The half-second pump after the waiting status gives the window time before the raw
        ' client dials.
        Assert.True(Until(Function() a.StatusBar.Text = "Waiting for connection …"))
        Until(Function() False, 0.5)
        Dim c As New TcpClient("127.0.0.1", Port)
        Assert.True(Until(Function() a.StatusBar.Text = "Connected to 127.0.0.1"))
        Return c.GetStream()
    End Function

    Protected Shared Sub Send(ByVal s As Stream, ByVal Cmd As String, Optional ByVal Data As String = "")
        ' A frame is a four-digit length, a four-letter command and then the data. For example,
        ' Send(s, "SIZE", "3") writes "0001SIZE3", and an empty Data gives "0000STOP".
        Dim b() As Byte = Text.Encoding.Default.GetBytes(Format(Len(Data), "0000") & Cmd & Data)
        s.Write(b, 0, b.Length)
    End Sub
    '----------------------------------------------------------------------
    Protected Shared Function Until(ByVal Done As Func(Of Boolean), Optional ByVal Seconds As Double = 30) As Boolean
        ' Everything runs on the test thread. DoEvents lets the windows' timers and socket events
        ' run, and Sleep(1) keeps the wait from spinning. It returns False at the deadline, so
        ' with a predicate that is always False it serves as a pause that keeps the windows alive.
        Dim t As Date = Now.AddSeconds(Seconds)
        While Not Done()
            If Now > t Then Return False
            Application.DoEvents() : Threading.Thread.Sleep(1)
        End While
        Return True
    End Function

    Protected Shared Function Both(ByVal a As FileXare.MainForm, ByVal b As FileXare.MainForm, ByVal Text As String) As Boolean
        Return Until(Function() a.StatusBar.Text = Text And b.StatusBar.Text = Text)
    End Function
    '----------------------------------------------------------------------
    'Raises what the window system would: a key (OnKeyDown), a drop (OnDragDrop), a click (OnMouseUp).
    Protected Shared Sub Raise(ByVal Target As Object, ByVal Name As String, ByVal e As EventArgs)
        ' NonPublic with Instance finds the protected On… handlers. If the name is wrong,
        ' GetMethod returns Nothing and the call fails.
        Target.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {e})
    End Sub

    Protected Shared Sub Drop(ByVal f As FileXare.MainForm, ByVal ParamArray Files() As String)
        ' This is the same drop a user would make: a FileDrop list of paths with Copy both allowed
        ' and chosen, at point 0,0 with no keys held.
        Raise(f, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, Files), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    Protected Function MakeFile(ByVal Name As String, ByVal Size As Integer) As String
        ' For a Size of 0 the bounds give b(-1), which is an empty array, so an empty file is
        ' written.
        Dim b(Size - 1) As Byte
        ' The byte at index i is (7i + i\256) mod 256. For example, i = 300 gives 2101 And 255 =
        ' 53. The i\256 term shifts each 256-byte block, so a misplaced block shows up when files
        ' are compared.
        For i As Integer = 0 To Size - 1 : b(i) = CByte((i * 7 + i \ 256) And 255) : Next
        File.WriteAllBytes(Path.Combine(Src, Name), b)
        Return Path.Combine(Src, Name)
    End Function
    '----------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disconnecting first, then pumping for half a second, lets both sides finish closing
        ' their sockets before any window is closed.
        For Each f As FileXare.MainForm In Forms
            If Not f.IsDisposed Then f.mnDisconnect.PerformClick()
        Next
        Until(Function() False, 0.5)
        For Each f As FileXare.MainForm In Forms : f.Close() : Next
        File.Delete(Ini)
        ' Windows will not delete a folder that is the process's current directory, and Pair and
        ' some tests point it at Dest.
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(Src, True) : Directory.Delete(Dest, True)
    End Sub
End Class
