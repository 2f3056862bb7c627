<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMESSAGE
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMESSAGE))
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.lbl02 = New System.Windows.Forms.Label()
        Me.txt01 = New System.Windows.Forms.TextBox()
        Me.txt02 = New System.Windows.Forms.TextBox()
        Me.lbl00 = New System.Windows.Forms.Label()
        Me.lbl03 = New System.Windows.Forms.Label()
        Me.txt03 = New System.Windows.Forms.TextBox()
        Me.but01 = New System.Windows.Forms.Button()
        Me.but02 = New System.Windows.Forms.Button()
        Me.but03 = New System.Windows.Forms.Button()
        Me.but04 = New System.Windows.Forms.Button()
        Me.chk04 = New System.Windows.Forms.CheckBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lbl04 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl01
        '
        Me.lbl01.ForeColor = System.Drawing.Color.Navy
        Me.lbl01.Location = New System.Drawing.Point(44, 99)
        Me.lbl01.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(177, 22)
        Me.lbl01.TabIndex = 0
        Me.lbl01.Text = "Code:"
        Me.lbl01.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl02
        '
        Me.lbl02.ForeColor = System.Drawing.Color.Navy
        Me.lbl02.Location = New System.Drawing.Point(44, 136)
        Me.lbl02.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl02.Name = "lbl02"
        Me.lbl02.Size = New System.Drawing.Size(177, 24)
        Me.lbl02.TabIndex = 1
        Me.lbl02.Text = "Meldung / Message:"
        Me.lbl02.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt01
        '
        Me.txt01.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt01.Location = New System.Drawing.Point(244, 99)
        Me.txt01.Name = "txt01"
        Me.txt01.Size = New System.Drawing.Size(156, 23)
        Me.txt01.TabIndex = 2
        Me.txt01.TabStop = False
        '
        'txt02
        '
        Me.txt02.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt02.ForeColor = System.Drawing.Color.Red
        Me.txt02.Location = New System.Drawing.Point(244, 137)
        Me.txt02.Multiline = True
        Me.txt02.Name = "txt02"
        Me.txt02.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txt02.Size = New System.Drawing.Size(410, 145)
        Me.txt02.TabIndex = 3
        Me.txt02.TabStop = False
        '
        'lbl00
        '
        Me.lbl00.BackColor = System.Drawing.Color.Red
        Me.lbl00.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl00.ForeColor = System.Drawing.Color.White
        Me.lbl00.Location = New System.Drawing.Point(44, 22)
        Me.lbl00.Name = "lbl00"
        Me.lbl00.Size = New System.Drawing.Size(610, 52)
        Me.lbl00.TabIndex = 4
        Me.lbl00.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl03
        '
        Me.lbl03.ForeColor = System.Drawing.Color.Navy
        Me.lbl03.Location = New System.Drawing.Point(44, 302)
        Me.lbl03.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl03.Name = "lbl03"
        Me.lbl03.Size = New System.Drawing.Size(177, 24)
        Me.lbl03.TabIndex = 5
        Me.lbl03.Text = "Information:"
        Me.lbl03.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt03
        '
        Me.txt03.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt03.Location = New System.Drawing.Point(244, 303)
        Me.txt03.Name = "txt03"
        Me.txt03.Size = New System.Drawing.Size(156, 23)
        Me.txt03.TabIndex = 6
        Me.txt03.TabStop = False
        '
        'but01
        '
        Me.but01.ForeColor = System.Drawing.Color.Navy
        Me.but01.Location = New System.Drawing.Point(524, 421)
        Me.but01.Name = "but01"
        Me.but01.Size = New System.Drawing.Size(130, 33)
        Me.but01.TabIndex = 7
        Me.but01.Text = "&ABBRECHEN"
        Me.but01.UseVisualStyleBackColor = True
        Me.but01.Visible = False
        '
        'but02
        '
        Me.but02.ForeColor = System.Drawing.Color.Navy
        Me.but02.Location = New System.Drawing.Point(284, 421)
        Me.but02.Name = "but02"
        Me.but02.Size = New System.Drawing.Size(130, 33)
        Me.but02.TabIndex = 8
        Me.but02.Text = "&NEIN"
        Me.but02.UseVisualStyleBackColor = True
        Me.but02.Visible = False
        '
        'but03
        '
        Me.but03.ForeColor = System.Drawing.Color.Navy
        Me.but03.Location = New System.Drawing.Point(44, 421)
        Me.but03.Name = "but03"
        Me.but03.Size = New System.Drawing.Size(130, 33)
        Me.but03.TabIndex = 9
        Me.but03.Text = "&JA"
        Me.but03.UseVisualStyleBackColor = True
        Me.but03.Visible = False
        '
        'but04
        '
        Me.but04.ForeColor = System.Drawing.Color.Navy
        Me.but04.Location = New System.Drawing.Point(284, 460)
        Me.but04.Name = "but04"
        Me.but04.Size = New System.Drawing.Size(130, 33)
        Me.but04.TabIndex = 11
        Me.but04.Text = "&O K"
        Me.but04.UseVisualStyleBackColor = True
        Me.but04.Visible = False
        '
        'chk04
        '
        Me.chk04.AutoSize = True
        Me.chk04.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk04.ForeColor = System.Drawing.Color.Navy
        Me.chk04.Location = New System.Drawing.Point(44, 345)
        Me.chk04.Name = "chk04"
        Me.chk04.Size = New System.Drawing.Size(211, 20)
        Me.chk04.TabIndex = 12
        Me.chk04.Text = "E-Mail an Entwickler:         "
        Me.chk04.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk04.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'lbl04
        '
        Me.lbl04.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl04.ForeColor = System.Drawing.Color.Red
        Me.lbl04.Location = New System.Drawing.Point(312, 377)
        Me.lbl04.Name = "lbl04"
        Me.lbl04.Size = New System.Drawing.Size(75, 28)
        Me.lbl04.TabIndex = 14
        Me.lbl04.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmMESSAGE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(698, 522)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl04)
        Me.Controls.Add(Me.chk04)
        Me.Controls.Add(Me.but04)
        Me.Controls.Add(Me.but03)
        Me.Controls.Add(Me.but02)
        Me.Controls.Add(Me.but01)
        Me.Controls.Add(Me.txt03)
        Me.Controls.Add(Me.lbl03)
        Me.Controls.Add(Me.lbl00)
        Me.Controls.Add(Me.txt02)
        Me.Controls.Add(Me.txt01)
        Me.Controls.Add(Me.lbl02)
        Me.Controls.Add(Me.lbl01)
        Me.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMESSAGE"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QUISY time - Hinweis"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents lbl02 As System.Windows.Forms.Label
    Friend WithEvents txt01 As System.Windows.Forms.TextBox
    Friend WithEvents txt02 As System.Windows.Forms.TextBox
    Friend WithEvents lbl00 As System.Windows.Forms.Label
    Friend WithEvents lbl03 As System.Windows.Forms.Label
    Friend WithEvents txt03 As System.Windows.Forms.TextBox
    Friend WithEvents but01 As System.Windows.Forms.Button
    Friend WithEvents but02 As System.Windows.Forms.Button
    Friend WithEvents but03 As System.Windows.Forms.Button
    Friend WithEvents but04 As System.Windows.Forms.Button
    Friend WithEvents chk04 As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lbl04 As System.Windows.Forms.Label
End Class
