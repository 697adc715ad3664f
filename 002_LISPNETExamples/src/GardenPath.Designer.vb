<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GardenPath
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rb_Oldstyle = New System.Windows.Forms.RadioButton
        Me.rb_Lightweight = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rb_Command = New System.Windows.Forms.RadioButton
        Me.rb_Entmake = New System.Windows.Forms.RadioButton
        Me.rb_ActiveX = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tb_RadiusOfTile = New System.Windows.Forms.TextBox
        Me.tb_SpacingBetweenTiles = New System.Windows.Forms.TextBox
        Me.bt_OK = New System.Windows.Forms.Button
        Me.bt_Cancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rb_Oldstyle)
        Me.GroupBox1.Controls.Add(Me.rb_Lightweight)
        Me.GroupBox1.Location = New System.Drawing.Point(30, 20)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(217, 71)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Outline Polyline Type"
        '
        'rb_Oldstyle
        '
        Me.rb_Oldstyle.AutoSize = True
        Me.rb_Oldstyle.Location = New System.Drawing.Point(35, 48)
        Me.rb_Oldstyle.Name = "rb_Oldstyle"
        Me.rb_Oldstyle.Size = New System.Drawing.Size(65, 17)
        Me.rb_Oldstyle.TabIndex = 1
        Me.rb_Oldstyle.Text = "&Old-style"
        Me.rb_Oldstyle.UseVisualStyleBackColor = True
        '
        'rb_Lightweight
        '
        Me.rb_Lightweight.AutoSize = True
        Me.rb_Lightweight.Checked = True
        Me.rb_Lightweight.Location = New System.Drawing.Point(35, 24)
        Me.rb_Lightweight.Name = "rb_Lightweight"
        Me.rb_Lightweight.Size = New System.Drawing.Size(79, 17)
        Me.rb_Lightweight.TabIndex = 0
        Me.rb_Lightweight.TabStop = True
        Me.rb_Lightweight.Text = "&Lightweight"
        Me.rb_Lightweight.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rb_Command)
        Me.GroupBox2.Controls.Add(Me.rb_Entmake)
        Me.GroupBox2.Controls.Add(Me.rb_ActiveX)
        Me.GroupBox2.Location = New System.Drawing.Point(29, 117)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(218, 93)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Tile Creation Method"
        '
        'rb_Command
        '
        Me.rb_Command.AutoSize = True
        Me.rb_Command.Location = New System.Drawing.Point(36, 67)
        Me.rb_Command.Name = "rb_Command"
        Me.rb_Command.Size = New System.Drawing.Size(72, 17)
        Me.rb_Command.TabIndex = 2
        Me.rb_Command.Text = "&Command"
        Me.rb_Command.UseVisualStyleBackColor = True
        '
        'rb_Entmake
        '
        Me.rb_Entmake.AutoSize = True
        Me.rb_Entmake.Location = New System.Drawing.Point(36, 44)
        Me.rb_Entmake.Name = "rb_Entmake"
        Me.rb_Entmake.Size = New System.Drawing.Size(67, 17)
        Me.rb_Entmake.TabIndex = 1
        Me.rb_Entmake.Text = "&Entmake"
        Me.rb_Entmake.UseVisualStyleBackColor = True
        '
        'rb_ActiveX
        '
        Me.rb_ActiveX.AutoSize = True
        Me.rb_ActiveX.Checked = True
        Me.rb_ActiveX.Location = New System.Drawing.Point(38, 21)
        Me.rb_ActiveX.Name = "rb_ActiveX"
        Me.rb_ActiveX.Size = New System.Drawing.Size(118, 17)
        Me.rb_ActiveX.TabIndex = 0
        Me.rb_ActiveX.TabStop = True
        Me.rb_ActiveX.Text = "ActiveX Automation"
        Me.rb_ActiveX.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 234)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "&Radius of Tile"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 274)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "&Spacing Between Tiles"
        '
        'tb_RadiusOfTile
        '
        Me.tb_RadiusOfTile.Location = New System.Drawing.Point(192, 227)
        Me.tb_RadiusOfTile.Name = "tb_RadiusOfTile"
        Me.tb_RadiusOfTile.Size = New System.Drawing.Size(55, 20)
        Me.tb_RadiusOfTile.TabIndex = 4
        Me.tb_RadiusOfTile.Text = "3.0"
        '
        'tb_SpacingBetweenTiles
        '
        Me.tb_SpacingBetweenTiles.Location = New System.Drawing.Point(192, 267)
        Me.tb_SpacingBetweenTiles.Name = "tb_SpacingBetweenTiles"
        Me.tb_SpacingBetweenTiles.Size = New System.Drawing.Size(55, 20)
        Me.tb_SpacingBetweenTiles.TabIndex = 5
        Me.tb_SpacingBetweenTiles.Text = ".5"
        '
        'bt_OK
        '
        Me.bt_OK.Location = New System.Drawing.Point(32, 304)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(81, 29)
        Me.bt_OK.TabIndex = 8
        Me.bt_OK.Text = "OK"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'bt_Cancel
        '
        Me.bt_Cancel.Location = New System.Drawing.Point(154, 304)
        Me.bt_Cancel.Name = "bt_Cancel"
        Me.bt_Cancel.Size = New System.Drawing.Size(92, 28)
        Me.bt_Cancel.TabIndex = 9
        Me.bt_Cancel.Text = "Cancel"
        Me.bt_Cancel.UseVisualStyleBackColor = True
        '
        'GardenPath
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(293, 342)
        Me.Controls.Add(Me.bt_Cancel)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.tb_SpacingBetweenTiles)
        Me.Controls.Add(Me.tb_RadiusOfTile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "GardenPath"
        Me.Text = "GardenPath NET"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rb_Lightweight As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rb_Oldstyle As System.Windows.Forms.RadioButton
    Friend WithEvents rb_Command As System.Windows.Forms.RadioButton
    Friend WithEvents rb_Entmake As System.Windows.Forms.RadioButton
    Friend WithEvents rb_ActiveX As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tb_RadiusOfTile As System.Windows.Forms.TextBox
    Friend WithEvents tb_SpacingBetweenTiles As System.Windows.Forms.TextBox
    Friend WithEvents bt_OK As System.Windows.Forms.Button
    Friend WithEvents bt_Cancel As System.Windows.Forms.Button
End Class
