<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AppForm))
        Me.Button_load = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.Button_update = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TextBox_hostname = New System.Windows.Forms.TextBox()
        Me.Button_exit = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Text2 = New System.Windows.Forms.TextBox()
        Me.Button_MAC = New System.Windows.Forms.Button()
        Me.TextBox_MAC = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button_load
        '
        Me.Button_load.Enabled = False
        Me.Button_load.Location = New System.Drawing.Point(12, 16)
        Me.Button_load.Name = "Button_load"
        Me.Button_load.Size = New System.Drawing.Size(76, 24)
        Me.Button_load.TabIndex = 0
        Me.Button_load.Text = "Load file"
        Me.Button_load.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Text1)
        Me.GroupBox1.Location = New System.Drawing.Point(100, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(197, 43)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "selected file"
        '
        'Text1
        '
        Me.Text1.BackColor = System.Drawing.SystemColors.Menu
        Me.Text1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Text1.Location = New System.Drawing.Point(8, 19)
        Me.Text1.Name = "Text1"
        Me.Text1.Size = New System.Drawing.Size(183, 13)
        Me.Text1.TabIndex = 0
        Me.Text1.Tag = "Select update-file with load-button first"
        Me.Text1.Text = "SoldesLight16_Patch.sne"
        '
        'Button_update
        '
        Me.Button_update.Location = New System.Drawing.Point(12, 65)
        Me.Button_update.Name = "Button_update"
        Me.Button_update.Size = New System.Drawing.Size(75, 24)
        Me.Button_update.TabIndex = 2
        Me.Button_update.Text = "Start update"
        Me.Button_update.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TextBox_hostname)
        Me.GroupBox2.Location = New System.Drawing.Point(100, 52)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(116, 44)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Hostname or IP"
        '
        'TextBox_hostname
        '
        Me.TextBox_hostname.AutoCompleteCustomSource.AddRange(New String() {"SolarNet", "SolarNet09", "SolarNet10", "SolarNet11", "SolarNet12", "192.168.1.", "172.27."})
        Me.TextBox_hostname.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.TextBox_hostname.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TextBox_hostname.Location = New System.Drawing.Point(8, 17)
        Me.TextBox_hostname.Name = "TextBox_hostname"
        Me.TextBox_hostname.Size = New System.Drawing.Size(100, 20)
        Me.TextBox_hostname.TabIndex = 1
        Me.TextBox_hostname.Tag = ""
        Me.TextBox_hostname.Text = "192.168.1.14"
        '
        'Button_exit
        '
        Me.Button_exit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_exit.Location = New System.Drawing.Point(222, 66)
        Me.Button_exit.Name = "Button_exit"
        Me.Button_exit.Size = New System.Drawing.Size(75, 23)
        Me.Button_exit.TabIndex = 3
        Me.Button_exit.Text = "Exit"
        Me.Button_exit.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 110)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(284, 18)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 5
        Me.ProgressBar1.Tag = ""
        '
        'Text2
        '
        Me.Text2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Text2.Location = New System.Drawing.Point(12, 141)
        Me.Text2.Name = "Text2"
        Me.Text2.ReadOnly = True
        Me.Text2.Size = New System.Drawing.Size(284, 20)
        Me.Text2.TabIndex = 6
        '
        'Button_MAC
        '
        Me.Button_MAC.Location = New System.Drawing.Point(222, 178)
        Me.Button_MAC.Name = "Button_MAC"
        Me.Button_MAC.Size = New System.Drawing.Size(75, 23)
        Me.Button_MAC.TabIndex = 7
        Me.Button_MAC.Text = "Write MAC"
        Me.Button_MAC.UseVisualStyleBackColor = True
        '
        'TextBox_MAC
        '
        Me.TextBox_MAC.Location = New System.Drawing.Point(78, 180)
        Me.TextBox_MAC.Name = "TextBox_MAC"
        Me.TextBox_MAC.Size = New System.Drawing.Size(105, 20)
        Me.TextBox_MAC.TabIndex = 8
        Me.TextBox_MAC.Text = "00-50-C2-9D-BF-FF"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 181)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "MAC:"
        '
        'AppForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button_exit
        Me.ClientSize = New System.Drawing.Size(307, 173)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox_MAC)
        Me.Controls.Add(Me.Button_MAC)
        Me.Controls.Add(Me.Text2)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Button_exit)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Button_update)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button_load)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AppForm"
        Me.Text = "Soldes Network Updater V1.0-16"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_load As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents Button_update As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox_hostname As System.Windows.Forms.TextBox
    Friend WithEvents Button_exit As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Text2 As System.Windows.Forms.TextBox
    Friend WithEvents Button_MAC As System.Windows.Forms.Button
    Friend WithEvents TextBox_MAC As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
End Class
