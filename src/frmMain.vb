#Region " Option Statements "

Option Explicit On
Option Strict On
Option Infer Off

#End Region

#Region " Imports "

Imports System.Net

#End Region

#Region " Server "

Public Class frmMain

#Region " Control Handlers "

#Region " Form "

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#End Region


    'Open fields.
    Private WithEvents cUDPServer As New serverUDP

#Region " cUDPServer Events "

    Private Sub cUDPServer_receivedData(ByVal iEndPoint As System.Net.IPEndPoint, ByVal oData() As Byte) Handles cUDPServer.receivedData
        ' ASCII decoding turns any byte above 127 into a question mark.
        Dim stData As String = System.Text.Encoding.ASCII.GetString(oData)
        '/ The event comes on the listen thread; the form's own thread changes the list.
        Me.Invoke(New MethodInvoker(Sub() Me.lbxData.Items.Add(Now.ToShortTimeString & "::" & stData)))
    End Sub

    Private Sub cUDPServer_serverStopped() Handles cUDPServer.serverStopped
        Me.Invoke(New MethodInvoker(Sub() Me.butListen.Text = "Listen"))
    End Sub

#End Region

#Region " GUI Events "

    Private Sub butListen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butListen.Click
        ' The caption doubles as the running state; only serverStopped sets it back to Listen.
        If Me.butListen.Text = "Listen" Then
            ' CInt throws on non-numeric text, and start throws if the port is taken; either
            ' way the caption stays Listen and a message box tells why.
            Try
                Me.cUDPServer.start(CInt(Me.txtPort.Text))
                Me.butListen.Text = "Stop"
            Catch oException As Exception
                MessageBox.Show(oException.Message, Me.Text)
            End Try
        Else
            Me.cUDPServer.stop()
        End If

    End Sub

    Private Sub lbxData_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxData.SelectedIndexChanged

    End Sub

#End Region

End Class

#End Region
