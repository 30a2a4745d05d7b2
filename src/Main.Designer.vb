<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.wPnlHolder = New System.Windows.Forms.Panel()
        Me.wPnlLogo = New System.Windows.Forms.Panel()
        Me.wTxtState = New System.Windows.Forms.TextBox()
        Me.wBtnClose = New System.Windows.Forms.Button()
        Me.wLblVersion = New System.Windows.Forms.Label()
        Me.wLblState = New System.Windows.Forms.Label()
        Me.wPgbState = New System.Windows.Forms.ProgressBar()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.wPbxLogo = New System.Windows.Forms.PictureBox()
        Me.wPnlHolder.SuspendLayout()
        Me.wPnlLogo.SuspendLayout()
        CType(Me.wPbxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'wPnlHolder
        '
        Me.wPnlHolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.wPnlHolder.Controls.Add(Me.wPnlLogo)
        Me.wPnlHolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wPnlHolder.Location = New System.Drawing.Point(0, 0)
        Me.wPnlHolder.Name = "wPnlHolder"
        Me.wPnlHolder.Padding = New System.Windows.Forms.Padding(5)
        Me.wPnlHolder.Size = New System.Drawing.Size(341, 238)
        Me.wPnlHolder.TabIndex = 1
        '
        'wPnlLogo
        '
        Me.wPnlLogo.Controls.Add(Me.wTxtState)
        Me.wPnlLogo.Controls.Add(Me.wBtnClose)
        Me.wPnlLogo.Controls.Add(Me.wLblVersion)
        Me.wPnlLogo.Controls.Add(Me.wLblState)
        Me.wPnlLogo.Controls.Add(Me.wPgbState)
        Me.wPnlLogo.Controls.Add(Me.Panel1)
        Me.wPnlLogo.Controls.Add(Me.wPbxLogo)
        Me.wPnlLogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wPnlLogo.Location = New System.Drawing.Point(5, 5)
        Me.wPnlLogo.Name = "wPnlLogo"
        Me.wPnlLogo.Size = New System.Drawing.Size(329, 226)
        Me.wPnlLogo.TabIndex = 0
        '
        'wTxtState
        '
        Me.wTxtState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wTxtState.Location = New System.Drawing.Point(0, 163)
        Me.wTxtState.Multiline = True
        Me.wTxtState.Name = "wTxtState"
        Me.wTxtState.Size = New System.Drawing.Size(329, 3)
        Me.wTxtState.TabIndex = 9
        Me.wTxtState.Visible = False
        '
        'wBtnClose
        '
        Me.wBtnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.wBtnClose.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.wBtnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.wBtnClose.Location = New System.Drawing.Point(0, 166)
        Me.wBtnClose.Name = "wBtnClose"
        Me.wBtnClose.Size = New System.Drawing.Size(329, 35)
        Me.wBtnClose.TabIndex = 6
        Me.wBtnClose.Text = "Close"
        Me.wBtnClose.UseVisualStyleBackColor = False
        '
        'wLblVersion
        '
        Me.wLblVersion.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.wLblVersion.Location = New System.Drawing.Point(0, 201)
        Me.wLblVersion.Name = "wLblVersion"
        Me.wLblVersion.Padding = New System.Windows.Forms.Padding(5)
        Me.wLblVersion.Size = New System.Drawing.Size(329, 25)
        Me.wLblVersion.TabIndex = 7
        Me.wLblVersion.Text = "vx.x.x"
        Me.wLblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'wLblState
        '
        Me.wLblState.Dock = System.Windows.Forms.DockStyle.Top
        Me.wLblState.Location = New System.Drawing.Point(0, 133)
        Me.wLblState.Name = "wLblState"
        Me.wLblState.Padding = New System.Windows.Forms.Padding(5)
        Me.wLblState.Size = New System.Drawing.Size(329, 30)
        Me.wLblState.TabIndex = 3
        Me.wLblState.Text = "Please wait.."
        Me.wLblState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'wPgbState
        '
        Me.wPgbState.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.wPgbState.Dock = System.Windows.Forms.DockStyle.Top
        Me.wPgbState.Location = New System.Drawing.Point(0, 110)
        Me.wPgbState.Name = "wPgbState"
        Me.wPgbState.Size = New System.Drawing.Size(329, 23)
        Me.wPgbState.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 86)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(329, 24)
        Me.Panel1.TabIndex = 5
        '
        'wPbxLogo
        '
        Me.wPbxLogo.Dock = System.Windows.Forms.DockStyle.Top
        Me.wPbxLogo.Image = CType(resources.GetObject("wPbxLogo.Image"), System.Drawing.Image)
        Me.wPbxLogo.Location = New System.Drawing.Point(0, 0)
        Me.wPbxLogo.Name = "wPbxLogo"
        Me.wPbxLogo.Size = New System.Drawing.Size(329, 86)
        Me.wPbxLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.wPbxLogo.TabIndex = 1
        Me.wPbxLogo.TabStop = False
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(341, 238)
        Me.ControlBox = False
        Me.Controls.Add(Me.wPnlHolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BRIGHT-Support"
        Me.wPnlHolder.ResumeLayout(False)
        Me.wPnlLogo.ResumeLayout(False)
        Me.wPnlLogo.PerformLayout()
        CType(Me.wPbxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wPnlHolder As System.Windows.Forms.Panel
    Friend WithEvents wPnlLogo As System.Windows.Forms.Panel
    Friend WithEvents wPbxLogo As System.Windows.Forms.PictureBox
    Friend WithEvents wLblState As System.Windows.Forms.Label
    Friend WithEvents wPgbState As System.Windows.Forms.ProgressBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents wBtnClose As System.Windows.Forms.Button
    Friend WithEvents wLblVersion As System.Windows.Forms.Label
    Friend WithEvents wTxtState As System.Windows.Forms.TextBox
End Class
