<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.RadioButtonProton = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSwordfish = New System.Windows.Forms.RadioButton()
        Me.RadioButtonFirewing = New System.Windows.Forms.RadioButton()
        Me.CheckBoxProgrammers = New System.Windows.Forms.CheckBox()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonLoad = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'RadioButtonProton
        '
        Me.RadioButtonProton.AutoSize = True
        Me.RadioButtonProton.Checked = True
        Me.RadioButtonProton.Location = New System.Drawing.Point(12, 12)
        Me.RadioButtonProton.Name = "RadioButtonProton"
        Me.RadioButtonProton.Size = New System.Drawing.Size(80, 17)
        Me.RadioButtonProton.TabIndex = 0
        Me.RadioButtonProton.TabStop = True
        Me.RadioButtonProton.Text = "Proton"
        Me.RadioButtonProton.UseVisualStyleBackColor = True
        '
        'RadioButtonSwordfish
        '
        Me.RadioButtonSwordfish.AutoSize = True
        Me.RadioButtonSwordfish.Location = New System.Drawing.Point(12, 35)
        Me.RadioButtonSwordfish.Name = "RadioButtonSwordfish"
        Me.RadioButtonSwordfish.Size = New System.Drawing.Size(80, 17)
        Me.RadioButtonSwordfish.TabIndex = 1
        Me.RadioButtonSwordfish.Text = "Swordfish"
        Me.RadioButtonSwordfish.UseVisualStyleBackColor = True
        '
        'RadioButtonFirewing
        '
        Me.RadioButtonFirewing.AutoSize = True
        Me.RadioButtonFirewing.Location = New System.Drawing.Point(12, 58)
        Me.RadioButtonFirewing.Name = "RadioButtonFirewing"
        Me.RadioButtonFirewing.Size = New System.Drawing.Size(80, 17)
        Me.RadioButtonFirewing.TabIndex = 2
        Me.RadioButtonFirewing.Text = "Firewing"
        Me.RadioButtonFirewing.UseVisualStyleBackColor = True
        '
        'CheckBoxProgrammers
        '
        Me.CheckBoxProgrammers.AutoSize = True
        Me.CheckBoxProgrammers.Location = New System.Drawing.Point(12, 88)
        Me.CheckBoxProgrammers.Name = "CheckBoxProgrammers"
        Me.CheckBoxProgrammers.Size = New System.Drawing.Size(160, 17)
        Me.CheckBoxProgrammers.TabIndex = 3
        Me.CheckBoxProgrammers.Text = "Save programmer list"
        Me.CheckBoxProgrammers.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(12, 118)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(110, 25)
        Me.ButtonSave.TabIndex = 4
        Me.ButtonSave.Text = "Save to file"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonLoad
        '
        Me.ButtonLoad.Location = New System.Drawing.Point(132, 118)
        Me.ButtonLoad.Name = "ButtonLoad"
        Me.ButtonLoad.Size = New System.Drawing.Size(110, 25)
        Me.ButtonLoad.TabIndex = 5
        Me.ButtonLoad.Text = "Load from file"
        Me.ButtonLoad.UseVisualStyleBackColor = True
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(254, 155)
        Me.Controls.Add(Me.RadioButtonProton)
        Me.Controls.Add(Me.RadioButtonSwordfish)
        Me.Controls.Add(Me.RadioButtonFirewing)
        Me.Controls.Add(Me.CheckBoxProgrammers)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonLoad)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FormMain"
        Me.Text = "RWSetting"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents RadioButtonProton As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSwordfish As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonFirewing As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxProgrammers As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonLoad As System.Windows.Forms.Button
End Class
