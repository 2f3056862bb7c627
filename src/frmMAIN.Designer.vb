<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMAIN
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMAIN))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.tmrEXCHANGE = New System.Windows.Forms.Timer(Me.components)
        Me.lblZEIT = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtAKT = New System.Windows.Forms.TextBox()
        Me.txtINTVAL = New System.Windows.Forms.TextBox()
        Me.lblINTVAL = New System.Windows.Forms.Label()
        Me.lblMESS = New System.Windows.Forms.Label()
        Me.butENDE = New System.Windows.Forms.Button()
        Me.lbl99 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "QUISY Time Datenaustausch"
        Me.NotifyIcon1.Visible = True
        '
        'tmrEXCHANGE
        '
        Me.tmrEXCHANGE.Interval = 1000
        '
        'lblZEIT
        '
        Me.lblZEIT.Location = New System.Drawing.Point(58, 12)
        Me.lblZEIT.Name = "lblZEIT"
        Me.lblZEIT.Size = New System.Drawing.Size(132, 18)
        Me.lblZEIT.TabIndex = 0
        Me.lblZEIT.Text = "aktuelle Zeit:"
        Me.lblZEIT.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'txtAKT
        '
        Me.txtAKT.BackColor = System.Drawing.Color.AliceBlue
        Me.txtAKT.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAKT.ForeColor = System.Drawing.Color.FromArgb(CType(CType(87, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(87, Byte), Integer))
        Me.txtAKT.Location = New System.Drawing.Point(196, 16)
        Me.txtAKT.Name = "txtAKT"
        Me.txtAKT.Size = New System.Drawing.Size(68, 14)
        Me.txtAKT.TabIndex = 1
        Me.txtAKT.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtINTVAL
        '
        Me.txtINTVAL.BackColor = System.Drawing.Color.AliceBlue
        Me.txtINTVAL.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtINTVAL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(87, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(87, Byte), Integer))
        Me.txtINTVAL.Location = New System.Drawing.Point(196, 43)
        Me.txtINTVAL.Name = "txtINTVAL"
        Me.txtINTVAL.Size = New System.Drawing.Size(68, 14)
        Me.txtINTVAL.TabIndex = 3
        Me.txtINTVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblINTVAL
        '
        Me.lblINTVAL.Location = New System.Drawing.Point(58, 39)
        Me.lblINTVAL.Name = "lblINTVAL"
        Me.lblINTVAL.Size = New System.Drawing.Size(132, 18)
        Me.lblINTVAL.TabIndex = 2
        Me.lblINTVAL.Text = "nächstes Intervall:"
        Me.lblINTVAL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMESS
        '
        Me.lblMESS.ForeColor = System.Drawing.Color.Red
        Me.lblMESS.Location = New System.Drawing.Point(12, 101)
        Me.lblMESS.Name = "lblMESS"
        Me.lblMESS.Size = New System.Drawing.Size(318, 46)
        Me.lblMESS.TabIndex = 4
        Me.lblMESS.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'butENDE
        '
        Me.butENDE.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butENDE.Location = New System.Drawing.Point(127, 74)
        Me.butENDE.Name = "butENDE"
        Me.butENDE.Size = New System.Drawing.Size(87, 24)
        Me.butENDE.TabIndex = 5
        Me.butENDE.Text = "beenden"
        Me.butENDE.UseVisualStyleBackColor = True
        '
        'lbl99
        '
        Me.lbl99.AutoSize = True
        Me.lbl99.Location = New System.Drawing.Point(270, 15)
        Me.lbl99.Name = "lbl99"
        Me.lbl99.Size = New System.Drawing.Size(44, 13)
        Me.lbl99.TabIndex = 6
        Me.lbl99.Text = "Label1"
        '
        'frmMAIN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(342, 156)
        Me.Controls.Add(Me.lbl99)
        Me.Controls.Add(Me.butENDE)
        Me.Controls.Add(Me.lblMESS)
        Me.Controls.Add(Me.txtINTVAL)
        Me.Controls.Add(Me.lblINTVAL)
        Me.Controls.Add(Me.txtAKT)
        Me.Controls.Add(Me.lblZEIT)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMAIN"
        Me.ShowInTaskbar = False
        Me.Text = "QUISY Time - Datenaustausch"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents tmrEXCHANGE As System.Windows.Forms.Timer
    Friend WithEvents lblZEIT As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txtAKT As System.Windows.Forms.TextBox
    Friend WithEvents txtINTVAL As System.Windows.Forms.TextBox
    Friend WithEvents lblINTVAL As System.Windows.Forms.Label
    Friend WithEvents lblMESS As System.Windows.Forms.Label
    Friend WithEvents butENDE As System.Windows.Forms.Button
    Friend WithEvents lbl99 As System.Windows.Forms.Label

End Class
