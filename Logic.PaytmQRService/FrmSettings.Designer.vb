<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblMid = New System.Windows.Forms.Label()
        Me.TxtMid = New System.Windows.Forms.TextBox()
        Me.LblPosId = New System.Windows.Forms.Label()
        Me.TxtPosId = New System.Windows.Forms.TextBox()
        Me.LblPortName = New System.Windows.Forms.Label()
        Me.TxtPortName = New System.Windows.Forms.TextBox()
        Me.LblBaudRate = New System.Windows.Forms.Label()
        Me.TxtBaudRate = New System.Windows.Forms.TextBox()
        Me.LblParity = New System.Windows.Forms.Label()
        Me.TxtParity = New System.Windows.Forms.TextBox()
        Me.LblDatabits = New System.Windows.Forms.Label()
        Me.TxtDatabits = New System.Windows.Forms.TextBox()
        Me.LblStopBits = New System.Windows.Forms.Label()
        Me.TxtStopBits = New System.Windows.Forms.TextBox()
        Me.LblPath = New System.Windows.Forms.Label()
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblMid
        '
        Me.LblMid.AutoSize = True
        Me.LblMid.Location = New System.Drawing.Point(12, 15)
        Me.LblMid.Name = "LblMid"
        Me.LblMid.Text = "Merchant Id"
        '
        'TxtMid
        '
        Me.TxtMid.Location = New System.Drawing.Point(120, 12)
        Me.TxtMid.Name = "TxtMid"
        Me.TxtMid.Size = New System.Drawing.Size(220, 20)
        Me.TxtMid.TabIndex = 0
        '
        'LblPosId
        '
        Me.LblPosId.AutoSize = True
        Me.LblPosId.Location = New System.Drawing.Point(12, 45)
        Me.LblPosId.Name = "LblPosId"
        Me.LblPosId.Text = "POS Id"
        '
        'TxtPosId
        '
        Me.TxtPosId.Location = New System.Drawing.Point(120, 42)
        Me.TxtPosId.Name = "TxtPosId"
        Me.TxtPosId.Size = New System.Drawing.Size(220, 20)
        Me.TxtPosId.TabIndex = 1
        '
        'LblPortName
        '
        Me.LblPortName.AutoSize = True
        Me.LblPortName.Location = New System.Drawing.Point(12, 75)
        Me.LblPortName.Name = "LblPortName"
        Me.LblPortName.Text = "Port Name"
        '
        'TxtPortName
        '
        Me.TxtPortName.Location = New System.Drawing.Point(120, 72)
        Me.TxtPortName.Name = "TxtPortName"
        Me.TxtPortName.Size = New System.Drawing.Size(220, 20)
        Me.TxtPortName.TabIndex = 2
        '
        'LblBaudRate
        '
        Me.LblBaudRate.AutoSize = True
        Me.LblBaudRate.Location = New System.Drawing.Point(12, 105)
        Me.LblBaudRate.Name = "LblBaudRate"
        Me.LblBaudRate.Text = "Baud Rate"
        '
        'TxtBaudRate
        '
        Me.TxtBaudRate.Location = New System.Drawing.Point(120, 102)
        Me.TxtBaudRate.Name = "TxtBaudRate"
        Me.TxtBaudRate.Size = New System.Drawing.Size(220, 20)
        Me.TxtBaudRate.TabIndex = 3
        '
        'LblParity
        '
        Me.LblParity.AutoSize = True
        Me.LblParity.Location = New System.Drawing.Point(12, 135)
        Me.LblParity.Name = "LblParity"
        Me.LblParity.Text = "Parity"
        '
        'TxtParity
        '
        Me.TxtParity.Location = New System.Drawing.Point(120, 132)
        Me.TxtParity.Name = "TxtParity"
        Me.TxtParity.Size = New System.Drawing.Size(220, 20)
        Me.TxtParity.TabIndex = 4
        '
        'LblDatabits
        '
        Me.LblDatabits.AutoSize = True
        Me.LblDatabits.Location = New System.Drawing.Point(12, 165)
        Me.LblDatabits.Name = "LblDatabits"
        Me.LblDatabits.Text = "Data Bits"
        '
        'TxtDatabits
        '
        Me.TxtDatabits.Location = New System.Drawing.Point(120, 162)
        Me.TxtDatabits.Name = "TxtDatabits"
        Me.TxtDatabits.Size = New System.Drawing.Size(220, 20)
        Me.TxtDatabits.TabIndex = 5
        '
        'LblStopBits
        '
        Me.LblStopBits.AutoSize = True
        Me.LblStopBits.Location = New System.Drawing.Point(12, 195)
        Me.LblStopBits.Name = "LblStopBits"
        Me.LblStopBits.Text = "Stop Bits"
        '
        'TxtStopBits
        '
        Me.TxtStopBits.Location = New System.Drawing.Point(120, 192)
        Me.TxtStopBits.Name = "TxtStopBits"
        Me.TxtStopBits.Size = New System.Drawing.Size(220, 20)
        Me.TxtStopBits.TabIndex = 6
        '
        'LblPath
        '
        Me.LblPath.AutoSize = True
        Me.LblPath.Location = New System.Drawing.Point(12, 225)
        Me.LblPath.Name = "LblPath"
        Me.LblPath.Text = "Request Folder"
        '
        'TxtPath
        '
        Me.TxtPath.Location = New System.Drawing.Point(120, 222)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.Size = New System.Drawing.Size(220, 20)
        Me.TxtPath.TabIndex = 7
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(265, 252)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(75, 25)
        Me.BtnSave.TabIndex = 8
        Me.BtnSave.Text = "&Save"
        '
        'FrmSettings
        '
        Me.AcceptButton = Me.BtnSave
        Me.ClientSize = New System.Drawing.Size(352, 289)
        Me.Controls.Add(Me.LblMid)
        Me.Controls.Add(Me.TxtMid)
        Me.Controls.Add(Me.LblPosId)
        Me.Controls.Add(Me.TxtPosId)
        Me.Controls.Add(Me.LblPortName)
        Me.Controls.Add(Me.TxtPortName)
        Me.Controls.Add(Me.LblBaudRate)
        Me.Controls.Add(Me.TxtBaudRate)
        Me.Controls.Add(Me.LblParity)
        Me.Controls.Add(Me.TxtParity)
        Me.Controls.Add(Me.LblDatabits)
        Me.Controls.Add(Me.TxtDatabits)
        Me.Controls.Add(Me.LblStopBits)
        Me.Controls.Add(Me.TxtStopBits)
        Me.Controls.Add(Me.LblPath)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.BtnSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblMid As System.Windows.Forms.Label
    Friend WithEvents TxtMid As System.Windows.Forms.TextBox
    Friend WithEvents LblPosId As System.Windows.Forms.Label
    Friend WithEvents TxtPosId As System.Windows.Forms.TextBox
    Friend WithEvents LblPortName As System.Windows.Forms.Label
    Friend WithEvents TxtPortName As System.Windows.Forms.TextBox
    Friend WithEvents LblBaudRate As System.Windows.Forms.Label
    Friend WithEvents TxtBaudRate As System.Windows.Forms.TextBox
    Friend WithEvents LblParity As System.Windows.Forms.Label
    Friend WithEvents TxtParity As System.Windows.Forms.TextBox
    Friend WithEvents LblDatabits As System.Windows.Forms.Label
    Friend WithEvents TxtDatabits As System.Windows.Forms.TextBox
    Friend WithEvents LblStopBits As System.Windows.Forms.Label
    Friend WithEvents TxtStopBits As System.Windows.Forms.TextBox
    Friend WithEvents LblPath As System.Windows.Forms.Label
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents BtnSave As System.Windows.Forms.Button

End Class
