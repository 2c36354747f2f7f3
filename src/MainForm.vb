Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Media

Public Class MainForm

#Region " Declarations "
    ''' <summary>
    ''' Selects how a failed file read or write is handled. The transfer code tests only for
    ''' FileSkip; any other value, such as the FileCancel set at load, makes an error abort the
    ''' whole list with QUIT.
    ''' </summary>
    Public Enum FileType
        FileNone
        FileAsk
        FileOverwrite
        FileResume
        FileSkip
        FileCancel
    End Enum

    ''' <summary>
    ''' Chooses the FileMode and access that OpenFile uses.
    ''' </summary>
    Public Enum OpenType
        OpenRead
        OpenWrite
        OpenNew
    End Enum

    ''' <summary>
    ''' Connection state read by Timer_Tick on every pass. Waiting means listening for an incoming
    ''' connection, and Connecting means an outgoing attempt is under way.
    ''' </summary>
    Public Enum NetStatus As Integer
        Connected = -1
        Disconnected = 0
        Waiting = 1
        Connecting = 2
    End Enum

    ''' <summary>
    ''' A one-shot request set by menus, buttons and startup options. The next Timer_Tick pass acts
    ''' on it and then resets it to None, so setting it twice before a pass has the same effect as
    ''' setting it once.
    ''' </summary>
    Public Enum NetMode
        None
        Toggle
        Connect
        Disconnect
        Skip
        Cancel
        Quit
    End Enum

    ''' <summary>
    ''' A pending send action picked up at the Next1 step of Timer_Tick. SendDrag marks a list that
    ''' is being sent, and the list's close path returns it to NoSend.
    ''' </summary>
    Public Enum SendType
        NoSend
        SendStart
        SendList
        SendDrag
        SendSkip
        SendCancel
    End Enum

    ''' <summary>
    ''' Used when the address has no ":port" part or the port is outside 1 to 65535.
    ''' </summary>
    Private Const DefaultPort As Integer = 1121
    ''' <summary>
    ''' The largest chunk read from a file for one DATA message. It stays below MaxData, so every
    ''' chunk fits the four-digit size in one header.
    ''' </summary>
    Private Const MaxBuffer As Integer = 8192
    ''' <summary>
    ''' Socket send and receive buffer size, room for two file chunks.
    ''' </summary>
    Private Const NetBuffer As Integer = 2 * MaxBuffer
    ''' <summary>
    ''' Every message starts with an 8-character header: the payload length as four decimal digits,
    ''' then a four-letter command, as in "0005TEXThello". FmtData formats that length, and together
    ''' with FmtMax it bounds the text comparison that validates a received length.
    ''' </summary>
    Private Const FmtData As String = "0000"
    Private Const FmtMax As String = "9999"
    ''' <summary>
    ''' The largest payload that four digits can express. SendCmd truncates longer payloads to this
    ''' length.
    ''' </summary>
    Private Const MaxData As Integer = 9999
    Private Const LenSize As Integer = 4
    Private Const LenCmd As Integer = 4
    Private Const LenHeader As Integer = LenSize + LenCmd
    Private Const LenName As Integer = 16
    ''' <summary>
    ''' These cap stored USER and PASS values. LenName also limits the debug log preview of DATA
    ''' payloads.
    ''' </summary>
    Private Const LenPass As Integer = 8 * LenName
    Private Const UpdateTime As Double = 0.5 '0.5 seconds
    ''' <summary>
    ''' AsyncConnect sleeps this many milliseconds on its callback thread between refused attempts.
    ''' </summary>
    Private Const RetryTime As Integer = 1000 '1 second between refused connects
    ''' <summary>
    ''' Pixel gap between the two windows of a debug run.
    ''' </summary>
    Private Const Interval As Integer = 20
    Private Const BalloonTime As Integer = 15 * 1000
    Private Const Part As String = ".part"
    ''' <summary>
    ''' Used by PasteFiles to collapse empty lines.
    ''' </summary>
    Private Const vbCrCr As String = vbCr & vbCr
    ''' <summary>
    ''' Maps each byte 0-255 to the character with the same code and back again. Binary chunks and
    ''' pre-encoded text can therefore travel as strings whose length equals their byte count.
    ''' </summary>
    Private ReadOnly Latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591) 'one char for each byte

    ''' <summary>
    ''' AsyncConnect sets IsConnect on a thread-pool thread, and Timer_Tick reads it. IsExit marks
    ''' an orderly close, so teardown reports "Connection closed" rather than an error.
    ''' </summary>
    Private IsExit, IsBusy, IsAccept, IsConnect, IsRead As Boolean
    Private IsDebug, IsNotifyEvents, IsNotifyMessages, IsPlaySounds As Boolean
    Private IsAutoConnect, IsStartMinimized, IsDebugMode, IsReadOnly As Boolean
    Private IsSaveConfig, IsTurboMode, ListError, FileError As Boolean
    Private FileOption As FileType
    Private Status As NetStatus
    Private Mode As NetMode
    Private SendMode As SendType
    Private FileStream As FileStream
    Private ClientSock As TcpClient
    Private ServerSock As TcpListener
    Private DataStream As NetworkStream
    ''' <summary>
    ''' The sign of FileCount gives the direction: above zero means sending that many files, below
    ''' zero means receiving -FileCount files, and zero means idle. FileN is the 1-based number of
    ''' the current file. DataSize is the payload length of the last header received.
    ''' </summary>
    Private DataSize, FileCount, FileN As Integer
    Private FileName, FilePath, SendText As String
    Private UserName, PassWord, NickName, Server As String
    Private Port As Integer
    ''' <summary>
    ''' Header, Cmd and Data hold the last message received. Data and DataBytes are also reused as
    ''' the outgoing chunk buffer while sending.
    ''' </summary>
    Private Cmd, Header, Data, SendFiles, MsgText As String
    Private HeaderBytes() As Byte, DataBytes() As Byte
    ''' <summary>
    ''' Paths queued for sending, filled by the file dialog, a drop or the clipboard.
    ''' </summary>
    Private Files() As String
    ''' <summary>
    ''' FileSpeed counts bytes moved since the last progress refresh, and UpdateProgress turns it
    ''' into bytes per second. FileLeft is the number of bytes still to move for the current file.
    ''' </summary>
    Private FileSpeed, FileLeft As Double
    ''' <summary>
    ''' FileSeek is the resume offset agreed through SEEK. The sender sets it to -1 after SIZE, so
    ''' no DATA is read until the receiver's SEEK arrives.
    ''' </summary>
    Private FilePos, FileSize, FileSeek As Double
    ''' <summary>
    ''' FileT1 is the TimerEx time of the last progress refresh, and FileT2 is the seconds elapsed
    ''' since then.
    ''' </summary>
    Private FileT1, FileT2, LoopT1 As Double
#End Region

#Region " Form.Events "
    '----------------------------------------------------------------------
    Private Sub MainForm_Load(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles MyBase.Load
        ' Received files are opened by bare name, so the current directory is where they land. It
        ' starts as My Documents and can be changed by the Folder option or SelectFolder.
        Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        ' The ini file is parsed before the command line, so a command-line token overrides the
        ' same setting from the file.
        ParseCommands(LoadFile(EXEPath() & ".ini")) 'load
        ParseCommands(Command())

        ' Only FileSkip changes error handling, so this setting makes a read or write error abort
        ' the whole transfer.
        FileOption = FileType.FileCancel
        TipIcon(My.Resources.Disconnect, My.Resources.IconDisconnect)
        TipText("Not connected")

        ' The debug option places the window near the bottom of the primary screen. With no
        ' address, the instance listens. With an address, it sits one window height plus Interval
        ' higher and connects. Both cases are read-only, so received data is not written.
        If IsDebug Then
            Me.Top = Screen.PrimaryScreen.Bounds.Height - Me.Height - 45
            If Url.Text = "" Then
                IsAutoConnect = True
                IsReadOnly = True
            Else
                Me.Top -= Me.Height + Interval
                IsReadOnly = True
                Mode = NetMode.Connect
            End If
        End If

        If IsStartMinimized Then Me.WindowState = FormWindowState.Minimized
        If IsAutoConnect Then Mode = NetMode.Connect
    End Sub
    '----------------------------------------------------------------------
    Private Sub MainForm_FormClosed(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Runs one Timer_Tick synchronously in Quit mode. EXIT is sent to the peer, and every
        ' stream and socket is closed before the form goes. That pass returns before touching any
        ' controls.
        Mode = NetMode.Quit
        Timer_Tick(Nothing, Nothing)
        NotifyIcon.Dispose()
        ' Configuration is saved only when SaveConfig is set and the debug option is off, so
        ' window positions from a debug run never reach the ini file.
        If IsSaveConfig And Not IsDebug Then SaveCommands() 'save
    End Sub
    '----------------------------------------------------------------------
    Private Sub MainForm_FormClosing(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a close by the user during a transfer asks for confirmation; other close reasons go
        ' ahead without a prompt.
        If Status = NetStatus.Connected And Not (FileCount = 0) Then
            If e.CloseReason = CloseReason.UserClosing Then
                If MessageBox.Show("File transfer in progress, exit program?", _
                    My.Application.Info.AssemblyName, _
                    MessageBoxButtons.OKCancel, _
                    MessageBoxIcon.Question) <> DialogResult.OK Then e.Cancel = True
            End If
        End If
    End Sub
    '----------------------------------------------------------------------
    Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If IsStartMinimized Then Me.Hide()
    End Sub
    '----------------------------------------------------------------------
    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Minimizing hides the window so only the tray icon remains. A left click on the icon, the
        ' balloon or the menu brings it back.
        If Me.WindowState = FormWindowState.Minimized Then Me.Hide()
    End Sub
    '----------------------------------------------------------------------
    Private Sub MainForm_KeyDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.F1 : ShowHelp()
        End Select
    End Sub
    '----------------------------------------------------------------------
    Private Sub MainForm_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
        Handles Me.DragEnter, Url.DragEnter, TextMsg.DragEnter, Log.DragEnter, lAddress.DragEnter, _
        sText.DragEnter, StatusBar.DragEnter, ProgressBar.DragEnter, AddFiles.DragEnter, _
        SendMsg.DragEnter, State.DragEnter, Ok.DragEnter

        ' Drops are accepted only while connected and with no transfer in either direction, the
        ' same test DragDrop repeats.
        If Status = NetStatus.Connected And FileCount = 0 And e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    '----------------------------------------------------------------------
    Private Sub MainForm_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
        Handles Me.DragDrop, Url.DragDrop, TextMsg.DragDrop, Log.DragDrop, lAddress.DragDrop, _
        sText.DragDrop, StatusBar.DragDrop, ProgressBar.DragDrop, AddFiles.DragDrop, _
        SendMsg.DragDrop, State.DragDrop, Ok.DragDrop

        If Status <> NetStatus.Connected Or Not (FileCount = 0) Then Exit Sub

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then _
            Files = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())

        ' This only queues the list. Timer_Tick starts the transfer on its next connected pass.
        If UBound(Files) >= 0 Then SendMode = SendType.SendStart
    End Sub
#End Region

#Region " Control.Events "
    '----------------------------------------------------------------------
    Private Sub Url_KeyDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) Handles Url.KeyDown

        If e.KeyCode = Keys.Enter Then
            Url.SelectAll()
            ' Selecting the address first means typing again replaces it.
            Mode = NetMode.Connect
        End If
    End Sub
    '----------------------------------------------------------------------
    Private Sub Url_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Url.Enter
        Url.SelectAll()
    End Sub
    '----------------------------------------------------------------------
    Private Sub Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok.Click
        ' Timer_Tick decides what Toggle means from the current state: cancel a transfer,
        ' disconnect, or connect.
        Mode = NetMode.Toggle
    End Sub
    '----------------------------------------------------------------------
    Private Sub AddFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFiles.Click
        GetOpenFiles()
    End Sub
    '----------------------------------------------------------------------
    Private Sub State_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles State.Click
        ShowMenu(State)
    End Sub
    '----------------------------------------------------------------------
    Private Sub SendMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendMsg.Click
        ' Timer_Tick sends SendText at its Next1 step, then clears both it and the text box.
        If Status = NetStatus.Connected Then SendText = TextMsg.Text
    End Sub
    '----------------------------------------------------------------------
    Private Sub TextMsg_KeyDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextMsg.KeyDown

        If e.KeyCode = Keys.Enter And Status = NetStatus.Connected Then SendText = TextMsg.Text
    End Sub
    '----------------------------------------------------------------------
    Private Sub TextMsg_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextMsg.Enter
        TextMsg.SelectAll()
    End Sub
    '----------------------------------------------------------------------
    Private Sub NotifyIcon_BalloonTipClicked(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles NotifyIcon.BalloonTipClicked
        ShowMainWindow()
    End Sub
    '----------------------------------------------------------------------
    Private Sub NotifyIcon_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles NotifyIcon.MouseUp
        If e.Button = MouseButtons.Left Then ShowMainWindow()
    End Sub
#End Region

#Region " Menu.Events "
    '----------------------------------------------------------------------
    Private Sub mnConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnConnect.Click
        Mode = NetMode.Connect
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnDisconnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnDisconnect.Click
        Mode = NetMode.Disconnect
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnStopFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnStopFiles.Click
        Mode = NetMode.Cancel
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnAddFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnAddFiles.Click
        GetOpenFiles()
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnPasteFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnPasteFiles.Click
        PasteFiles()
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnSelectFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnSelectFolder.Click
        SelectFolder()
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnClearLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnClearLog.Click
        Log.Text = ""
        TextMsg.Text = ""
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnNotifyEvents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnNotifyEvents.Click
        IsNotifyEvents = Not (IsNotifyEvents)
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnNotifyMessages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnNotifyMessages.Click
        IsNotifyMessages = Not (IsNotifyMessages)
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnPlaySounds_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnPlaySounds.Click
        IsPlaySounds = Not (IsPlaySounds)
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnAutoConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnAutoConnect.Click
        IsAutoConnect = Not (IsAutoConnect)
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnStartMinimized_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnStartMinimized.Click
        IsStartMinimized = Not (IsStartMinimized)
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnDebugMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnDebugMode.Click
        IsDebugMode = Not (IsDebugMode)
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnReadOnly_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnReadOnly.Click
        IsReadOnly = Not (IsReadOnly)
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnSaveConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnSaveConfig.Click
        IsSaveConfig = Not (IsSaveConfig)
        ' Saving right after the toggle records the new value even when switching it off. The file
        ' then lacks SaveConfig, so the next load keeps it off.
        SaveCommands()
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnShow.Click
        Me.Visible = Not (Me.Visible)
        If Me.Visible Then Me.Activate()
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnHelp.Click
        ShowHelp()
    End Sub
    '----------------------------------------------------------------------
    Private Sub mnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnExit.Click
        Me.Close()
    End Sub
    '----------------------------------------------------------------------
    Private Sub MainMenu_Opening(ByVal sender As Object, _
        ByVal e As System.ComponentModel.CancelEventArgs) Handles MainMenu.Opening

        ' Menu captions and checks are refreshed from the flags each time the menu opens, so the
        ' toggle handlers above need not touch the menu.
        mnShow.Text = CStr(IIf(Me.Visible And Me.WindowState = FormWindowState.Normal, "Hide", "Show") & " window")
        mnNotifyEvents.Checked = IsNotifyEvents
        mnNotifyMessages.Checked = IsNotifyMessages
        mnPlaySounds.Checked = IsPlaySounds
        mnAutoConnect.Checked = IsAutoConnect
        mnStartMinimized.Checked = IsStartMinimized
        mnDebugMode.Checked = IsDebugMode
        mnReadOnly.Checked = IsReadOnly
        mnSaveConfig.Checked = IsSaveConfig
    End Sub
#End Region

#Region " Timer.Events "
    '----------------------------------------------------------------------
    Private Sub AsyncConnect(ByVal result As IAsyncResult)
        Dim Sock As TcpClient = CType(result.AsyncState, TcpClient) 'ClientSock may be closed or dropped meanwhile

        ' Runs on a thread-pool thread. Success only raises IsConnect, and Timer_Tick checks it on
        ' its next pass before using the socket.
        Try
            Sock.EndConnect(result)
            IsConnect = True
        Catch
        End Try

        ' A failed attempt is retried on the same TcpClient once per RetryTime until teardown sets
        ' ClientSock to Nothing. The sleep blocks this callback thread, not the form.
        If Not IsConnect AndAlso Not (ClientSock Is Nothing) Then
            Thread.Sleep(RetryTime)
            Try
                Sock.BeginConnect(Server, Port, AddressOf AsyncConnect, Sock)
            Catch
            End Try
        End If
    End Sub
    '----------------------------------------------------------------------
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' All network and file work happens here on the UI thread. Each pass handles a pending
        ' Mode request, then advances the connection by Status. Once connected, it handles at most
        ' one incoming message and performs at most one outgoing step. The GoTo labels let the
        ' receive and send branches share their close and reset tails.
        Dim Text As String, i As Integer, l As Integer
        Dim n1 As Integer, n2 As Integer

        ' In turbo mode the handler loops by itself, pumping messages with DoEvents. Disabling the
        ' timer keeps a tick from re-entering during DoEvents, and the last line turns it back on.
        If IsTurboMode Then Timer.Enabled = False

        Do

#Region " PRE.Check "
            Select Case Mode
                Case NetMode.None
                    GoTo Checked
                Case NetMode.Toggle
                    ' A running transfer is cancelled first and a live or pending connection is
                    ' dropped. Only when fully disconnected does Toggle fall into Connect.
                    If FileCount <> 0 Then GoTo Cancel
                    If Status <> NetStatus.Disconnected Then GoTo Disconnect
Connect:
                    ' A Connect request while not disconnected is dropped.
                    If Status <> NetStatus.Disconnected Then GoTo Skip
                    ClientSock = Nothing
                    ServerSock = Nothing
                    DataStream = Nothing
                    FileStream = Nothing
                    ' Buffers are allocated fresh for each connection. The ReDim upper bounds give
                    ' LenHeader+1 and MaxData+1 elements, enough for a full header and the largest
                    ' payload.
                    Header = Space(LenHeader) : Data = Space(MaxData)
                    ReDim HeaderBytes(LenHeader), DataBytes(MaxData)
                    UserName = "" : PassWord = ""

                    Server = Url.Text 'Server is used below for asynchronous resolve
                    ' The address is split at its first colon. "host:2000" gives server "host" and
                    ' port 2000. "host" gives port 0, which is replaced below by DefaultPort 1121.
                    i = InStr(Server, ":")
                    If i Then
                        Port = CInt(Val(Mid(Server, i + 1)))
                        Server = Strings.Left(Server, i - 1)
                    Else
                        Port = 0
                    End If
                    If Port < 1 Or Port > 65535 Then Port = DefaultPort

                    ' An empty address means listen on Port for the peer instead of dialing out.
                    If Server = "" Then
                        TipText("Waiting for connection …")
                        Status = NetStatus.Waiting
                    Else
                        TipText("Connecting to " & Server & " …")
                        Status = NetStatus.Connecting
                    End If
                    Ok.Text = "Stop"
                Case NetMode.Connect
                    GoTo Connect
                Case NetMode.Disconnect
Disconnect:
                    ' With no link yet (waiting or connecting), Disconnect goes straight to
                    ' teardown. With a live link, it sends EXIT through Quit first.
                    If Status = NetStatus.Disconnected Then GoTo Skip
                    If Status <> NetStatus.Connected Then GoTo stop1
                    GoTo Quit
                Case NetMode.Skip
                    ' Skip and Cancel send their command, then queue SendSkip or SendCancel. The
                    ' local side of the list is then advanced at Next1 on the next connected pass.
                    ' A failed send tears the link down.
                    If FileCount = 0 Then GoTo Skip
                    If SendCmd("SKIP") Then GoTo stop1
                    SendMode = SendType.SendSkip
                Case NetMode.Cancel
Cancel:
                    If FileCount = 0 Then GoTo Skip
                    If SendCmd("QUIT") Then GoTo stop1
                    SendMode = SendType.SendCancel
                Case NetMode.Quit
Quit:
                    ' EXIT is attempted only on a live link. If it cannot be written, IsExit stays
                    ' False and the close is reported as an error.
                    If Status = NetStatus.Connected _
                        AndAlso SendCmd("EXIT") Then GoTo stop1
                    IsExit = True
' The shared teardown, reached from every failure path, closes the file, stream, client and
' listener. Setting ClientSock to Nothing also ends AsyncConnect's retry loop.
stop1:
                    If Not FileStream Is Nothing Then
                        FileStream.Close()
                        FileStream.Dispose()
                        FileStream = Nothing
                    End If
                    If Not DataStream Is Nothing Then
                        DataStream.Close()
                        DataStream = Nothing
                    End If
                    If Not ClientSock Is Nothing Then
                        ClientSock.Client.Close()
                        ClientSock.Close()
                        ClientSock = Nothing
                    End If
                    If Not ServerSock Is Nothing Then
                        ServerSock.Server.Close()
                        ServerSock.Stop()
                        ServerSock = Nothing
                    End If

                    ' When quitting from FormClosed, the pass returns here and leaves flags and
                    ' controls as they are.
                    If Mode = NetMode.Quit Then Return
                    IsAccept = False
                    IsConnect = False
                    IsRead = False

                    If FileCount <> 0 Then HideStatus()
                    FilePos = 0 : FileSize = 0 : FileLeft = 0 : FileSeek = 0
                    FileSpeed = 0 : FileT1 = 0 : FileT2 = 0
                    FileCount = 0 : FileN = 0 : FileError = False : ListError = False
                    SendMode = SendType.NoSend : Files = Nothing : SendFiles = ""
                    SendText = ""

                    TipIcon(My.Resources.Disconnect, My.Resources.IconDisconnect)
                    Ok.Text = "Connect"

                    ' Reports "Not connected" if no link was ever up, "Connection closed" after
                    ' EXIT from either side, and "Connection error" otherwise. With AutoConnect
                    ' set, losing any live link, including one closed by EXIT, starts a new
                    ' connect or listen on the same address at once.
                    If Not (Status = NetStatus.Connected) Then
                        Message("Not connected")
                    Else
                        If IsExit Then
                            Message("Connection closed")
                        Else
                            Message("Connection error")
                        End If

                        If IsAutoConnect Then
                            Status = NetStatus.Disconnected
                            Mode = NetMode.Connect
                            GoTo Connect
                        End If
                    End If

                    IsExit = False
                    Status = NetStatus.Disconnected
            End Select
Skip:
            ' Clearing Mode ensures each request is handled once.
            Mode = NetMode.None
            GoTo check
#End Region

#Region " Check "
Checked:
            Select Case Status
                Case NetStatus.Disconnected
                    ' The short sleep keeps the turbo loop from running flat out while idle.
                    Thread.Sleep(1)
                    GoTo check
                Case NetStatus.Waiting
                    ' The listener is created once, and Start is called on each pass. Pending lets
                    ' the pass return without blocking until a client calls in. Any failure simply
                    ' retries on the next pass.
                    If ServerSock Is Nothing Then
                        Try
                            ServerSock = New TcpListener(IPAddress.Any, Port)
                        Catch
                            GoTo check
                        End Try
                    End If

                    Try
                        ServerSock.Start()
                    Catch
                        GoTo check
                    End Try
                    If Not ServerSock.Pending Then GoTo check

                    Try
                        ClientSock = ServerSock.AcceptTcpClient()
                    Catch
                        GoTo check
                    End Try
                    ' The peer's address is kept for the "Connected to" message.
                    Server = CType(ClientSock.Client.RemoteEndPoint, IPEndPoint).Address.ToString
                Case NetStatus.Connecting
                    ' The first pass creates the client and starts BeginConnect. Later passes wait
                    ' until AsyncConnect raises IsConnect. The pass that sees it clears the flag
                    ' and, if Connected is true, falls through to the setup below.
                    If ClientSock Is Nothing Then
                        Try
                            ClientSock = New TcpClient
                        Catch
                            GoTo check
                        End Try
                    ElseIf Not IsConnect Then
                        GoTo check
                    End If
                    'Note: request connection once for each TcpClient
                    IsConnect = False
                    If Not ClientSock.Connected Then
                        ClientSock.BeginConnect(Server, Port, AddressOf AsyncConnect, ClientSock)
                        GoTo check
                    End If
                Case NetStatus.Connected
                    GoTo Connected
                Case Else
                    GoTo check
            End Select

            ' Common setup for accepted and dialed sockets alike.
            If ClientSock Is Nothing Then GoTo stop1
            If Not ClientSock.Connected Then GoTo stop1

            ClientSock.Client.ReceiveBufferSize = NetBuffer
            ClientSock.Client.SendBufferSize = NetBuffer

            Try
                DataStream = ClientSock.GetStream()
            Catch
                GoTo stop1
            End Try

            TipIcon(My.Resources.Connect, My.Resources.IconConnect)
            Ok.Text = "Disconnect"
            Status = NetStatus.Connected
            Message("Connected to " & Server)
            GoTo check
#End Region

#Region " CMD.Connected "
Connected:
            If ClientSock Is Nothing Then GoTo stop1
            ' Waits until a whole header is buffered so ReceiveCmd has all its bytes at hand. With
            ' fewer bytes, the pass goes straight to the sending side.
            If ClientSock.Client.Available < LenHeader Then GoTo Next1
            IsBusy = True

#Region " ReceiveCmd "
            If ReceiveCmd() Then GoTo stop1
            Cmd = Strings.Left(Header, LenCmd)
            ' The length text is compared as a string between "0000" and "9999", then
            ' range-checked as a number, and any bad header drops the link. For example,
            ' "0012TEXT" gives DataSize 12 and command "TEXT".
            If Cmd < FmtData Or Cmd > FmtMax Then GoTo stop1
            DataSize = CInt(Val(Cmd))
            If DataSize < 0 Or DataSize > MaxData Then GoTo stop1
            Cmd = Strings.Right(Header, LenCmd)
#End Region

#Region " Switch.Cmd "
            ' Each handler reads its payload first, even one it then ignores, so the stream stays
            ' aligned on the next header.
            Select Case UCase(Cmd)
                Case "LIST"
                    If ReceiveData() Then GoTo stop1
                    If Not FileCount = 0 Then GoTo Next1

                    ' LIST is accepted only while idle. A payload of n sets FileCount to -n, so
                    ' "3" gives -3. A count of zero, a negative count or a non-numeric count drops
                    ' the link.
                    FileCount = CInt(-Val(Strings.Left(Data, DataSize)))
                    If FileCount >= 0 Then GoTo stop1

                    FileN = 0 : ListError = False
                    Message("File transfer in progress")
                    ShowStatus()
                Case "FILE"
                    If ReceiveData() Then GoTo stop1
                    If FileCount >= 0 Then GoTo Next1

                    ' The name is cut to its last path component so the part file is created in
                    ' the current directory. Per-file counters restart.
                    FileName = ReceivedFileName(Strings.Left(Data, DataSize))
                    FilePos = 0 : FileSize = 0 : FileLeft = 0 : FileSeek = 0
                    FileSpeed = 0 : FileT1 = 0 : FileT2 = 0
                    FileN += 1 : FileError = False
                    UpdateStatus()
                Case "SIZE"
                    If ReceiveData() Then GoTo stop1
                    If FileCount >= 0 Then GoTo Next1

                    ' SIZE opens name plus ".part" for appending, and OpenFile returns its current
                    ' length in FileSeek as the resume offset. A 300000-byte part of a
                    ' 1000000-byte file gives FilePos 300000, FileLeft 700000 and SEEK "300000".
                    ' Read-only mode writes nothing and asks for the file from offset 0.
                    FileSize = Val(Strings.Left(Data, DataSize))
                    If FileSize < 0 Then GoTo stop1

                    If IsReadOnly Then
                        FileStream = Nothing : FileSeek = 0
                    Else
                        FileStream = OpenFile(FileName & Part, OpenType.OpenWrite, True, FileSeek)
                        If FileStream Is Nothing Then GoTo FileError
                    End If
                    ' A part file longer than the new file is cut back. With a 5000-byte part and
                    ' size 3000, it is truncated to 3000 and FileLeft becomes 0. The sender then
                    ' seeks to 3000 and answers STOP at once.
                    If FileSeek > FileSize Then _
                        FileSeek = FileSize : TruncateFile(FileStream, FileSeek)
                    FilePos = FileSeek : FileLeft = FileSize - FilePos
                    ' For an empty file no SEEK is sent. The sender sees FileLeft 0 and sends STOP
                    ' without waiting.
                    If FileSize <= 0 Then GoTo Next1

                    If SendCmd("SEEK", CStr(FileSeek)) Then GoTo stop1
                Case "SEEK"
                    If ReceiveData() Then GoTo stop1
                    If FileCount <= 0 Then GoTo Next1

                    ' SEEK applies on the sending side only and positions the file at the
                    ' requested offset. FilePointer returns 0 on failure, so any nonzero request
                    ' it cannot meet goes to the error path. A nonnegative FileSeek also releases
                    ' ReadData.
                    FileSeek = Val(Strings.Left(Data, DataSize))
                    If FileSeek < 0 Then GoTo stop1
                    FilePos = FilePointer(FileStream, FileSeek, SeekOrigin.Begin)
                    FileLeft = FileSize - FilePos
                    If FilePos = FileSeek Then GoTo Next1
                    GoTo FileError
                Case "DATA"
                    If ReceiveData() Then GoTo stop1
                    If FileCount >= 0 Then GoTo Next1
                    ' Bytes are written straight from DataBytes, not from the decoded Data. In
                    ' read-only mode, or for an empty chunk, bytes are only counted.
                    l = DataSize
                    If l = 0 Or FileStream Is Nothing Then GoTo io1

                    Try
                        FileStream.Write(DataBytes, 0, DataSize)
                    Catch
                        l = 0
                    End Try
                    If l = DataSize Then GoTo io1

' Also reached from SIZE when the part file cannot be opened. Skip mode sends SKIP and closes just
' this file, keeping its part. Otherwise QUIT is sent and the whole list ends.
FileError:
                    Message("Error writing file: " & FileName, True)
                    If FileOption = FileType.FileSkip Then
                        If SendCmd("SKIP") Then GoTo stop1
                        GoTo rec1
                    End If
                    If SendCmd("QUIT") Then GoTo stop1
                    GoTo rec2
io1:
                    ' Progress is refreshed at most once per UpdateTime seconds.
                    FilePos += l : FileLeft -= l
                    FileSpeed += l : FileT2 = TimerEx() - FileT1
                    If FileT2 <= UpdateTime Then GoTo Next1
                    FileT1 = TimerEx() : UpdateProgress()
                Case "STOP"
                    If ReceiveData() Then GoTo stop1
                    If FileCount >= 0 Then GoTo Next1

                    ' With FileT2 at 0, UpdateProgress shows the final percentage without a speed.
                    ' Bytes still left mean the sender stopped early.
                    FileT2 = 0 : UpdateProgress()
                    If FileLeft > 0 Then Message("Error receiving file: " & FileName, True)
' The part file is renamed only when every byte arrived; otherwise it stays for a later resume.
' File.Move fails when the target name exists, and MoveFile then reports an error.
rec1:
                    If Not (FileStream Is Nothing) Then
                        FileStream.Close()
                        FileStream.Dispose()
                        FileStream = Nothing
                        If FileLeft = 0 Then MoveFile(FileName & Part, FileName)
                    End If
                    GoTo rec3
                Case "SKIP"
                    If ReceiveData() Then GoTo stop1
                    If FileCount = 0 Then GoTo Next1
' Shared by a received SKIP and a local skip. The sender sends STOP and moves to the next file,
' while the receiver closes the current file as STOP does.
FileSkip:
                    Message("File skipped: " & FileName)
                    If FileCount >= 0 Then GoTo Next2
                    GoTo rec1
                Case "LAST"
                    If ReceiveData() Then GoTo stop1
                    If FileCount >= 0 Then GoTo Next1
' Ends an incoming list. The result is reported as aborted when fewer files arrived than announced
' or the last one is incomplete, unless an error was already reported and set ListError.
rec2:
                    If FileStream IsNot Nothing Then
                        FileStream.Close()
                        FileStream.Dispose()
                        FileStream = Nothing
                    End If

                    HideStatus()
                    If Not ListError Then
                        If FileN < -FileCount Or FileLeft > 0 Then
                            Message("File transfer aborted", True)
                        Else
                            Message("File transfer completed")
                        End If
                    End If
                    FileCount = 0 : FileN = 0 : ListError = False
rec3:
                    FilePos = 0 : FileSize = 0 : FileLeft = 0 : FileSeek = 0
                    FileSpeed = 0 : FileT1 = 0 : FileT2 = 0 : FileError = False
                Case "QUIT"
                    If ReceiveData() Then GoTo stop1
                    If FileCount = 0 Then GoTo Next1
' Reached from a received QUIT and from a local cancel. The sender cleans up through list1 without
' sending LAST, and the receiver through rec2.
FileCancel:
                    Message("File transfer aborted", True)
                    If FileCount >= 0 Then GoTo list1
                    GoTo rec2
                Case "TEXT"
                    If ReceiveData() Then GoTo stop1
                    ' ReceiveData decoded the payload with Encoding.Default, the same encoding
                    ' SendCmd used to produce the bytes.
                    Text = Strings.Left(Data, DataSize)
                    AddLog("You:  " & Text)
                    If IsNotifyMessages Then TipBalloon(Text)
                Case "USER"
                    If ReceiveData() Then GoTo stop1
                    ' Stored values are capped at LenName and LenPass characters.
                    UserName = Strings.Left(Data, Math.Min(DataSize, LenName))
                Case "PASS"
                    If ReceiveData() Then GoTo stop1
                    PassWord = Strings.Left(Data, Math.Min(DataSize, LenPass))
                Case "EXIT"
                    If ReceiveData() Then GoTo stop1
                    ' Marking the close as orderly makes teardown report "Connection closed".
                    IsExit = True : GoTo stop1
                Case Else
                    ' An unknown command drops the link. Its payload was not read, so the stream
                    ' could no longer be parsed.
                    If IsDebugMode Then AddLog("R:CMD:" & Cmd & "-" & DataSize & vbTab & ":" & Strings.Left(Data, 10) & " …", True, False)
                    GoTo stop1
            End Select
Next1:
            ' From here on is the sending side, which runs on every connected pass whether or not
            ' a message arrived.
            If SendText <> "" Then
                ' In this single-line If, both statements after Then run only when sending fails:
                ' the text is discarded and the link torn down.
                If SendCmd("TEXT", SendText) Then SendText = "" : GoTo stop1
                AddLog("Me:  " & SendText)
                SendText = "" : TextMsg.Text = ""
            End If

            ' A start request made while a transfer runs in either direction is dropped. Otherwise
            ' the pass announces LIST with the file count and goes to open the first file.
            If SendMode = SendType.SendStart Then
                If Not FileCount = 0 Then GoTo list3
                SendMode = SendType.SendDrag
                Message("File transfer in progress")
                ShowStatus()

                FileCount = UBound(Files) + 1
                If FileCount <= 0 Then GoTo list2

                If SendCmd("LIST", CStr(FileCount)) Then GoTo stop1
                FileN = 0 : ListError = False
                GoTo NextFile
            ElseIf SendMode = SendType.SendSkip Then
                SendMode = SendType.NoSend
                If FileCount = 0 Then GoTo SendCheck
                GoTo FileSkip
            ElseIf SendMode = SendType.SendCancel Then
                SendMode = SendType.NoSend
                If Not FileCount = 0 Then GoTo FileCancel
            End If

SendCheck:
            ' Runs only while sending. With bytes left, one chunk goes out. When the file is done,
            ' STOP is sent and the next file opened.
            If FileCount <= 0 Then GoTo check
            If FileLeft > 0 Then GoTo ReadData
            FileT2 = 0 : UpdateProgress()
Next2:
            If SendCmd("STOP") Then GoTo stop1
NextFile:
            If FileStream IsNot Nothing Then
                FileStream.Close()
                FileStream.Dispose()
                FileStream = Nothing
            End If

            ' Each file is announced with FILE and then SIZE. FileSeek -1 holds ReadData until the
            ' receiver answers SEEK, and an empty file skips that wait because FileLeft is 0.
            FileN += 1
            If FileN <= FileCount Then
                FilePath = Files(FileN - 1)
                FileName = GetFileName(FilePath)
                UpdateStatus()
                FileStream = OpenFile(FilePath, OpenType.OpenRead, False, FileSize)
                ' A file that cannot be opened is handled like a read error.
                If FileStream Is Nothing Then GoTo FileData

                If SendCmd("FILE", FileName) Then GoTo stop1
                If SendCmd("SIZE", CStr(FileSize)) Then GoTo stop1
                FilePos = 0 : FileLeft = FileSize : FileSeek = -1
                FileSpeed = 0 : FileT1 = 0 : FileT2 = 0 : FileError = False
                GoTo check
            End If

            ' LAST follows the final file. list1 is also the cancel path, which does not send
            ' LAST.
            If SendCmd("LAST") Then GoTo stop1
list1:
            If FileStream IsNot Nothing Then
                FileStream.Close()
                FileStream.Dispose()
                FileStream = Nothing
            End If

            HideStatus()
            If Not ListError Then Message("File transfer completed")
            FilePos = 0 : FileSize = 0 : FileLeft = 0 : FileSeek = 0
            FileSpeed = 0 : FileT1 = 0 : FileT2 = 0 : FileError = False
list2:
            FileCount = 0 : FileN = 0 : ListError = False
            SendFiles = "" : Files = Nothing
list3:
            SendMode = SendType.NoSend
            GoTo check

ReadData:
            ' One chunk is sent per pass, n1 = min(FileLeft, MaxBuffer). A 20000-byte file goes
            ' out as 8192, 8192 and 3616.
            If FileSeek < 0 Then GoTo check
            IsBusy = True

            If FileLeft > MaxBuffer Then n1 = MaxBuffer Else n1 = CInt(FileLeft)
            Try
                n2 = FileStream.Read(DataBytes, 0, n1)
            Catch
                n2 = 0
            End Try

            ' A short read counts as an error.
            If n1 = n2 Then GoTo rec7
FileData:
            Message("Error reading file: " & FileName, True)
            If FileOption = FileType.FileSkip Then
                If SendCmd("SKIP") Then GoTo stop1
                GoTo Next2
            End If
            If SendCmd("QUIT") Then GoTo stop1
            GoTo list1
rec7:
            ' Latin1 makes each byte one character. Passing n1 as the size makes SendCmd skip its
            ' text re-encoding.
            Data = Latin1.GetString(DataBytes, 0, n2)
            If SendCmd("DATA", Data, n1) Then GoTo stop1
            FilePos = FilePos + n1 : FileLeft = FileLeft - n1
            FileSpeed = FileSpeed + n1 : FileT2 = TimerEx() - FileT1
            If FileT2 > UpdateTime Then
                FileT1 = TimerEx() : UpdateProgress()
            End If
#End Region
#End Region

#Region " POST.Check "
check:
            ' Without turbo the pass ends here, and the next Timer tick continues. With turbo the
            ' loop yields with DoEvents and the shortest sleep, then goes round again.
            If Not IsTurboMode Then Exit Do
            IsBusy = False
            Application.DoEvents()
            Thread.Sleep(TimeSpan.FromTicks(1))
#End Region
        Loop

        If Not Timer.Enabled Then Timer.Enabled = True
    End Sub
#End Region

#Region " Private.Funcs "
    '----------------------------------------------------------------------
    Private Sub Message(ByRef Text As String, _
        Optional ByVal DoError As Boolean = False)

        ' DoError sets both flags. ListError suppresses the later "File transfer completed"
        ' summary.
        If DoError Then FileError = True : ListError = True
        TipText(Text)
        If IsNotifyEvents Then TipBalloon(Text)
        If IsDebugMode Then AddLog(IIf(DoError, "Error", "Info") & vbTab & ":" & Text, True, False)
    End Sub
    '----------------------------------------------------------------------
    Private Sub AddLog(Optional ByVal Text As String = "", _
        Optional ByVal AddCr As Boolean = True, _
        Optional ByVal AddTime As Boolean = True)

        ' Entries get an "H:mm" stamp, and CRLF is added only between entries.
        If AddTime Then Text = TimeStamp() & "  " & Text
        If AddCr AndAlso Log.TextLength > 0 Then Text = vbCrLf & Text
        Log.AppendText(Text) : Log.ScrollToCaret()
    End Sub
    '----------------------------------------------------------------------
    Private Function ReceiveCmd() As Boolean
        ' Returns True on failure, as ReceiveData and SendCmd do, so callers go to teardown. The
        ' loop repeats until all LenHeader bytes are read.
        Dim nb1 As Integer, p1 As Integer = 0, p2 As Integer = LenHeader

        Try
            Do
                nb1 = DataStream.Read(HeaderBytes, p1, p2)
                p1 += nb1 : p2 -= nb1
            Loop While p2 > 0

            Header = System.Text.Encoding.Default.GetString(HeaderBytes, 0, LenHeader)
            Return p2 <> 0
        Catch
            Return True
        End Try
    End Function
    '----------------------------------------------------------------------
    Private Function ReceiveData() As Boolean
        Dim nb1 As Integer, nb2 As Integer, p1 As Integer
        ' An empty payload reads nothing and succeeds. The loop stops early if Read returns 0,
        ' leaving nb2 above zero and reporting failure.
        If DataSize > 0 Then
            p1 = 0 : nb2 = DataSize
            Try
                Do
                    nb1 = DataStream.Read(DataBytes, p1, nb2)
                    p1 += nb1 : nb2 -= nb1
                Loop While nb2 > 0 And nb1 > 0
                Data = System.Text.Encoding.Default.GetString(DataBytes, 0, DataSize)
                ReceiveData = nb2 <> 0
            Catch
                ReceiveData = True
            End Try
        Else
            ReceiveData = False
        End If
        If IsDebugMode Then
            If UCase(Cmd) = "DATA" Then
                ' The DATA preview is limited to LenName characters, with control characters shown
                ' as dots.
                AddLog("R:" & Cmd & "·" & DataSize & vbTab & ":" & DotText(Strings.Left(Data, Math.Min(DataSize, LenName))) & " …", True, False)
            Else
                AddLog("R:" & Cmd & "·" & DataSize & vbTab & ":" & Strings.Left(Data, DataSize), True, False)
            End If
        End If
    End Function
    '----------------------------------------------------------------------
    Private Function SendCmd(Optional ByRef Cmd As String = "EXIT", Optional ByRef Data As String = "", _
        Optional ByVal DataSize As Integer = 0) As Boolean
        ' Cmd and Data are ByRef. Building the header reassigns Cmd, and the truncation to MaxData
        ' writes back into the caller's Data variable.
        Dim Bytes As String = Data 'the data as sent, one char for each byte

        If DataSize <= 0 Then DataSize = Len(Data)
        If DataSize > MaxData Then DataSize = MaxData : Data = Strings.Left(Data, DataSize)
        ' Non-DATA text is encoded with Encoding.Default and mapped through Latin1 to one
        ' character per byte, so DataSize counts bytes. If Default writes "é" as two bytes,
        ' SendCmd("TEXT", "é") sends "0002TEXT" plus those two bytes. DATA payloads are already
        ' one character per byte.
        If UCase(Cmd) <> "DATA" Then
            Bytes = Latin1.GetString(System.Text.Encoding.Default.GetBytes(Strings.Left(Data, DataSize)))
            DataSize = Math.Min(Len(Bytes), MaxData)
        End If

        If IsDebugMode Then
            If UCase(Cmd) = "DATA" Then
                AddLog("S:" & Cmd & "-" & DataSize & vbTab & ":" & DotText(Strings.Left(Data, Math.Min(DataSize, LenName))) & " …", True, False)
            Else
                AddLog("S:" & Cmd & "-" & DataSize & vbTab & ":" & Data, True, False)
            End If
        End If

        ' For example, SendCmd("SIZE", "1048576") produces "0007SIZE1048576", which is 15 bytes.
        Cmd = Format(DataSize, FmtData) & Cmd
        If DataSize > 0 Then
            If DataSize = Len(Bytes) Then
                Cmd += Bytes
            Else
                Cmd += Strings.Left(Bytes, DataSize)
            End If
        End If

        Try
            ' Latin1 writes each character as its own byte, so Len(Cmd) is the byte count.
            DataStream.Write(Latin1.GetBytes(Cmd), 0, Len(Cmd))
            SendCmd = False
        Catch
            SendCmd = True
        End Try
    End Function
#End Region

#Region " Form.Funcs "
#Region " Form.Update "
    '----------------------------------------------------------------------
    Private Sub UpdateStatus()
        Dim Text As String, n As Integer

        ' The sign of FileCount picks the wording, and the count is shown only for lists of more
        ' than one file, as in "Receiving 2 of 3:  a.zip". The bar is assigned only when the text
        ' changes.
        If FileCount > 0 Then
            Text = "Sending"
        ElseIf FileCount < 0 Then
            Text = "Receiving"
        Else
            Exit Sub
        End If

        n = Math.Abs(FileCount)
        If n > 1 Then Text += " " & FileN & " of " & n
        Text += ":  " & FileName

        If StatusBar.Text <> Text Then StatusBar.Text = Text
    End Sub
    '----------------------------------------------------------------------
    Private Sub UpdateProgress()
        Dim Percent As Double, Speed As String = "", Time1 As Double, Time2 As String = ""
        ' The bytes since the last refresh are divided by FileT2 to give bytes per second. For
        ' example, 4194304 bytes in 0.52 s is about 8066000 B/s, shown as "7.69 MB/s". Remaining
        ' time appears only when it is under a week.
        If FileT2 <= 0 Then FileSpeed = 0 Else FileSpeed /= FileT2
        If FileSize > 0 Then Percent = FilePos / FileSize * 100

        If FileSpeed >= 1 Then
            Time1 = (FileSize - FilePos) / FileSpeed
            Speed = "  -  " & NumX(FileSpeed) & "/s"
            If Time1 < 7 * 24 * 60 * 60 Then _
                Time2 = "  -  " & TimeX(Time1)
        End If
        ' The value is tenths of a percent, so 42.57% gives 425.
        ProgressBar.UpdateValueText(CInt(Int(Percent * 10)), Int(Percent) & "%  of  " & _
            NumX(FileSize) & Speed & Time2)
        ' The tray tooltip is cut to 63 characters.
        NotifyIcon.Text = Strings.Left(Int(Percent) & "% - " & FileName & Time2, 63)
        If Not ProgressBar.Visible Then ProgressBar.Visible = True
        FileSpeed = 0
    End Sub
    '----------------------------------------------------------------------
    Private Sub ShowStatus()
        Ok.Text = "Stop"
        TipIcon(My.Resources.Transfer, My.Resources.IconTransfer)
    End Sub
    '----------------------------------------------------------------------
    Private Sub HideStatus()
        ProgressBar.Visible = False
        Ok.Text = "Disconnect"
        TipIcon(My.Resources.Connect, My.Resources.IconConnect)
    End Sub
#End Region

#Region " Select.Proc "
    '----------------------------------------------------------------------
    Private Sub GetOpenFiles()
        If Not (Status = NetStatus.Connected) Or Not (FileCount = 0) Then Exit Sub

        OpenFileDialog.InitialDirectory = Environment.CurrentDirectory
        ' With multiselect on, the name box is cleared so the previous selection is not offered
        ' again.
        If OpenFileDialog.Multiselect Then OpenFileDialog.FileName = ""
        If OpenFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub

        Files = OpenFileDialog.FileNames
        If UBound(Files) >= 0 Then SendMode = SendType.SendStart
    End Sub
    '----------------------------------------------------------------------
    Private Sub PasteFiles()
        If Status <> NetStatus.Connected Or Not (FileCount = 0) Then Exit Sub

        If Clipboard.ContainsFileDropList Then
            Files = DirectCast(Clipboard.GetData(DataFormats.FileDrop), System.String())
        ElseIf Clipboard.ContainsText Then
            ' Pasted text is taken as one path per line. "a.txt CRLF CRLF b.txt CRLF" becomes
            ' "a.txt" Chr(0) "b.txt" after normalising line ends, collapsing empty lines and
            ' stripping the ends, and splits into two paths.
            Dim s As String = Chr(0) & Replace(Replace(Replace(Clipboard.GetText, vbCrLf, vbCr), vbCrCr, vbCr), vbCr, Chr(0))
            While Strings.Left(s, 1) = Chr(0) : s = Mid(s, 2) : End While
            While Strings.Right(s, 1) = Chr(0) : s = Strings.Left(s, Len(s) - 1) : End While
            Files = Split(s, Chr(0))
        End If

        If Files IsNot Nothing AndAlso UBound(Files) >= 0 Then SendMode = SendType.SendStart
    End Sub
    '----------------------------------------------------------------------
    Private Sub SelectFolder()
        ' The folder is locked only during a live transfer. It can be changed while disconnected.
        If Status = NetStatus.Connected And Not (FileCount = 0) Then Exit Sub
        FolderBrowser.SelectedPath = Environment.CurrentDirectory
        If FolderBrowser.ShowDialog(Me) = DialogResult.OK Then _
            Environment.CurrentDirectory = FolderBrowser.SelectedPath
    End Sub
#End Region

#Region " Tips.Proc "
    '----------------------------------------------------------------------
    Private Sub TipText(Optional ByRef Text As String = "")
        StatusBar.Text = Text
        ' An empty text shows the assembly name in the tooltip, cut to 63 characters.
        NotifyIcon.Text = Strings.Left(CStr(IIf(Text <> "", Text, My.Application.Info.AssemblyName)), 63)
    End Sub
    '----------------------------------------------------------------------
    Private Sub TipIcon(ByRef Image As Image, ByRef Icon As Icon)
        NotifyIcon.Icon = Icon : State.Image = Image
    End Sub
    '----------------------------------------------------------------------
    Private Sub TipBalloon(ByRef Text As String)
        ' Empty texts raise no balloon and no sound.
        If Text = "" Then Exit Sub
        NotifyIcon.BalloonTipText = Text : NotifyIcon.ShowBalloonTip(BalloonTime)
        If IsPlaySounds Then SystemSounds.Exclamation.Play()
    End Sub
#End Region

#Region " Menu.Proc "
    '----------------------------------------------------------------------
    Private Sub ShowHelp()
        MessageBox.Show(My.Application.Info.AssemblyName & _
" is a program to transfer files between two computers without using a server for the connection." & vbCrLf & vbCrLf & _
"To connect the two computers, enter the IP or the address of the remote computer in the ""Address"" text box and click the ""Connect"" button. In the remote computer just click ""Connect"" to accept the connection. When the two computers are connected, click the ""Send files"" button to select the files that must be transferred and the files will be sent to the remote computer." & vbCrLf & vbCrLf & _
"To send a message to the remote computer, type the message in the text box at the bottom of the window. Click the ""Send message"" button or press ""Enter"" and the message will be shown in the chat box of the remote computer." & vbCrLf & vbCrLf & _
"The icon in the taskbar shows the current status of the connection. Click with the right mouse button on the icon to show the contextual menu and access the program configuration.", _
My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    '----------------------------------------------------------------------
    Private Sub ShowMainWindow()
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub
    '----------------------------------------------------------------------
    Private Sub ShowMenu(Optional ByRef C As Control = Nothing)
        If Not C Is Nothing Then
            ' The menu opens just below the given control, or at the mouse cursor when none is
            ' given.
            MainMenu.Show(C, New Point(0, C.Height))
        Else
            MainMenu.Show(New Point(System.Windows.Forms.Cursor.Position.X - 8, System.Windows.Forms.Cursor.Position.Y))
        End If
    End Sub
#End Region

#Region " Text.Proc "
    '----------------------------------------------------------------------
    Private Function TimeStamp() As String
        Dim d As DateTime = DateTime.Now
        ' Hours are not padded and minutes are, so 9:05 reads "9:05".
        TimeStamp = CStr(d.Hour) & ":" & Format(d.Minute, "00")
    End Function
    '----------------------------------------------------------------------
    Private Function TimerEx() As Double
        ' Seconds since DateTime.MinValue. Only differences between two calls are used.
        TimerEx = (DateTime.Now - DateTime.MinValue).TotalSeconds
    End Function
    '----------------------------------------------------------------------
    Private Function NumX(ByVal N As Double) As String
        ' Thresholds are powers of 1024, so 1536 gives "1.50 KB". A decimal comma is replaced so
        ' the point shows whatever the culture.
        Select Case N
            Case Is < 1024
                NumX = CStr(Int(N) & IIf(Int(N) = 1, " byte", " bytes"))
            Case Is < 1048576.0
                NumX = Replace(Format(N / 1024, "0.00 KB"), ",", ".")
            Case Is < 1073741824.0
                NumX = Replace(Format(N / 1048576.0, "0.00 MB"), ",", ".")
            Case Is < 1099511627776.0
                NumX = Replace(Format(N / 1073741824.0, "0.00 GB"), ",", ".")
            Case Else
                NumX = Replace(Format(N / 1099511627776.0, "0.00 TB"), ",", ".")
        End Select
    End Function
    '----------------------------------------------------------------------
    Private Function TimeX(ByVal N As Double) As String
        ' The value is clamped to 0 to 365 days, then rounded down to a coarse unit. 37 gives "35
        ' seconds", 125 gives "2 minutes" and 7200 gives "2 hours".
        If N < 0 Then
            N = 0
        ElseIf N > 31536000 Then
            N = 31536000
        End If

        Select Case N
            Case Is < 10
                N = Int(N)
                TimeX = CStr(N & IIf(N = 1, " second", " seconds"))
            Case Is < 60
                N = Int(N / 5) * 5
                TimeX = CStr(N & IIf(N = 1, " second", " seconds"))
            Case Is < 3600
                N = Int(N / 60)
                TimeX = CStr(N & IIf(N = 1, " minute", " minutes"))
            Case Is < 86400
                N = Int(N / 3600)
                TimeX = CStr(N & IIf(N = 1, " hour", " hours"))
            Case Else
                N = Int(N / 86400)
                TimeX = CStr(N & IIf(N = 1, " day", " days"))
        End Select
    End Function
    '----------------------------------------------------------------------
    Private Function ParamS(ByRef Cmd As String) As String
        Dim i As Integer

        ' Takes the first space-delimited token and leaves the rest in Cmd. "Window 100 200"
        ' returns "Window" and leaves "100 200".
        Cmd = LTrim(Cmd)
        i = InStr(Cmd, " ")
        If i <> 0 Then
            ParamS = Strings.Left(Cmd, i - 1)
            Cmd = Mid(Cmd, i + 1)
        Else
            ParamS = Cmd
            Cmd = ""
        End If
    End Function
    '----------------------------------------------------------------------
    Private Function ParamN(ByRef Cmd As String) As Integer
        Dim i As Integer

        ' Works like ParamS but converts the token with Val, so non-numeric text yields 0.
        Cmd = LTrim(Cmd)
        i = InStr(Cmd, " ")
        If i <> 0 Then
            ParamN = CInt(Val(Strings.Left(Cmd, i - 1)))
            Cmd = Mid(Cmd, i + 1)
        Else
            ParamN = CInt(Val(Cmd))
            Cmd = ""
        End If
    End Function
    '----------------------------------------------------------------------
    Private Function DotText(ByRef Text As String) As String
        ' Works on a copy, so the caller's string is unchanged.
        Dim s As String = Text

        For i As Integer = 1 To Len(s)
            If Mid(s, i, 1) < " " Then Mid(s, i, 1) = "."
        Next
        DotText = s
    End Function
#End Region

#Region " File.Proc "
    '----------------------------------------------------------------------
    Private Function EXEPath() As String
        Dim s As String = My.Application.Info.DirectoryPath

        ' Gives the folder plus assembly name, and the ini file is that path with ".ini" appended.
        If s <> "" AndAlso Strings.Right(s, 1) <> "\" Then s &= "\"
        s &= My.Application.Info.AssemblyName
        EXEPath = s
    End Function
    '----------------------------------------------------------------------
    Private Function GetFileName(ByRef Path As String) As String
        ' Keeps the text after the last backslash: "C:\docs\a.txt" gives "a.txt".
        Dim i As Integer = InStrRev(Path, "\")

        If i <> 0 Then
            GetFileName = Mid(Path, i + 1)
        Else
            GetFileName = Path
        End If
    End Function
    '----------------------------------------------------------------------
    Private Function ReceivedFileName(ByVal Name As String) As String
        ' Keeps what follows the last "\", "/" or ":", so "sub/dir\x.bin" gives "x.bin".
        ' LastIndexOfAny returns -1 when none is found, and Substring(0) then keeps the whole
        ' name. "." and ".." become empty.
        Dim i As Integer = Name.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c})

        Name = Name.Substring(i + 1)
        If Name = "." Or Name = ".." Then Name = ""
        ReceivedFileName = Name
    End Function
    '----------------------------------------------------------------------
    Private Function GetFilePath(ByRef Path As String) As String
        ' Keeps everything up to and including the last backslash, or returns "" when there is
        ' none.
        Dim i As Integer = InStrRev(Path, "\")

        If i <> 0 Then
            GetFilePath = Strings.Left(Path, i)
        Else
            GetFilePath = ""
        End If
    End Function
    '----------------------------------------------------------------------
    Private Function FilePointer(ByVal FileHandle As FileStream, _
        Optional ByRef Position As Double = 0, _
        Optional ByVal Mode As SeekOrigin = SeekOrigin.Begin) As Double

        ' Returns the new absolute position, or 0 when the seek throws.
        Try
            FilePointer = FileHandle.Seek(CLng(Position), Mode)
        Catch
            FilePointer = 0
        End Try
    End Function
    '----------------------------------------------------------------------
    Private Sub TruncateFile(ByVal FileHandle As FileStream, ByRef Position As Double)
        ' Errors are ignored, and the caller goes on with the size it asked for.
        Try
            FileHandle.SetLength(CLng(Position))
        Catch
        End Try
    End Sub
    '----------------------------------------------------------------------
    Private Sub MoveFile(ByRef Src As String, ByRef Dst As String)
        Try
            File.Move(Src, Dst)
        Catch
            Message("Error writing file: " & Dst, True)
        End Try
    End Sub
    '----------------------------------------------------------------------
    Private Function OpenFile(ByRef Name As String, _
        Optional ByVal Mode As OpenType = OpenType.OpenRead, _
        Optional ByVal Append As Boolean = False, _
        Optional ByRef FileSize As Double = 0) As FileStream

        Dim fs As FileStream

        Try
            ' FileSize receives the file's length. The sender uses it as the size to announce, and
            ' the receiver as its resume offset. Append moves to the end, and any exception
            ' returns Nothing.
            Select Case Mode
                Case OpenType.OpenRead
                    fs = New FileStream(Name, FileMode.Open, FileAccess.Read, FileShare.Read)
                Case OpenType.OpenWrite
                    ' OpenOrCreate keeps existing bytes for resuming, and FileShare.Read lets
                    ' other programs read the file meanwhile.
                    fs = New FileStream(Name, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read)
                Case OpenType.OpenNew
                    File.Move(Name, Name)
                    fs = New FileStream(Name, FileMode.Create, FileAccess.ReadWrite, FileShare.Read)
                Case Else
                    fs = Nothing
            End Select

            If Not fs Is Nothing Then
                FileSize = fs.Length
                If Append Then fs.Seek(0, SeekOrigin.End)
            End If
        Catch
            fs = Nothing
        End Try

        OpenFile = fs
    End Function
    '----------------------------------------------------------------------
    Private Sub UpdateFile(ByRef Name As String, ByRef Text As String)
        Dim s As String

        Try
            ' A missing or unreadable file counts as empty. The file is rewritten only when its
            ' content differs.
            s = File.ReadAllText(Name, System.Text.Encoding.Default)
        Catch
            s = ""
        End Try

        Try
            If Text <> s Then File.WriteAllText(Name, Text, System.Text.Encoding.Default)
        Catch
        End Try
    End Sub
    '----------------------------------------------------------------------
    Private Function LoadFile(ByRef Name As String) As String
        Try
            LoadFile = File.ReadAllText(Name, System.Text.Encoding.Default)
        Catch
            LoadFile = ""
        End Try
    End Function
    '----------------------------------------------------------------------
    Private Sub ParseCommands(ByRef Cmd As String)
        ' Tokens are space-separated, case-insensitive and applied in order, so a later token
        ' wins. ParamS consumes each token, so Continue While still makes progress. An exception
        ' in one token is swallowed and parsing goes on.
        Dim s As String, x As String

        While Cmd <> ""
            Try
                s = Trim(ParamS(Cmd))
                x = LCase(s)
                If x = "" Then
                    Continue While
                ElseIf x = "debug" Then
                    IsDebug = True
                ElseIf x = "wait" Then
                    Url.Text = ""
                    Mode = NetMode.Connect
                ElseIf x = "notifyevents" Then
                    IsNotifyEvents = True
                ElseIf x = "nonotifyevents" Then
                    IsNotifyEvents = False
                ElseIf x = "notifymessages" Then
                    IsNotifyMessages = True
                ElseIf x = "nonotifymessages" Then
                    IsNotifyMessages = False
                ElseIf x = "playsounds" Then
                    IsPlaySounds = True
                ElseIf x = "noplaysounds" Then
                    IsPlaySounds = False
                ElseIf x = "autoconnect" Then
                    IsAutoConnect = True : Mode = NetMode.Connect
                ElseIf x = "noautoconnect" Then
                    ' This also cancels a connect requested by an earlier address token.
                    IsAutoConnect = False : Mode = NetMode.None
                ElseIf x = "startminimized" Then
                    IsStartMinimized = True
                ElseIf x = "nostartminimized" Then
                    IsStartMinimized = False
                ElseIf x = "debugmode" Then
                    IsDebugMode = True
                ElseIf x = "nodebugmode" Then
                    IsDebugMode = False
                ElseIf x = "readonly" Then
                    IsReadOnly = True
                ElseIf x = "noreadonly" Then
                    IsReadOnly = False
                ElseIf x = "saveconfig" Then
                    IsSaveConfig = True
                ElseIf x = "nosaveconfig" Then
                    IsSaveConfig = False
                ElseIf x = "window" Then
                    Me.Left = ParamN(Cmd)
                    Me.Top = ParamN(Cmd)
                ElseIf x = "folder" Then
                    ' Folder takes the rest of the line as a path, spaces included, and ends
                    ' parsing. This is why SaveCommands writes it last.
                    s = Trim(Cmd) : Cmd = ""
                    If s <> "" Then _
                        Environment.CurrentDirectory = s
                    Exit While
                Else
                    ' Any other token is taken as the address and requests a connection, so a
                    ' saved address connects again at the next start.
                    Url.Text = s
                    Mode = NetMode.Connect
                End If
            Catch
            End Try
        End While
    End Sub
    '----------------------------------------------------------------------
    Private Sub SaveCommands()
        ' Everything is written as one line of tokens. When minimized or maximized, the window
        ' position comes from RestoreBounds, so the normal position is kept.
        UpdateFile(EXEPath() & ".ini", _
            IIf(Url.Text <> "", Url.Text & " ", "") & _
            IIf(IsNotifyEvents, "NotifyEvents ", "") & _
            IIf(IsNotifyMessages, "NotifyMessages ", "") & _
            IIf(IsPlaySounds, "PlaySounds ", "") & _
            IIf(IsAutoConnect, "AutoConnect ", "") & _
            IIf(IsStartMinimized, "StartMinimized ", "") & _
            IIf(IsDebugMode, "DebugMode ", "") & _
            IIf(IsReadOnly, "ReadOnly ", "") & _
            IIf(IsSaveConfig, "SaveConfig ", "") & _
"Window " & _
            IIf(Me.WindowState = FormWindowState.Normal, Me.Left, Me.RestoreBounds.Left) & " " & _
            IIf(Me.WindowState = FormWindowState.Normal, Me.Top, Me.RestoreBounds.Top) & " " & _
            "Folder " & Environment.CurrentDirectory)
    End Sub
#End Region
#End Region

End Class
