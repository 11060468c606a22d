''' <summary>
''' The program's only window: the user picks one IDE, then saves its registry settings to a .stp
''' file or loads such a file back into the registry.
''' </summary>
Public Class FormMain

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        SaveProgammers = CheckBoxProgrammers.Checked
        If RadioButtonProton.Checked Then
            If ReadRegProton() Then
                WriteFileProton()
            Else
                MessageBox.Show("Proton IDE settings were not found", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        ElseIf RadioButtonSwordfish.Checked Then
            If ReadRegSwortfish() Then
                WriteFileSword()
            Else
                MessageBox.Show("Swordfish IDE settings were not found", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        ElseIf RadioButtonFirewing.Checked Then
            If ReadRegFire() Then
                WriteFileFire()
            Else
                MessageBox.Show("Firewing IDE settings were not found", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    Private Sub ButtonLoad_Click(sender As Object, e As EventArgs) Handles ButtonLoad.Click
        ' ReadFileX and PerevirkaX show their own error boxes.
        If RadioButtonProton.Checked Then
            If ReadFileProton() AndAlso PerevirkaProton() Then WriteRegProton()
        ElseIf RadioButtonSwordfish.Checked Then
            If ReadFileSword() AndAlso PerevirkaSword() Then WriteRegSwordfish()
        ElseIf RadioButtonFirewing.Checked Then
            If ReadFileFire() AndAlso PerevirkaFire() Then WriteRegFire()
        End If
    End Sub

End Class
