Option Strict On
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class serverUDP

    ''' <summary>
    ''' Both events are raised on the listen thread, not the thread that called start.
    ''' </summary>
    Public Event receivedData(ByVal iEndPoint As IPEndPoint, ByVal oData() As Byte)
    Public Event serverStopped()

    '/ Port to use.
    Private cIntPort As Integer

    '/ Server.
    Private cUdpServer As UdpClient

    '/ Listen thread.
    Private cTrdListenThread As Thread

    '/ Starts the server.
    '/ <param name="iPort">Port to listen on.</param>
    Public Sub start(ByVal iPort As Integer)
        'Set port.
        Me.cIntPort = iPort

        'Start server.
        Me.cUdpServer = New UdpClient(Me.port)

        'Start thread.
        Me.cTrdListenThread = New Thread(New ThreadStart(AddressOf doListen))
        ' A background thread does not keep the process alive once the form closes.
        Me.cTrdListenThread.IsBackground = True
        Me.cTrdListenThread.Start()


    End Sub

    '/ Stops the server.
    Public Sub [stop]()
        ' Closing makes the blocked Receive throw, which ends the listen loop and raises
        ' serverStopped.
        Me.cUdpServer.Close()
    End Sub

    '/ Endlessly listens for data.
    Private Sub doListen()

        Try
            While True

                'Get data.
                Dim oEndPoint As New IPEndPoint(IPAddress.Any, 0)
                ' Blocks until a datagram arrives, then overwrites oEndPoint with the sender's
                ' address.
                Dim oReceivedData() As Byte = Me.cUdpServer.Receive(oEndPoint)

                'Raise event for subclassers.
                RaiseEvent receivedData(oEndPoint, oReceivedData)

            End While

        Catch

        Finally

            '/ Frees the port however the loop ended; closing twice does no harm.
            Me.cUdpServer.Close()

            'Raise event for subclassers.
            RaiseEvent serverStopped()

        End Try

    End Sub

    '/ Gets the current port.
    '/ <value>The current port.</value>
    Public ReadOnly Property port() As Integer
        Get
            Return Me.cIntPort
        End Get
    End Property

End Class
