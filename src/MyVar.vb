''' <summary>
''' Data that SetProton, SetSwordfish and SetFirewing share: the lines of a settings file and the
''' flags that decide whether the programmer section is saved or restored.
''' </summary>
Module MyVar
    ' One line of the .stp file a slot, 0 to 255: every index that the modules' Byte counters
    ' can take.
    Public RegData(255) As String
    ' Index of the closing End line, the last line that WriteFileX writes.
    Public MaxWrite As Byte
    ' Set by PerevirkaX: the loaded file has a programmer section for WriteRegX to restore.
    Public ReadProgammers As Boolean
    ' Set from the main window's check box: ReadRegX puts the programmer section into the backup.
    Public SaveProgammers As Boolean
End Module
