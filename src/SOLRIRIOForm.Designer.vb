<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SOLRIRIOForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SOLRIRIOForm))
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.About = New System.Windows.Forms.TextBox()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.GroupBoxLinkStatus = New System.Windows.Forms.GroupBox()
        Me.LabelFSX = New System.Windows.Forms.Label()
        Me.LabelPFD = New System.Windows.Forms.Label()
        Me.LabelMFD = New System.Windows.Forms.Label()
        Me.LabelAudio = New System.Windows.Forms.Label()
        Me.FSXStat = New System.Windows.Forms.Label()
        Me.PFDStat = New System.Windows.Forms.Label()
        Me.MFDStat = New System.Windows.Forms.Label()
        Me.AudioStat = New System.Windows.Forms.Label()
        Me.GroupBoxLinkStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer
        '
        Me.Timer.Enabled = True
        Me.Timer.Interval = 50
        '
        'About
        '
        Me.About.Location = New System.Drawing.Point(28, 12)
        Me.About.Multiline = True
        Me.About.Name = "About"
        Me.About.ReadOnly = True
        Me.About.Size = New System.Drawing.Size(225, 91)
        Me.About.TabIndex = 2
        Me.About.TabStop = False
        Me.About.Text = "SOLRIRIOLink" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Links PRIVARA G1000 to Microsoft" & _
            " FSX" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Copyright PRIVARA Development b.v." & _
            " 2009" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.About.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelVersion
        '
        Me.LabelVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelVersion.AutoSize = True
        Me.LabelVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVersion.ForeColor = System.Drawing.Color.Gray
        Me.LabelVersion.Location = New System.Drawing.Point(92, 107)
        Me.LabelVersion.Name = "LabelVersion"
        Me.LabelVersion.Size = New System.Drawing.Size(90, 13)
        Me.LabelVersion.TabIndex = 1
        Me.LabelVersion.Text = "Version 1.0.150.2"
        '
        'GroupBoxLinkStatus
        '
        Me.GroupBoxLinkStatus.Controls.Add(Me.AudioStat)
        Me.GroupBoxLinkStatus.Controls.Add(Me.MFDStat)
        Me.GroupBoxLinkStatus.Controls.Add(Me.PFDStat)
        Me.GroupBoxLinkStatus.Controls.Add(Me.FSXStat)
        Me.GroupBoxLinkStatus.Controls.Add(Me.LabelAudio)
        Me.GroupBoxLinkStatus.Controls.Add(Me.LabelMFD)
        Me.GroupBoxLinkStatus.Controls.Add(Me.LabelPFD)
        Me.GroupBoxLinkStatus.Controls.Add(Me.LabelFSX)
        Me.GroupBoxLinkStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBoxLinkStatus.Location = New System.Drawing.Point(28, 139)
        Me.GroupBoxLinkStatus.Name = "GroupBoxLinkStatus"
        Me.GroupBoxLinkStatus.Size = New System.Drawing.Size(225, 123)
        Me.GroupBoxLinkStatus.TabIndex = 2
        Me.GroupBoxLinkStatus.TabStop = False
        Me.GroupBoxLinkStatus.Text = "Link Status"
        '
        'LabelFSX
        '
        Me.LabelFSX.AutoSize = True
        Me.LabelFSX.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFSX.Location = New System.Drawing.Point(18, 25)
        Me.LabelFSX.Name = "LabelFSX"
        Me.LabelFSX.Size = New System.Drawing.Size(45, 13)
        Me.LabelFSX.TabIndex = 0
        Me.LabelFSX.Text = "FSX     :"
        '
        'LabelPFD
        '
        Me.LabelPFD.AutoSize = True
        Me.LabelPFD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPFD.Location = New System.Drawing.Point(17, 47)
        Me.LabelPFD.Name = "LabelPFD"
        Me.LabelPFD.Size = New System.Drawing.Size(46, 13)
        Me.LabelPFD.TabIndex = 2
        Me.LabelPFD.Text = "PFD     :"
        '
        'LabelMFD
        '
        Me.LabelMFD.AutoSize = True
        Me.LabelMFD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMFD.Location = New System.Drawing.Point(16, 69)
        Me.LabelMFD.Name = "LabelMFD"
        Me.LabelMFD.Size = New System.Drawing.Size(48, 13)
        Me.LabelMFD.TabIndex = 4
        Me.LabelMFD.Text = "MFD     :"
        '
        'LabelAudio
        '
        Me.LabelAudio.AutoSize = True
        Me.LabelAudio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAudio.Location = New System.Drawing.Point(17, 91)
        Me.LabelAudio.Name = "LabelAudio"
        Me.LabelAudio.Size = New System.Drawing.Size(47, 13)
        Me.LabelAudio.TabIndex = 6
        Me.LabelAudio.Text = "AUDIO :"
        '
        'FSXStat
        '
        Me.FSXStat.AutoSize = True
        Me.FSXStat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FSXStat.Location = New System.Drawing.Point(82, 25)
        Me.FSXStat.Name = "FSXStat"
        Me.FSXStat.Size = New System.Drawing.Size(79, 13)
        Me.FSXStat.TabIndex = 1
        Me.FSXStat.Text = "Not Connected"
        Me.FSXStat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PFDStat
        '
        Me.PFDStat.AutoSize = True
        Me.PFDStat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PFDStat.Location = New System.Drawing.Point(82, 47)
        Me.PFDStat.Name = "PFDStat"
        Me.PFDStat.Size = New System.Drawing.Size(79, 13)
        Me.PFDStat.TabIndex = 3
        Me.PFDStat.Text = "Not Connected"
        Me.PFDStat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MFDStat
        '
        Me.MFDStat.AutoSize = True
        Me.MFDStat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MFDStat.Location = New System.Drawing.Point(82, 69)
        Me.MFDStat.Name = "MFDStat"
        Me.MFDStat.Size = New System.Drawing.Size(79, 13)
        Me.MFDStat.TabIndex = 5
        Me.MFDStat.Text = "Not Connected"
        Me.MFDStat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AudioStat
        '
        Me.AudioStat.AutoSize = True
        Me.AudioStat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AudioStat.Location = New System.Drawing.Point(82, 91)
        Me.AudioStat.Name = "AudioStat"
        Me.AudioStat.Size = New System.Drawing.Size(79, 13)
        Me.AudioStat.TabIndex = 7
        Me.AudioStat.Text = "Not Connected"
        Me.AudioStat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SOLRIRIOForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(277, 278)
        Me.Controls.Add(Me.GroupBoxLinkStatus)
        Me.Controls.Add(Me.LabelVersion)
        Me.Controls.Add(Me.About)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "SOLRIRIOForm"
        Me.Text = "SOLRIRIOLink"
        Me.GroupBoxLinkStatus.ResumeLayout(False)
        Me.GroupBoxLinkStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents About As System.Windows.Forms.TextBox
    Friend WithEvents LabelVersion As System.Windows.Forms.Label
    Friend WithEvents GroupBoxLinkStatus As System.Windows.Forms.GroupBox
    Friend WithEvents LabelPFD As System.Windows.Forms.Label
    Friend WithEvents LabelFSX As System.Windows.Forms.Label
    Friend WithEvents LabelAudio As System.Windows.Forms.Label
    Friend WithEvents LabelMFD As System.Windows.Forms.Label
    Friend WithEvents AudioStat As System.Windows.Forms.Label
    Friend WithEvents MFDStat As System.Windows.Forms.Label
    Friend WithEvents PFDStat As System.Windows.Forms.Label
    Friend WithEvents FSXStat As System.Windows.Forms.Label

End Class
