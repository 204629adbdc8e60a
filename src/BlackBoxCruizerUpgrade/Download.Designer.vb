Namespace BlackBoxCruizerUpgrade

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Download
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblFindBB = New System.Windows.Forms.Label
        Me.lblDownloadTitle = New System.Windows.Forms.Label
        Me.btnStart = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblFindBB
        '
        Me.lblFindBB.AutoSize = True
        Me.lblFindBB.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFindBB.Location = New System.Drawing.Point(30, 21)
        Me.lblFindBB.Name = "lblFindBB"
        Me.lblFindBB.Size = New System.Drawing.Size(140, 20)
        Me.lblFindBB.TabIndex = 0
        Me.lblFindBB.Text = "Locating BlackBox"
        '
        'lblDownloadTitle
        '
        Me.lblDownloadTitle.AutoSize = True
        Me.lblDownloadTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDownloadTitle.Location = New System.Drawing.Point(30, 59)
        Me.lblDownloadTitle.Name = "lblDownloadTitle"
        Me.lblDownloadTitle.Size = New System.Drawing.Size(201, 20)
        Me.lblDownloadTitle.TabIndex = 2
        Me.lblDownloadTitle.Text = "Downloading Please Wait..."
        Me.lblDownloadTitle.Visible = False
        '
        'btnStart
        '
        Me.btnStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStart.Location = New System.Drawing.Point(21, 10)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(288, 88)
        Me.btnStart.TabIndex = 4
        Me.btnStart.Text = "Insert BlackBox USB Stick Into PC and Press This Button To Start Downloaing Upgra" & _
            "de."
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'Download
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(336, 109)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.lblDownloadTitle)
        Me.Controls.Add(Me.lblFindBB)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Download"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BlackBox Cruizer Upgrade"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblFindBB As System.Windows.Forms.Label
    Friend WithEvents lblDownloadTitle As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button

End Class

End Namespace
