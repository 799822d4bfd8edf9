<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents butListen As System.Windows.Forms.Button
    Friend WithEvents lbxData As System.Windows.Forms.ListBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.butListen = New System.Windows.Forms.Button
        Me.lbxData = New System.Windows.Forms.ListBox
        Me.lblPort = New System.Windows.Forms.Label
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'butListen
        '
        Me.butListen.Location = New System.Drawing.Point(360, 224)
        Me.butListen.Name = "butListen"
        Me.butListen.Size = New System.Drawing.Size(80, 24)
        Me.butListen.TabIndex = 2
        Me.butListen.Text = "Listen"
        '
        'lbxData
        '
        Me.lbxData.FormattingEnabled = True
        Me.lbxData.HorizontalScrollbar = True
        Me.lbxData.IntegralHeight = False
        Me.lbxData.Location = New System.Drawing.Point(8, 8)
        Me.lbxData.Name = "lbxData"
        Me.lbxData.Size = New System.Drawing.Size(432, 208)
        Me.lbxData.TabIndex = 3
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(8, 232)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(64, 16)
        Me.lblPort.TabIndex = 7
        Me.lblPort.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(80, 224)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(136, 20)
        Me.txtPort.TabIndex = 6
        Me.txtPort.Text = "1001"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(450, 254)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lbxData)
        Me.Controls.Add(Me.butListen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "Protocols - UDP - Server"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
