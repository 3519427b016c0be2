<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.CmdStart = New System.Windows.Forms.Button()
        Me.CmdEnde = New System.Windows.Forms.Button()
        Me.Rtf = New System.Windows.Forms.RichTextBox()
        Me.CmdSpeichern = New System.Windows.Forms.Button()
        Me.LblHallo = New System.Windows.Forms.Label()
        Me.LstWahl = New System.Windows.Forms.ListBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.LstBox = New System.Windows.Forms.ListBox()
        Me.CmdGrafik = New System.Windows.Forms.Button()
        Me.CmdEinstellungen = New System.Windows.Forms.Button()
        Me.LstEinstell = New System.Windows.Forms.ListBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TimerWarten = New System.Windows.Forms.Timer(Me.components)
        Me.ChkAutoScan = New System.Windows.Forms.CheckBox()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.cmdAbbrechen = New System.Windows.Forms.Button()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.LblMoment = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdStart
        '
        Me.CmdStart.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdStart.Location = New System.Drawing.Point(10, 10)
        Me.CmdStart.Name = "CmdStart"
        Me.CmdStart.Size = New System.Drawing.Size(140, 23)
        Me.CmdStart.TabIndex = 0
        Me.CmdStart.Text = "Scannen und Lesen"
        Me.CmdStart.UseVisualStyleBackColor = True
        '
        'CmdEnde
        '
        Me.CmdEnde.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdEnde.Location = New System.Drawing.Point(340, 10)
        Me.CmdEnde.Name = "CmdEnde"
        Me.CmdEnde.Size = New System.Drawing.Size(75, 23)
        Me.CmdEnde.TabIndex = 1
        Me.CmdEnde.Text = "Ende"
        Me.CmdEnde.UseVisualStyleBackColor = True
        '
        'Rtf
        '
        Me.Rtf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Rtf.Location = New System.Drawing.Point(10, 50)
        Me.Rtf.Name = "Rtf"
        Me.Rtf.Size = New System.Drawing.Size(400, 600)
        Me.Rtf.TabIndex = 2
        Me.Rtf.Text = ""
        Me.Rtf.Visible = False
        '
        'CmdSpeichern
        '
        Me.CmdSpeichern.Enabled = False
        Me.CmdSpeichern.Location = New System.Drawing.Point(270, 10)
        Me.CmdSpeichern.Name = "CmdSpeichern"
        Me.CmdSpeichern.Size = New System.Drawing.Size(60, 23)
        Me.CmdSpeichern.TabIndex = 3
        Me.CmdSpeichern.Text = "Speichern"
        Me.CmdSpeichern.UseVisualStyleBackColor = True
        '
        'LblHallo
        '
        Me.LblHallo.AutoSize = True
        Me.LblHallo.Location = New System.Drawing.Point(50, 100)
        Me.LblHallo.Name = "LblHallo"
        Me.LblHallo.Size = New System.Drawing.Size(0, 13)
        Me.LblHallo.TabIndex = 4
        '
        'LstWahl
        '
        Me.LstWahl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LstWahl.FormattingEnabled = True
        Me.LstWahl.Location = New System.Drawing.Point(100, 100)
        Me.LstWahl.Name = "LstWahl"
        Me.LstWahl.Size = New System.Drawing.Size(120, 93)
        Me.LstWahl.TabIndex = 5
        Me.LstWahl.Visible = False
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.MyComputer
        Me.FolderBrowserDialog1.SelectedPath = "c:\"
        Me.FolderBrowserDialog1.ShowNewFolderButton = False
        '
        'LstBox
        '
        Me.LstBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LstBox.FormattingEnabled = True
        Me.LstBox.Location = New System.Drawing.Point(10, 100)
        Me.LstBox.Name = "LstBox"
        Me.LstBox.Size = New System.Drawing.Size(300, 145)
        Me.LstBox.TabIndex = 6
        Me.LstBox.Visible = False
        '
        'CmdGrafik
        '
        Me.CmdGrafik.Location = New System.Drawing.Point(180, 10)
        Me.CmdGrafik.Name = "CmdGrafik"
        Me.CmdGrafik.Size = New System.Drawing.Size(80, 23)
        Me.CmdGrafik.TabIndex = 1
        Me.CmdGrafik.Text = "Grafik lesen"
        Me.CmdGrafik.UseVisualStyleBackColor = True
        '
        'CmdEinstellungen
        '
        Me.CmdEinstellungen.Location = New System.Drawing.Point(420, 10)
        Me.CmdEinstellungen.Name = "CmdEinstellungen"
        Me.CmdEinstellungen.Size = New System.Drawing.Size(75, 23)
        Me.CmdEinstellungen.TabIndex = 7
        Me.CmdEinstellungen.Text = "Einstellungen"
        Me.CmdEinstellungen.UseVisualStyleBackColor = True
        '
        'LstEinstell
        '
        Me.LstEinstell.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LstEinstell.FormattingEnabled = True
        Me.LstEinstell.Location = New System.Drawing.Point(20, 50)
        Me.LstEinstell.Name = "LstEinstell"
        Me.LstEinstell.Size = New System.Drawing.Size(350, 80)
        Me.LstEinstell.TabIndex = 8
        Me.LstEinstell.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 50)
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'TimerWarten
        '
        Me.TimerWarten.Interval = 1800
        '
        'ChkAutoScan
        '
        Me.ChkAutoScan.AllowDrop = True
        Me.ChkAutoScan.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkAutoScan.Location = New System.Drawing.Point(50, 190)
        Me.ChkAutoScan.Name = "ChkAutoScan"
        Me.ChkAutoScan.Size = New System.Drawing.Size(200, 17)
        Me.ChkAutoScan.TabIndex = 10
        Me.ChkAutoScan.Text = "Scannervoreinstellungen nutzen"
        Me.ChkAutoScan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkAutoScan.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkAutoScan.UseVisualStyleBackColor = True
        Me.ChkAutoScan.Visible = False
        '
        'CmdOk
        '
        Me.CmdOk.Location = New System.Drawing.Point(50, 220)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(75, 23)
        Me.CmdOk.TabIndex = 11
        Me.CmdOk.Text = "OK"
        Me.CmdOk.UseVisualStyleBackColor = True
        Me.CmdOk.Visible = False
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.Location = New System.Drawing.Point(150, 220)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Size = New System.Drawing.Size(75, 23)
        Me.cmdAbbrechen.TabIndex = 12
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.UseVisualStyleBackColor = True
        Me.cmdAbbrechen.Visible = False
        '
        'BackgroundWorker1
        '
        '
        'LblMoment
        '
        Me.LblMoment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblMoment.Location = New System.Drawing.Point(158, 228)
        Me.LblMoment.Name = "LblMoment"
        Me.LblMoment.Size = New System.Drawing.Size(200, 13)
        Me.LblMoment.TabIndex = 13
        Me.LblMoment.Text = " "
        Me.LblMoment.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 573)
        Me.Controls.Add(Me.LblMoment)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me.ChkAutoScan)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.LstEinstell)
        Me.Controls.Add(Me.CmdEinstellungen)
        Me.Controls.Add(Me.CmdGrafik)
        Me.Controls.Add(Me.LstBox)
        Me.Controls.Add(Me.LstWahl)
        Me.Controls.Add(Me.LblHallo)
        Me.Controls.Add(Me.CmdSpeichern)
        Me.Controls.Add(Me.Rtf)
        Me.Controls.Add(Me.CmdEnde)
        Me.Controls.Add(Me.CmdStart)
        Me.KeyPreview = True
        Me.Name = "Form1"
        Me.Text = "EasyScanAndRead"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdStart As System.Windows.Forms.Button
    Friend WithEvents CmdEnde As System.Windows.Forms.Button
    Friend WithEvents Rtf As System.Windows.Forms.RichTextBox
    Friend WithEvents CmdSpeichern As System.Windows.Forms.Button
    Friend WithEvents LblHallo As System.Windows.Forms.Label
    Friend WithEvents LstWahl As System.Windows.Forms.ListBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents LstBox As System.Windows.Forms.ListBox
    Friend WithEvents CmdGrafik As System.Windows.Forms.Button
    Friend WithEvents CmdEinstellungen As System.Windows.Forms.Button
    Friend WithEvents LstEinstell As System.Windows.Forms.ListBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TimerWarten As System.Windows.Forms.Timer
    Friend WithEvents ChkAutoScan As CheckBox
    Friend WithEvents CmdOk As Button
    Friend WithEvents cmdAbbrechen As Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents LblMoment As System.Windows.Forms.Label

End Class
