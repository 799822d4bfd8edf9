#Region " Imports "

Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Xunit

#End Region

#Region " Tests "

'/ Drives a shown frmMain as a user would; one class, so the forms never run in parallel.
Public Class frmMainTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with its own fresh form and
    ''' disposes it afterwards.
    ''' </summary>
    Private cFrmMain As New frmMain

    Sub New()
        ' Showing the form first lets PerformClick work, since it does nothing on a control that
        ' cannot be selected.
        Me.cFrmMain.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' If a test left the server listening, click Stop and wait for the caption to change back,
        ' so the port is released before the form goes away.
        If Me.button.Text = "Stop" Then Me.button.PerformClick()
        waitFor(Function() Me.button.Text = "Listen")
        Me.cFrmMain.Dispose()
    End Sub

#Region " Helpers "

    Private ReadOnly Property button() As Button
        Get
            Return CType(Me.cFrmMain.Controls("butListen"), Button)
        End Get
    End Property

    Private ReadOnly Property list() As ListBox
        Get
            Return CType(Me.cFrmMain.Controls("lbxData"), ListBox)
        End Get
    End Property

    '/ Types the port and clicks Listen.
    Private Sub listen(ByVal stPort As String)
        Me.cFrmMain.Controls("txtPort").Text = stPort
        Me.button.PerformClick()
    End Sub

    '/ Clicks Listen and closes the message box it shows; returns whether one was shown.
    Private Function listenShowsMessage(ByVal stPort As String) As Boolean
        Dim blnShown As Boolean = False
        ' This Windows Forms timer ticks on the UI thread, so it still fires while the click waits
        ' inside a modal message box. Any open form other than frmMain counts as that box.
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick, Sub()
                                        ' The forms are copied into a list first, because closing
                                        ' one changes Application.OpenForms during the loop.
                                        For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList
                                            If oForm IsNot Me.cFrmMain Then blnShown = True : oForm.Close()
                                        Next
                                    End Sub
            oTimer.Start()
            Me.listen(stPort)
        End Using
        Return blnShown
    End Function

    '/ A port that nothing listens on.
    Private Shared Function freePort() As Integer
        ' Binding port 0 lets the system pick an unused port. The socket closes when the Using
        ' ends, which frees that port for the test.
        Using oSocket As Socket = exclusiveSocket(0)
            Return CType(oSocket.LocalEndPoint, IPEndPoint).Port
        End Using
    End Function

    '/ Binds a port as another program would: Mono shares a port between its own sockets unless told not to.
    Private Shared Function exclusiveSocket(ByVal iPort As Integer) As Socket
        ' This is a UDP socket because the server listens for datagrams.
        Dim oSocket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        oSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, False)
        oSocket.Bind(New IPEndPoint(IPAddress.Any, iPort))
        Return oSocket
    End Function

    Private Shared Sub send(ByVal iPort As Integer, ByVal oData() As Byte)
        Using oClient As New UdpClient
            ' The client is not bound to a port, so the system picks the sending port.
            oClient.Send(oData, oData.Length, "127.0.0.1", iPort)
        End Using
    End Sub

    '/ The listen thread sets the list and the caption; wait for it.
    Private Shared Function waitFor(ByVal oCondition As Func(Of Boolean)) As Boolean
        ' The wait gives up after five seconds. DoEvents lets the form handle updates passed back
        ' from the listen thread between checks.
        Dim oDeadline As Date = Now.AddSeconds(5)
        While Not oCondition() AndAlso Now < oDeadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' The condition is checked once more, so the result reflects the state at the moment the
        ' wait ended.
        Return oCondition()
    End Function

#End Region

#Region " Window "

    <Fact>
    Public Sub startShowsPortListenAndEmptyList()
        ' This checks that frmMain is the class holding the assembly's entry point, i.e. the
        ' startup form.
        Assert.Equal(GetType(frmMain), GetType(frmMain).Assembly.EntryPoint.DeclaringType)
        Assert.Equal("Protocols - UDP - Server", Me.cFrmMain.Text)
        Assert.Equal("1001", Me.cFrmMain.Controls("txtPort").Text)
        Assert.Equal("Listen", Me.button.Text)
        Assert.Empty(Me.list.Items)
    End Sub

    <Fact>
    Public Sub listenShowsEachDatagramAsTimeAndAsciiText()
        '/ Makes a change from the listen thread throw, as it may on Windows.
        Control.CheckForIllegalCrossThreadCalls = True
        Dim iPort As Integer = freePort()
        Me.listen(iPort.ToString)
        Assert.Equal("Stop", Me.button.Text)

        ' The time is read before sending, so a minute that rolls over before the check still
        ' matches one of the two strings.
        Dim stBefore As String = Now.ToShortTimeString
        send(iPort, Text.Encoding.ASCII.GetBytes("hello"))
        ' The ASCII decoder turns byte 200, which is outside 0–127, into "?", so this datagram is
        ' expected to appear as "h?i".
        send(iPort, New Byte() {104, 200, 105})
        Assert.True(waitFor(Function() Me.list.Items.Count = 2))

        ' Each item is "time::text", so the part before the first "::" is the time.
        Dim stTime As String = Me.list.Items(0).ToString.Split(New String() {"::"}, StringSplitOptions.None)(0)
        Assert.Contains(stTime, {stBefore, Now.ToShortTimeString})
        Assert.Equal(stTime & "::hello", Me.list.Items(0))
        Assert.EndsWith("::h?i", Me.list.Items(1).ToString)
    End Sub

    <Fact>
    Public Sub stopFreesThePortAndListenWorksAgain()
        Dim iPort As Integer = freePort()
        Me.listen(iPort.ToString)
        Me.button.PerformClick()
        Assert.True(waitFor(Function() Me.button.Text = "Listen"))

        ' The exclusive bind throws, and the test fails, unless Stop really released the port.
        exclusiveSocket(iPort).Close()

        ' The second click reuses the port still typed in txtPort.
        Me.button.PerformClick()
        Assert.Equal("Stop", Me.button.Text)
        send(iPort, Text.Encoding.ASCII.GetBytes("again"))
        Assert.True(waitFor(Function() Me.list.Items.Count = 1))
    End Sub

#End Region

#Region " Mistakes "

    <Fact>
    Public Sub nonNumericPortShowsMessageAndCaptionStaysListen()
        Assert.True(Me.listenShowsMessage("abc"))
        Assert.Equal("Listen", Me.button.Text)
    End Sub

    <Fact>
    Public Sub portInUseShowsMessageAndCaptionStaysListen()
        Using oSocket As Socket = exclusiveSocket(0)
            ' The socket stays bound while Listen is clicked, so the form's own bind on this port
            ' fails.
            Dim iPort As Integer = CType(oSocket.LocalEndPoint, IPEndPoint).Port
            Assert.True(Me.listenShowsMessage(iPort.ToString))
        End Using
        Assert.Equal("Listen", Me.button.Text)
    End Sub

#End Region

#Region " serverUDP "

    <Fact>
    Public Sub serverRaisesSenderAndBytesThenStopped()
        ' This test drives serverUDP directly, with no form involved.
        Dim oServer As New serverUDP
        Dim oSender As IPEndPoint = Nothing
        Dim oData() As Byte = Nothing
        Dim blnStopped As Boolean = False
        AddHandler oServer.receivedData, Sub(iEndPoint, iData)
                                             oSender = iEndPoint
                                             oData = iData
                                         End Sub
        AddHandler oServer.serverStopped, Sub() blnStopped = True

        Dim iPort As Integer = freePort()
        oServer.start(iPort)

        ' Binding port 0 gives the client a known local port, which can then be compared with the
        ' sender the server reports.
        Using oClient As New UdpClient(0)
            oClient.Send(New Byte() {1, 2, 255}, 3, "127.0.0.1", iPort)
            Assert.True(waitFor(Function() oData IsNot Nothing))
            Assert.Equal(CType(oClient.Client.LocalEndPoint, IPEndPoint).Port, oSender.Port)
        End Using
        Assert.Equal(New Byte() {1, 2, 255}, oData)

        oServer.stop()
        ' The stopped event may arrive from the listen thread, so the test waits for the flag
        ' rather than checking it at once.
        Assert.True(waitFor(Function() blnStopped))
    End Sub

#End Region

End Class

#End Region
