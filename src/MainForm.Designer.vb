Partial Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Designer variable used to keep track of non-visual components.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Disposes resources used by the form.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If Me.components IsNot Nothing Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' This method is required for Windows Forms designer support.
    ''' Do not change the method contents inside the source code editor. The Forms designer might
    ''' not be able to load this method if it was changed manually.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.puerto = New System.IO.Ports.SerialPort(Me.components)
        Me.TextLog = New System.Windows.Forms.TextBox()
        Me.TutoLabel = New System.Windows.Forms.Label()
        Me.buttonUpload = New System.Windows.Forms.Button()
        Me.serialReset = New System.IO.Ports.SerialPort(Me.components)
        Me.puerto2 = New System.IO.Ports.SerialPort(Me.components)
        Me.cmbsel = New System.Windows.Forms.ComboBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'puerto
        '
        Me.puerto.DtrEnable = True
        Me.puerto.ReadTimeout = 1000
        Me.puerto.WriteTimeout = 100
        '
        'TextLog
        '
        Me.TextLog.Location = New System.Drawing.Point(12, 185)
        Me.TextLog.Multiline = True
        Me.TextLog.Name = "TextLog"
        Me.TextLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextLog.Size = New System.Drawing.Size(380, 94)
        Me.TextLog.TabIndex = 1
        '
        'TutoLabel
        '
        Me.TutoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TutoLabel.ForeColor = System.Drawing.Color.Red
        Me.TutoLabel.Location = New System.Drawing.Point(10, 89)
        Me.TutoLabel.Name = "TutoLabel"
        Me.TutoLabel.Size = New System.Drawing.Size(379, 53)
        Me.TutoLabel.TabIndex = 21
        Me.TutoLabel.Text = "Searching device"
        Me.TutoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'buttonUpload
        '
        Me.buttonUpload.Location = New System.Drawing.Point(139, 156)
        Me.buttonUpload.Name = "buttonUpload"
        Me.buttonUpload.Size = New System.Drawing.Size(75, 23)
        Me.buttonUpload.TabIndex = 0
        Me.buttonUpload.Text = "Upload"
        Me.buttonUpload.UseVisualStyleBackColor = True
        AddHandler Me.buttonUpload.Click,AddressOf Me.ButtonUploadClick
        '
        'serialReset
        '
        Me.serialReset.BaudRate = 1200
        Me.serialReset.DtrEnable = True
        Me.serialReset.ReadTimeout = 1000
        Me.serialReset.WriteTimeout = 100
        '
        'puerto2
        '
        Me.puerto2.BaudRate = 57600
        '
        'cmbsel
        '
        Me.cmbsel.FormattingEnabled = True
        Me.cmbsel.Location = New System.Drawing.Point(12, 158)
        Me.cmbsel.Name = "cmbsel"
        Me.cmbsel.Size = New System.Drawing.Size(121, 21)
        Me.cmbsel.TabIndex = 23
        '
        'label1
        '
        Me.label1.BackColor = System.Drawing.SystemColors.Info
        Me.label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.Location = New System.Drawing.Point(12, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(380, 30)
        Me.label1.TabIndex = 24
        Me.label1.Text = "Firmware"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'label2
        '
        Me.label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label2.Location = New System.Drawing.Point(12, 43)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(380, 46)
        Me.label2.TabIndex = 25
        Me.label2.Text = "Please close Simhub and Talvenor Connector, and all programs that try to use COM ports," & _ 
    " before updating the firmware."
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(401, 291)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.cmbsel)
        Me.Controls.Add(Me.buttonUpload)
        Me.Controls.Add(Me.TutoLabel)
        Me.Controls.Add(Me.TextLog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = false
        Me.Name = "MainForm"
        Me.Text = "TALVENOR Firmware updater"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Private puerto As System.IO.Ports.SerialPort
    Private TextLog As System.Windows.Forms.TextBox
    Private TutoLabel As System.Windows.Forms.Label
    Private buttonUpload As System.Windows.Forms.Button
    Private serialReset As System.IO.Ports.SerialPort
    Private puerto2 As System.IO.Ports.SerialPort
    Private cmbsel As System.Windows.Forms.ComboBox
    Private label1 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
End Class
