Partial Class DSAS21_30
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents prgRun As System.Windows.Forms.ProgressBar
    Friend WithEvents lblOutputName As System.Windows.Forms.Label
    Friend WithEvents txtOutputName As System.Windows.Forms.TextBox
    Friend WithEvents lblOutput As System.Windows.Forms.Label
    Friend WithEvents txtGDB As System.Windows.Forms.TextBox
    Friend WithEvents txtSelected As System.Windows.Forms.TextBox
    Friend WithEvents lblOpen As System.Windows.Forms.Label
    Friend WithEvents btnGDB As System.Windows.Forms.Button
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents lblInput As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.prgRun = New System.Windows.Forms.ProgressBar
        Me.lblOutputName = New System.Windows.Forms.Label
        Me.txtOutputName = New System.Windows.Forms.TextBox
        Me.lblOutput = New System.Windows.Forms.Label
        Me.txtGDB = New System.Windows.Forms.TextBox
        Me.btnGDB = New System.Windows.Forms.Button
        Me.lblOpen = New System.Windows.Forms.Label
        Me.txtSelected = New System.Windows.Forms.TextBox
        Me.btnLoad = New System.Windows.Forms.Button
        Me.btnConvert = New System.Windows.Forms.Button
        Me.lblInput = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'prgRun
        '
        Me.prgRun.Location = New System.Drawing.Point(8, 144)
        Me.prgRun.Name = "prgRun"
        Me.prgRun.Size = New System.Drawing.Size(375, 25)
        Me.prgRun.TabIndex = 22
        '
        'lblOutputName
        '
        Me.lblOutputName.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputName.Location = New System.Drawing.Point(8, 96)
        Me.lblOutputName.Name = "lblOutputName"
        Me.lblOutputName.Size = New System.Drawing.Size(240, 16)
        Me.lblOutputName.TabIndex = 20
        Me.lblOutputName.Text = "Specify New Feature Class Name:"
        '
        'txtOutputName
        '
        Me.txtOutputName.Location = New System.Drawing.Point(8, 112)
        Me.txtOutputName.Name = "txtOutputName"
        Me.txtOutputName.Size = New System.Drawing.Size(320, 20)
        Me.txtOutputName.TabIndex = 19
        Me.txtOutputName.Text = ""
        '
        'lblOutput
        '
        Me.lblOutput.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutput.Location = New System.Drawing.Point(8, 56)
        Me.lblOutput.Name = "lblOutput"
        Me.lblOutput.Size = New System.Drawing.Size(240, 16)
        Me.lblOutput.TabIndex = 17
        Me.lblOutput.Text = "Select Output Geodatabase:"
        '
        'txtGDB
        '
        Me.txtGDB.Location = New System.Drawing.Point(8, 72)
        Me.txtGDB.Name = "txtGDB"
        Me.txtGDB.ReadOnly = True
        Me.txtGDB.Size = New System.Drawing.Size(344, 20)
        Me.txtGDB.TabIndex = 16
        Me.txtGDB.Text = ""
        '
        'btnGDB
        '
        Me.btnGDB.Location = New System.Drawing.Point(360, 72)
        Me.btnGDB.Name = "btnGDB"
        Me.btnGDB.Size = New System.Drawing.Size(24, 24)
        Me.btnGDB.TabIndex = 15
        Me.btnGDB.Text = "..."
        '
        'lblOpen
        '
        Me.lblOpen.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOpen.Location = New System.Drawing.Point(8, 16)
        Me.lblOpen.Name = "lblOpen"
        Me.lblOpen.Size = New System.Drawing.Size(160, 16)
        Me.lblOpen.TabIndex = 14
        Me.lblOpen.Text = "Select Input Shapefile:"
        '
        'txtSelected
        '
        Me.txtSelected.Location = New System.Drawing.Point(8, 32)
        Me.txtSelected.Name = "txtSelected"
        Me.txtSelected.ReadOnly = True
        Me.txtSelected.Size = New System.Drawing.Size(344, 20)
        Me.txtSelected.TabIndex = 13
        Me.txtSelected.Text = ""
        '
        'btnLoad
        '
        Me.btnLoad.Location = New System.Drawing.Point(360, 32)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(24, 24)
        Me.btnLoad.TabIndex = 11
        Me.btnLoad.Text = "..."
        '
        'btnConvert
        '
        Me.btnConvert.Enabled = False
        Me.btnConvert.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConvert.Location = New System.Drawing.Point(336, 112)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(50, 25)
        Me.btnConvert.TabIndex = 18
        Me.btnConvert.Text = "RUN"
        '
        'lblInput
        '
        Me.lblInput.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInput.Location = New System.Drawing.Point(8, 168)
        Me.lblInput.Name = "lblInput"
        Me.lblInput.Size = New System.Drawing.Size(375, 25)
        Me.lblInput.TabIndex = 12
        Me.lblInput.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DSAS21_30
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(416, 214)
        Me.Controls.Add(Me.prgRun)
        Me.Controls.Add(Me.lblOutputName)
        Me.Controls.Add(Me.txtOutputName)
        Me.Controls.Add(Me.lblOutput)
        Me.Controls.Add(Me.txtGDB)
        Me.Controls.Add(Me.btnGDB)
        Me.Controls.Add(Me.lblOpen)
        Me.Controls.Add(Me.txtSelected)
        Me.Controls.Add(Me.btnLoad)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.lblInput)
        Me.Name = "DSAS21_30"
        Me.Text = "DSAS 2.1 to 3.0 Import Tool"
        Me.ResumeLayout(False)

    End Sub

End Class
