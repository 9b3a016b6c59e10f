Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cboFloppy As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdoDiskImage As System.Windows.Forms.RadioButton
    Friend WithEvents rdoImageDisk As System.Windows.Forms.RadioButton
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cboFloppy = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rdoDiskImage = New System.Windows.Forms.RadioButton()
        Me.rdoImageDisk = New System.Windows.Forms.RadioButton()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'cboFloppy
        '
        Me.cboFloppy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFloppy.Location = New System.Drawing.Point(16, 24)
        Me.cboFloppy.Name = "cboFloppy"
        Me.cboFloppy.Size = New System.Drawing.Size(72, 21)
        Me.cboFloppy.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Use Floppy Drive:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoDiskImage
        '
        Me.rdoDiskImage.Location = New System.Drawing.Point(104, 32)
        Me.rdoDiskImage.Name = "rdoDiskImage"
        Me.rdoDiskImage.Size = New System.Drawing.Size(96, 16)
        Me.rdoDiskImage.TabIndex = 2
        Me.rdoDiskImage.Text = "Disk -> Image"
        '
        'rdoImageDisk
        '
        Me.rdoImageDisk.Checked = True
        Me.rdoImageDisk.Location = New System.Drawing.Point(104, 16)
        Me.rdoImageDisk.Name = "rdoImageDisk"
        Me.rdoImageDisk.Size = New System.Drawing.Size(96, 16)
        Me.rdoImageDisk.TabIndex = 3
        Me.rdoImageDisk.TabStop = True
        Me.rdoImageDisk.Text = "Image -> Disk"
        '
        'btnCreate
        '
        Me.btnCreate.Location = New System.Drawing.Point(200, 24)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(75, 23)
        Me.btnCreate.TabIndex = 4
        Me.btnCreate.Text = "Create"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 56)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(272, 16)
        Me.ProgressBar1.TabIndex = 5
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(288, 78)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btnCreate)
        Me.Controls.Add(Me.rdoImageDisk)
        Me.Controls.Add(Me.rdoDiskImage)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboFloppy)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Floppy Snapshot"
        Me.ResumeLayout(False)

    End Sub

End Class
