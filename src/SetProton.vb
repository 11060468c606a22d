' Backs up and restores the ProtonIDE editor settings kept under
' HKCU\Software\MecaniqueUK\ProtonIDE by passing them through the shared array MyVar.RegData, one
' value per line of a .stp text file. In one direction, ReadRegProton fills the array from the
' registry and sets MyVar.MaxWrite to the index of its closing "End" entry, and WriteFileProton
' then writes entries 0 through MaxWrite. In the other direction, ReadFileProton loads lines up to
' "End", PerevirkaProton checks the section markers and sets MyVar.ReadProgammers, and
' WriteRegProton writes the values back. Every value has a fixed index, so the reading and writing
' routines must keep the same layout: header at 0, section names at 1, 42, 68, 72 and 74, and six
' entries per programmer from 80.
Imports Microsoft.Win32 'Open Registry

Module SetProton
    ''' <summary>
    ''' Copies the values in MyVar.RegData back into the registry, section by section, at the same
    ''' indices ReadRegProton fills. Each key is opened writable, and if it is missing it is created
    ''' just before its first value is set, so a restore also works where the IDE has no settings
    ''' yet. Numeric entries go through Val and are stored as DWORDs, and text entries are stored as
    ''' they are. The programmer section is written only when PerevirkaProton has set
    ''' MyVar.ReadProgammers to True.
    ''' </summary>
    Sub WriteRegProton()
        ' RW file to Proton IDE

        Dim maxprog As Byte 'size of prog
        ' Index of the DisplayName entry of programmer 0. Programmer k starts six entries later,
        ' at pozprog + 6k.
        Dim pozprog As Byte
        ' Index of the programmer count entry, 75. The current-programmer fields follow at 77 to
        ' 79.
        Dim pozcount As Byte

        ' Root ProtonIDE key. No value is written to it: it is only opened or created, then closed
        ' at the end.
        Dim RegKeyIDE As RegistryKey

        ' RegKey1 is the Options\Highlighter key and RegKey2 the Options key, as assigned below.
        Dim RegKey1 As RegistryKey
        Dim RegKey2 As RegistryKey
        Dim RegKeyCodeEx As RegistryKey
        Dim RegKeyCompiler As RegistryKey

        ' The AvailableProgrammer key holds only the count. RegKeyProg1 to RegKeyProg6 are its
        ' numbered subkeys 0 to 5, so no more than six programmers are written.
        Dim RegKeyAvailableProgrammer As RegistryKey
        Dim RegKeyProg1 As RegistryKey
        Dim RegKeyProg2 As RegistryKey
        Dim RegKeyProg3 As RegistryKey
        Dim RegKeyProg4 As RegistryKey
        Dim RegKeyProg5 As RegistryKey
        Dim RegKeyProg6 As RegistryKey

        Dim RegKeyProgC As RegistryKey 'Current Programmer

        'Regedit key
        RegKeyIDE = Registry.CurrentUser.OpenSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE", True)
        RegKey2 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\Options", True)
        RegKey1 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\Options\\Highlighter", True)
        RegKeyCodeEx = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\CodeEx", True)
        RegKeyCompiler = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\Compiler", True)

        ' All programmer keys are opened up front, even those the count will not need. Unneeded
        ' ones stay as opened, or Nothing if absent, and are closed at the end.
        RegKeyAvailableProgrammer = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer", True)
        RegKeyProg1 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\0", True)
        RegKeyProg2 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\1", True)
        RegKeyProg3 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\2", True)
        RegKeyProg4 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\3", True)
        RegKeyProg5 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\4", True)
        RegKeyProg6 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\5", True)

        RegKeyProgC = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\CurrentProgrammer", True)


        ' OpenSubKey gave Nothing for a missing key. CreateSubKey makes it, together with any
        ' missing parent keys.
        If RegKeyIDE Is Nothing Then
            RegKeyIDE = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE") 'Create Version Key
        End If

        If RegKey1 Is Nothing Then 'Create subkey Highlighter
            RegKey1 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\Options\\Highlighter")
        End If

        '----------------------------------------------------
        'Запись в PROTON
        '----------------------------------------------------
        RegKey1.SetValue("FontSize", Val(MyVar.RegData(2)), Microsoft.Win32.RegistryValueKind.DWord)
        ' Index 2 (font size) and every even index up to 40 go through Val into DWORDs, and every
        ' odd index from 3 to 41 is stored as a string. Val reads the leading number, so "255"
        ' gives 255 and an empty or non-numeric entry gives 0. A negative colour saved by
        ' ReadRegProton, such as "-16777216", keeps its sign.
        RegKey1.SetValue("FontName", MyVar.RegData(3), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("CommentColor", Val(MyVar.RegData(4)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("CommentStyle", MyVar.RegData(5), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("DeclareColor", Val(MyVar.RegData(6)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("DeclareStyle", MyVar.RegData(7), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("DeviceNameColor", Val(MyVar.RegData(8)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("DeviceNameStyle", MyVar.RegData(9), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("IdentifierColor", Val(MyVar.RegData(10)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("IdentifierStyle", MyVar.RegData(11), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("KeywordASMColor", Val(MyVar.RegData(12)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("KeywordASMStyle", MyVar.RegData(13), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("KeywordProtonColor", Val(MyVar.RegData(14)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("KeywordProtonStyle", MyVar.RegData(15), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("KeywordUserColor", Val(MyVar.RegData(16)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("KeywordUserStyle", MyVar.RegData(17), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("KeywordImportantColor", Val(MyVar.RegData(18)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("KeywordImportantStyle", MyVar.RegData(19), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("KeywordMacroParamColor", Val(MyVar.RegData(20)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("KeywordMacroParamStyle", MyVar.RegData(21), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("NumberColor", Val(MyVar.RegData(22)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("NumberStyle", MyVar.RegData(23), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("NumberHEXColor", Val(MyVar.RegData(24)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("NumberHEXStyle", MyVar.RegData(25), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("NumberBINColor", Val(MyVar.RegData(26)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("NumberBINStyle", MyVar.RegData(27), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("SFRColor", Val(MyVar.RegData(28)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("SFRStyle", MyVar.RegData(29), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("SFRBitname.V2Color", Val(MyVar.RegData(30)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("SFRBitname.V2Style", MyVar.RegData(31), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("StringColor", Val(MyVar.RegData(32)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("StringStyle", MyVar.RegData(33), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("SymbolColor", Val(MyVar.RegData(34)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("SymbolStyle", MyVar.RegData(35), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("InternalVarColor", Val(MyVar.RegData(36)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("InternalVarStyle", MyVar.RegData(37), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("PreprocessorColor", Val(MyVar.RegData(38)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("PreprocessorStyle", MyVar.RegData(39), Microsoft.Win32.RegistryValueKind.String)
        RegKey1.SetValue("MacroDefineColor", Val(MyVar.RegData(40)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey1.SetValue("MacroDefineStyle", MyVar.RegData(41), Microsoft.Win32.RegistryValueKind.String)

        If RegKey2 Is Nothing Then 'Create subkey Options
            RegKey2 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\Options")
        End If
        RegKey2.SetValue("AutoError", Val(MyVar.RegData(43)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("OpenLastFile", Val(MyVar.RegData(44)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("ClearUndo", Val(MyVar.RegData(45)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("HeaderAuto", Val(MyVar.RegData(46)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("Author", MyVar.RegData(47), Microsoft.Win32.RegistryValueKind.String)
        RegKey2.SetValue("Copyright", MyVar.RegData(48), Microsoft.Win32.RegistryValueKind.String)
        RegKey2.SetValue("ShowLineNumbers", Val(MyVar.RegData(49)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("ShowParamHint", Val(MyVar.RegData(50)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("ShowRightGutter", Val(MyVar.RegData(51)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("RightGutterWidth", Val(MyVar.RegData(52)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("SmartTab", Val(MyVar.RegData(53)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("SpaceToTab", Val(MyVar.RegData(54)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("TabWidth", Val(MyVar.RegData(55)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("AutoIndent", Val(MyVar.RegData(56)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("FullTitleFilename", Val(MyVar.RegData(57)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("FileChangePrompt", Val(MyVar.RegData(58)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("AutoSelect", Val(MyVar.RegData(59)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("FullSummary", Val(MyVar.RegData(60)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("DefaultSourceEnabled", Val(MyVar.RegData(61)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("PDSLargeIcons", Val(MyVar.RegData(62)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("PDSGrayIcons", Val(MyVar.RegData(63)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("PDSShowCaptions", Val(MyVar.RegData(64)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("CommitFormat", Val(MyVar.RegData(65)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("LockToolbar", Val(MyVar.RegData(66)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKey2.SetValue("DefaultSourceFolder", MyVar.RegData(67), Microsoft.Win32.RegistryValueKind.String)

        If RegKeyCodeEx Is Nothing Then 'Create subkey CodeEx
            RegKeyCodeEx = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\CodeEx")
        End If
        ' CodeEx values sit at 69 to 71, right after the section marker at 68.
        RegKeyCodeEx.SetValue("Width", Val(MyVar.RegData(69)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKeyCodeEx.SetValue("Visible", Val(MyVar.RegData(70)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKeyCodeEx.SetValue("SortNodes", Val(MyVar.RegData(71)), Microsoft.Win32.RegistryValueKind.DWord)

        If RegKeyCompiler Is Nothing Then 'Create subkey Compiler
            RegKeyCompiler = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\Compiler")
        End If
        ' Index 73 is the only Compiler value copied, one after the marker at 72.
        RegKeyCompiler.SetValue("c30_device", Val(MyVar.RegData(73)), Microsoft.Win32.RegistryValueKind.DWord)

        ' PerevirkaProton sets ReadProgammers from index 74: True for "AvailableProgrammer", False
        ' for "End". A file saved without programmers therefore leaves the programmer keys in the
        ' registry unchanged.
        If MyVar.ReadProgammers = True Then 'Запись программаторов
            ' If PerevirkaProton has passed the file, it has already converted index 75 to a Byte,
            ' so the count lies between 0 and 255 here.
            maxprog = Val(MyVar.RegData(75))
            pozcount = 75
            ' 81 is the DisplayName entry of programmer 0, one after its "Programmer-0" marker at
            ' 80. The marker entries themselves are skipped.
            pozprog = pozcount + 6

            If RegKeyAvailableProgrammer Is Nothing Then
                RegKeyAvailableProgrammer = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer")
            End If
            ' Count is written from the file even when it is above six. Only subkeys 0 to 5
            ' receive values below.
            RegKeyAvailableProgrammer.SetValue("Count", Val(MyVar.RegData(pozcount)), Microsoft.Win32.RegistryValueKind.DWord)

            ' With a count of 0, neither CurrentProgrammer nor any numbered subkey is touched,
            ' which matches a file whose End entry sits at 76.
            If maxprog > 0 Then
                If RegKeyProgC Is Nothing Then 'Create subkey RegKeyProgC
                    RegKeyProgC = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\CurrentProgrammer")
                End If
                ' The current-programmer fields are at 77, 78 and 79. Index 76 holds the
                ' "CurrentProgrammer" marker that PerevirkaProton checks.
                RegKeyProgC.SetValue("DisplayName", MyVar.RegData(pozcount + 2), Microsoft.Win32.RegistryValueKind.String)
                RegKeyProgC.SetValue("PluginRedirect", Val(MyVar.RegData(pozcount + 3)), Microsoft.Win32.RegistryValueKind.DWord)
                RegKeyProgC.SetValue("PluginRedirectName", MyVar.RegData(pozcount + 4), Microsoft.Win32.RegistryValueKind.String)

                If RegKeyProg1 Is Nothing Then
                    RegKeyProg1 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\0")
                End If
                ' Programmer 0 fields sit at 81 to 85 in the order DisplayName, Filename, Hook,
                ' Path, Params, the same order ReadRegProton stores them.
                RegKeyProg1.SetValue("DisplayName", MyVar.RegData(pozprog + 0), Microsoft.Win32.RegistryValueKind.String)
                RegKeyProg1.SetValue("Filename", MyVar.RegData(pozprog + 1), Microsoft.Win32.RegistryValueKind.String)
                RegKeyProg1.SetValue("Hook", MyVar.RegData(pozprog + 2), Microsoft.Win32.RegistryValueKind.String)
                RegKeyProg1.SetValue("Path", MyVar.RegData(pozprog + 3), Microsoft.Win32.RegistryValueKind.String)
                RegKeyProg1.SetValue("Params", MyVar.RegData(pozprog + 4), Microsoft.Win32.RegistryValueKind.String)

                ' Each further programmer is six entries on: programmer 1 reads 87 to 91, and
                ' programmer 5 reads 111 to 115 (81 + 30 to 81 + 34).
                If maxprog > 1 Then
                    If RegKeyProg2 Is Nothing Then
                        RegKeyProg2 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\1")
                    End If
                    RegKeyProg2.SetValue("DisplayName", MyVar.RegData(pozprog + 0 + 6), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg2.SetValue("Filename", MyVar.RegData(pozprog + 1 + 6), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg2.SetValue("Hook", MyVar.RegData(pozprog + 2 + 6), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg2.SetValue("Path", MyVar.RegData(pozprog + 3 + 6), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg2.SetValue("Params", MyVar.RegData(pozprog + 4 + 6), Microsoft.Win32.RegistryValueKind.String)
                End If

                If maxprog > 2 Then
                    If RegKeyProg3 Is Nothing Then
                        RegKeyProg3 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\2")
                    End If
                    RegKeyProg3.SetValue("DisplayName", MyVar.RegData(pozprog + 0 + 12), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg3.SetValue("Filename", MyVar.RegData(pozprog + 1 + 12), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg3.SetValue("Hook", MyVar.RegData(pozprog + 2 + 12), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg3.SetValue("Path", MyVar.RegData(pozprog + 3 + 12), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg3.SetValue("Params", MyVar.RegData(pozprog + 4 + 12), Microsoft.Win32.RegistryValueKind.String)
                End If

                If maxprog > 3 Then
                    If RegKeyProg4 Is Nothing Then
                        RegKeyProg4 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\3")
                    End If
                    RegKeyProg4.SetValue("DisplayName", MyVar.RegData(pozprog + 0 + 18), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg4.SetValue("Filename", MyVar.RegData(pozprog + 1 + 18), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg4.SetValue("Hook", MyVar.RegData(pozprog + 2 + 18), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg4.SetValue("Path", MyVar.RegData(pozprog + 3 + 18), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg4.SetValue("Params", MyVar.RegData(pozprog + 4 + 18), Microsoft.Win32.RegistryValueKind.String)
                End If

                If maxprog > 4 Then
                    If RegKeyProg5 Is Nothing Then
                        RegKeyProg5 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\4")
                    End If
                    RegKeyProg5.SetValue("DisplayName", MyVar.RegData(pozprog + 0 + 24), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg5.SetValue("Filename", MyVar.RegData(pozprog + 1 + 24), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg5.SetValue("Hook", MyVar.RegData(pozprog + 2 + 24), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg5.SetValue("Path", MyVar.RegData(pozprog + 3 + 24), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg5.SetValue("Params", MyVar.RegData(pozprog + 4 + 24), Microsoft.Win32.RegistryValueKind.String)
                End If

                ' The sixth subkey is the last one handled, so a count of 7 or more still writes
                ' only six programmers.
                If maxprog > 5 Then
                    If RegKeyProg6 Is Nothing Then
                        RegKeyProg6 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\5")
                    End If
                    RegKeyProg6.SetValue("DisplayName", MyVar.RegData(pozprog + 0 + 30), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg6.SetValue("Filename", MyVar.RegData(pozprog + 1 + 30), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg6.SetValue("Hook", MyVar.RegData(pozprog + 2 + 30), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg6.SetValue("Path", MyVar.RegData(pozprog + 3 + 30), Microsoft.Win32.RegistryValueKind.String)
                    RegKeyProg6.SetValue("Params", MyVar.RegData(pozprog + 4 + 30), Microsoft.Win32.RegistryValueKind.String)
                End If
            End If
        End If

        ' RegKeyIDE was opened or created above, so it is closed directly. The other keys go
        ' through the loop with a Nothing check, because programmer keys that were neither found
        ' nor needed stay Nothing.
        RegKeyIDE.Close()
        For Each key As RegistryKey In {RegKey1, RegKey2, RegKeyCodeEx, RegKeyCompiler, RegKeyAvailableProgrammer, RegKeyProg1, RegKeyProg2, RegKeyProg3, RegKeyProg4, RegKeyProg5, RegKeyProg6, RegKeyProgC}
            If key IsNot Nothing Then key.Close()
        Next
    End Sub

    ''' <summary>
    ''' Fills MyVar.RegData from the registry in the file layout and sets MyVar.MaxWrite to the
    ''' index of the closing "End" entry. It returns False as soon as a needed key is missing; the
    ''' array then holds only the sections read so far. Numeric values pass through Format with an
    ''' empty pattern, which gives their plain decimal text. GetValue returns a DWORD as a signed
    ''' Int32, so a value at or above &amp;H80000000 is saved with a minus sign. A missing value
    ''' takes the default 0 and is saved as "0", even for text values.
    ''' </summary>
    Function ReadRegProton() As Boolean
        'Vivodit v myvar.regdata
        ' RW file to Proton IDE
        'Read Value
        Dim maxprog As Byte 'size of prog
        ' Index of the "Programmer-0" marker, 80. Each programmer uses six entries: its marker and
        ' five values.
        Dim pozprog As Byte
        ' Index of the programmer section marker, 74.
        Dim pozsection As Byte

        Dim RegKey1 As RegistryKey
        Dim RegKey2 As RegistryKey
        Dim RegKeyCodeEx As RegistryKey
        Dim RegKeyCompiler As RegistryKey

        Dim RegKeyAvailableProgrammer As RegistryKey
        Dim RegKeyProg1 As RegistryKey
        Dim RegKeyProg2 As RegistryKey
        Dim RegKeyProg3 As RegistryKey
        Dim RegKeyProg4 As RegistryKey
        Dim RegKeyProg5 As RegistryKey
        Dim RegKeyProg6 As RegistryKey
        Dim RegKeyProgC As RegistryKey 'Current Programmer

        '[HKEY_CURRENT_USER\Software\MecaniqueUK\ProtonIDE\Options\Highlighter]
        RegKey2 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\Options", True)
        RegKey1 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\Options\\Highlighter", True)
        RegKeyCodeEx = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\CodeEx", True)
        RegKeyCompiler = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\Compiler", True)

        RegKeyAvailableProgrammer = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer", True)
        RegKeyProg1 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\0", True)
        RegKeyProg2 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\1", True)
        RegKeyProg3 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\2", True)
        RegKeyProg4 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\3", True)
        RegKeyProg5 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\4", True)
        RegKeyProg6 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\AvailableProgrammer\\5", True)
        RegKeyProgC = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\ProtonIDE\\CurrentProgrammer", True)

        MyVar.RegData(0) = Chr(34) & "ProtonIDE" & Chr(34) & " Setting File" 'проверочный символ
        ' MaxWrite is reset before any key check, so an early False return leaves it at 0.
        MyVar.MaxWrite = 0

        If RegKey1 Is Nothing Then
            ReadRegProton = False
            Exit Function
        End If

        ' The section names stored at 1, 42, 68, 72 and 74 are the markers that PerevirkaProton
        ' later compares by position.
        MyVar.RegData(1) = "Highlighter"
        MyVar.RegData(2) = Format(RegKey1.GetValue("FontSize", 0), "")
        ' A text value is stored as GetValue returns it. When the value is absent, the default 0
        ' is used instead and ends up as "0" in the saved file.
        MyVar.RegData(3) = RegKey1.GetValue("FontName", 0)
        MyVar.RegData(4) = Format(RegKey1.GetValue("CommentColor", 0), "")
        MyVar.RegData(5) = RegKey1.GetValue("CommentStyle", 0)
        MyVar.RegData(6) = Format(RegKey1.GetValue("DeclareColor", 0), "")
        MyVar.RegData(7) = RegKey1.GetValue("DeclareStyle", 0)
        MyVar.RegData(8) = Format(RegKey1.GetValue("DeviceNameColor", 0), "")
        MyVar.RegData(9) = RegKey1.GetValue("DeviceNameStyle", 0)
        MyVar.RegData(10) = Format(RegKey1.GetValue("IdentifierColor", 0), "")
        MyVar.RegData(11) = RegKey1.GetValue("IdentifierStyle", 0)
        MyVar.RegData(12) = Format(RegKey1.GetValue("KeywordASMColor", 0), "")
        MyVar.RegData(13) = RegKey1.GetValue("KeywordASMStyle", 0)
        MyVar.RegData(14) = Format(RegKey1.GetValue("KeywordProtonColor", 0), "")
        MyVar.RegData(15) = RegKey1.GetValue("KeywordProtonStyle", 0)
        MyVar.RegData(16) = Format(RegKey1.GetValue("KeywordUserColor", 0), "")
        MyVar.RegData(17) = RegKey1.GetValue("KeywordUserStyle", 0)
        MyVar.RegData(18) = Format(RegKey1.GetValue("KeywordImportantColor", 0), "")
        MyVar.RegData(19) = RegKey1.GetValue("KeywordImportantStyle", 0)
        MyVar.RegData(20) = Format(RegKey1.GetValue("KeywordMacroParamColor", 0), "")
        MyVar.RegData(21) = RegKey1.GetValue("KeywordMacroParamStyle", 0)
        MyVar.RegData(22) = Format(RegKey1.GetValue("NumberColor", 0), "")
        MyVar.RegData(23) = RegKey1.GetValue("NumberStyle", 0)
        MyVar.RegData(24) = Format(RegKey1.GetValue("NumberHEXColor", 0), "")
        MyVar.RegData(25) = RegKey1.GetValue("NumberHEXStyle", 0)
        MyVar.RegData(26) = Format(RegKey1.GetValue("NumberBINColor", 0), "")
        MyVar.RegData(27) = RegKey1.GetValue("NumberBINStyle", 0)
        MyVar.RegData(28) = Format(RegKey1.GetValue("SFRColor", 0), "")
        MyVar.RegData(29) = RegKey1.GetValue("SFRStyle", 0)
        MyVar.RegData(30) = Format(RegKey1.GetValue("SFRBitname.V2Color", 0), "")
        MyVar.RegData(31) = RegKey1.GetValue("SFRBitname.V2Style", 0)
        MyVar.RegData(32) = Format(RegKey1.GetValue("StringColor", 0), "")
        MyVar.RegData(33) = RegKey1.GetValue("StringStyle", 0)
        MyVar.RegData(34) = Format(RegKey1.GetValue("SymbolColor", 0), "")
        MyVar.RegData(35) = RegKey1.GetValue("SymbolStyle", 0)
        MyVar.RegData(36) = Format(RegKey1.GetValue("InternalVarColor", 0), "")
        MyVar.RegData(37) = RegKey1.GetValue("InternalVarStyle", 0)
        MyVar.RegData(38) = Format(RegKey1.GetValue("PreprocessorColor", 0), "")
        MyVar.RegData(39) = RegKey1.GetValue("PreprocessorStyle", 0)
        MyVar.RegData(40) = Format(RegKey1.GetValue("MacroDefineColor", 0), "")
        MyVar.RegData(41) = RegKey1.GetValue("MacroDefineStyle", 0)

        If RegKey2 Is Nothing Then
            ReadRegProton = False
            Exit Function
        End If
        MyVar.RegData(42) = "Options"
        ' The Options section has 25 values, from 43 to 67, with the same string/DWORD split that
        ' WriteRegProton uses.
        MyVar.RegData(43) = Format(RegKey2.GetValue("AutoError", 0), "")
        MyVar.RegData(44) = Format(RegKey2.GetValue("OpenLastFile", 0), "")
        MyVar.RegData(45) = Format(RegKey2.GetValue("ClearUndo", 0), "")
        MyVar.RegData(46) = Format(RegKey2.GetValue("HeaderAuto", 0), "")
        MyVar.RegData(47) = RegKey2.GetValue("Author", 0)
        MyVar.RegData(48) = RegKey2.GetValue("Copyright", 0)
        MyVar.RegData(49) = Format(RegKey2.GetValue("ShowLineNumbers", 0), "")
        MyVar.RegData(50) = Format(RegKey2.GetValue("ShowParamHint", 0), "")
        MyVar.RegData(51) = Format(RegKey2.GetValue("ShowRightGutter", 0), "")
        MyVar.RegData(52) = Format(RegKey2.GetValue("RightGutterWidth", 0), "")
        MyVar.RegData(53) = Format(RegKey2.GetValue("SmartTab", 0), "")
        MyVar.RegData(54) = Format(RegKey2.GetValue("SpaceToTab", 0), "")
        MyVar.RegData(55) = Format(RegKey2.GetValue("TabWidth", 0), "")
        MyVar.RegData(56) = Format(RegKey2.GetValue("AutoIndent", 0), "")
        MyVar.RegData(57) = Format(RegKey2.GetValue("FullTitleFilename", 0), "")
        MyVar.RegData(58) = Format(RegKey2.GetValue("FileChangePrompt", 0), "")
        MyVar.RegData(59) = Format(RegKey2.GetValue("AutoSelect", 0), "")
        MyVar.RegData(60) = Format(RegKey2.GetValue("FullSummary", 0), "")
        MyVar.RegData(61) = Format(RegKey2.GetValue("DefaultSourceEnabled", 0), "")
        MyVar.RegData(62) = Format(RegKey2.GetValue("PDSLargeIcons", 0), "")
        MyVar.RegData(63) = Format(RegKey2.GetValue("PDSGrayIcons", 0), "")
        MyVar.RegData(64) = Format(RegKey2.GetValue("PDSShowCaptions", 0), "")
        MyVar.RegData(65) = Format(RegKey2.GetValue("CommitFormat", 0), "")
        MyVar.RegData(66) = Format(RegKey2.GetValue("LockToolbar", 0), "")
        MyVar.RegData(67) = RegKey2.GetValue("DefaultSourceFolder", 0)

        If RegKeyCodeEx Is Nothing Then
            ReadRegProton = False
            Exit Function
        End If
        MyVar.RegData(68) = "CodeEx"
        ' The three CodeEx values are all numeric and are formatted as decimal text.
        MyVar.RegData(69) = Format(RegKeyCodeEx.GetValue("Width", 0), "")
        MyVar.RegData(70) = Format(RegKeyCodeEx.GetValue("Visible", 0), "")
        MyVar.RegData(71) = Format(RegKeyCodeEx.GetValue("SortNodes", 0), "")

        If RegKeyCompiler Is Nothing Then
            ReadRegProton = False
            Exit Function
        End If
        MyVar.RegData(72) = "Compiler"
        ' The Compiler section holds one value, at 73.
        MyVar.RegData(73) = Format(RegKeyCompiler.GetValue("c30_device", 0), "")

        'Teper programmaty
        pozsection = 74


        ' SaveProgammers decides whether the programmer list is saved. When it is False, index 74
        ' becomes "End" and the file stops there, with MaxWrite 74.
        If MyVar.SaveProgammers Then 'Write Programmer
            If RegKeyAvailableProgrammer Is Nothing Then
                ReadRegProton = False
                Exit Function
            End If
            MyVar.RegData(pozsection) = "AvailableProgrammer"
            MyVar.RegData(pozsection + 1) = Format(RegKeyAvailableProgrammer.GetValue("Count", 0), "")

            ' The count text is converted back to a Byte here. It drives both the slot tests below
            ' and the position of End.
            maxprog = MyVar.RegData(pozsection + 1)
            ' 80 is the "Programmer-0" marker: 74 holds the section name, 75 the count, and 76 to
            ' 79 the current programmer.
            pozprog = pozsection + 6


            If maxprog > 0 Then
                If RegKeyProgC Is Nothing Then
                    ReadRegProton = False
                    Exit Function
                End If
                MyVar.RegData(pozsection + 2) = "CurrentProgrammer"
                ' The CurrentProgrammer values go to 77 to 79 and come from the CurrentProgrammer
                ' key, not from a numbered subkey.
                MyVar.RegData(pozsection + 3) = RegKeyProgC.GetValue("DisplayName", 0)
                MyVar.RegData(pozsection + 4) = Format(RegKeyProgC.GetValue("PluginRedirect", 0), "")
                MyVar.RegData(pozsection + 5) = RegKeyProgC.GetValue("PluginRedirectName", 0)

                If RegKeyProg1 Is Nothing Then
                    ReadRegProton = False
                    Exit Function
                End If
                ' Programmer k uses indices 80 + 6k to 85 + 6k: its marker, then DisplayName,
                ' Filename, Hook, Path and Params.
                MyVar.RegData(pozprog + 0) = "Programmer-0"
                MyVar.RegData(pozprog + 1) = RegKeyProg1.GetValue("DisplayName", 0)
                MyVar.RegData(pozprog + 2) = RegKeyProg1.GetValue("Filename", 0)
                MyVar.RegData(pozprog + 3) = RegKeyProg1.GetValue("Hook", 0)
                MyVar.RegData(pozprog + 4) = RegKeyProg1.GetValue("Path", 0)
                MyVar.RegData(pozprog + 5) = RegKeyProg1.GetValue("Params", 0)

                If maxprog > 1 Then
                    If RegKeyProg2 Is Nothing Then
                        ReadRegProton = False
                        Exit Function
                    End If
                    MyVar.RegData(pozprog + 0 + 6) = "Programmer-1"
                    MyVar.RegData(pozprog + 1 + 6) = RegKeyProg2.GetValue("DisplayName", 0)
                    MyVar.RegData(pozprog + 2 + 6) = RegKeyProg2.GetValue("Filename", 0)
                    MyVar.RegData(pozprog + 3 + 6) = RegKeyProg2.GetValue("Hook", 0)
                    MyVar.RegData(pozprog + 4 + 6) = RegKeyProg2.GetValue("Path", 0)
                    MyVar.RegData(pozprog + 5 + 6) = RegKeyProg2.GetValue("Params", 0)
                End If

                If maxprog > 2 Then
                    If RegKeyProg3 Is Nothing Then
                        ReadRegProton = False
                        Exit Function
                    End If
                    MyVar.RegData(pozprog + 0 + 12) = "Programmer-2"
                    MyVar.RegData(pozprog + 1 + 12) = RegKeyProg3.GetValue("DisplayName", 0)
                    MyVar.RegData(pozprog + 2 + 12) = RegKeyProg3.GetValue("Filename", 0)
                    MyVar.RegData(pozprog + 3 + 12) = RegKeyProg3.GetValue("Hook", 0)
                    MyVar.RegData(pozprog + 4 + 12) = RegKeyProg3.GetValue("Path", 0)
                    MyVar.RegData(pozprog + 5 + 12) = RegKeyProg3.GetValue("Params", 0)
                End If

                If maxprog > 3 Then
                    If RegKeyProg4 Is Nothing Then
                        ReadRegProton = False
                        Exit Function
                    End If
                    MyVar.RegData(pozprog + 0 + 18) = "Programmer-3"
                    MyVar.RegData(pozprog + 1 + 18) = RegKeyProg4.GetValue("DisplayName", 0)
                    MyVar.RegData(pozprog + 2 + 18) = RegKeyProg4.GetValue("Filename", 0)
                    MyVar.RegData(pozprog + 3 + 18) = RegKeyProg4.GetValue("Hook", 0)
                    MyVar.RegData(pozprog + 4 + 18) = RegKeyProg4.GetValue("Path", 0)
                    MyVar.RegData(pozprog + 5 + 18) = RegKeyProg4.GetValue("Params", 0)
                End If
                If maxprog > 4 Then
                    If RegKeyProg5 Is Nothing Then
                        ReadRegProton = False
                        Exit Function
                    End If
                    MyVar.RegData(pozprog + 0 + 24) = "Programmer-4"
                    MyVar.RegData(pozprog + 1 + 24) = RegKeyProg5.GetValue("DisplayName", 0)
                    MyVar.RegData(pozprog + 2 + 24) = RegKeyProg5.GetValue("Filename", 0)
                    MyVar.RegData(pozprog + 3 + 24) = RegKeyProg5.GetValue("Hook", 0)
                    MyVar.RegData(pozprog + 4 + 24) = RegKeyProg5.GetValue("Path", 0)
                    MyVar.RegData(pozprog + 5 + 24) = RegKeyProg5.GetValue("Params", 0)
                End If
                If maxprog > 5 Then
                    If RegKeyProg6 Is Nothing Then
                        ReadRegProton = False
                        Exit Function
                    End If
                    MyVar.RegData(pozprog + 0 + 30) = "Programmer-5"
                    MyVar.RegData(pozprog + 1 + 30) = RegKeyProg6.GetValue("DisplayName", 0)
                    MyVar.RegData(pozprog + 2 + 30) = RegKeyProg6.GetValue("Filename", 0)
                    MyVar.RegData(pozprog + 3 + 30) = RegKeyProg6.GetValue("Hook", 0)
                    MyVar.RegData(pozprog + 4 + 30) = RegKeyProg6.GetValue("Path", 0)
                    MyVar.RegData(pozprog + 5 + 30) = RegKeyProg6.GetValue("Params", 0)
                End If
                ' End goes right after the last programmer. With a count of 2 it lands at 80 + 12
                ' = 92; MaxWrite is also 92, so WriteFileProton writes 93 lines.
                MyVar.RegData(pozprog + (6 * (maxprog))) = "End"
                MyVar.MaxWrite = pozprog + (6 * (maxprog))
            Else
                ' With a count of 0, only the count is kept and End sits at 76. PerevirkaProton
                ' recognises this case by setting pozprog to 76.
                MyVar.RegData(pozsection + 2) = "End"
                MyVar.MaxWrite = pozsection + 2
            End If
        Else
            'Dont write programmer
            MyVar.RegData(pozsection) = "End"
            MyVar.MaxWrite = pozsection
        End If
        ' True is returned only after every needed key was found and MaxWrite points at the End
        ' entry.
        ReadRegProton = True
    End Function

    ''' <summary>
    ''' Checks that the lines loaded into MyVar.RegData have the layout ReadRegProton produces,
    ''' before WriteRegProton uses them. It compares the header and the section names at fixed
    ''' indices, then, for a programmer list, checks that End lies exactly six entries per
    ''' programmer after the start of the list. On success it returns True and sets
    ''' MyVar.ReadProgammers; on any mismatch it shows an error box and returns False.
    ''' </summary>
    Function PerevirkaProton() As Boolean
        Dim maxprog As Byte 'size of prog
        Dim pozprog As Byte
        ' The result starts as True, and only the BadFile path changes it.
        PerevirkaProton = True
        'Perevirka na pervuu stroky
        If MyVar.RegData(0) <> Chr(34) & "ProtonIDE" & Chr(34) & " Setting File" Then
            GoTo BadFile
        End If

        ' Markers are compared at exact indices. A file with one Highlighter or Options value
        ' added or missing shifts every later marker and fails here.
        If MyVar.RegData(1) <> "Highlighter" Then
            GoTo BadFile
        End If
        If MyVar.RegData(42) <> "Options" Then
            GoTo BadFile
        End If
        If MyVar.RegData(68) <> "CodeEx" Then
            GoTo BadFile
        End If
        If MyVar.RegData(72) <> "Compiler" Then
            GoTo BadFile
        End If


        ' Index 74 decides the file's shape: a programmer list, no list ("End"), or an invalid
        ' file.
        Select Case MyVar.RegData(74)
            Case "AvailableProgrammer"
                ' A non-numeric count, or one too large for the file, raises an exception that
                ' goes to BadFile.
                On Error GoTo BadFile
                maxprog = MyVar.RegData(75)
                ' 80 is where the programmer blocks start, so End is expected at 80 + 6 × count.
                pozprog = 80
                ' A backup with a count of 0 has its End line right after the count, at 76.
                If maxprog = 0 And MyVar.RegData(76) = "End" Then pozprog = 76

                ' In the list layout, index 76 must hold the CurrentProgrammer marker. A count of
                ' 0 whose index 76 is not End also takes this path and then needs End at 80.
                If pozprog = 80 And MyVar.RegData(76) <> "CurrentProgrammer" Then
                    GoTo BadFile
                End If
                ' For example, a count of 3 needs End at 80 + 18 = 98, and a count of 0 saved by
                ' ReadRegProton needs End at 76 + 0 = 76.
                If MyVar.RegData(pozprog + (6 * maxprog)) <> "End" Then 'proverka kolichestva
                    GoTo BadFile
                End If

                ' This tells WriteRegProton to restore the programmer keys as well.
                MyVar.ReadProgammers = True
                'vernuv ok
            Case "End"
                ' With End at index 74 the file has no programmer section, and WriteRegProton
                ' leaves those keys unchanged.
                MyVar.ReadProgammers = False
                'No programmer list, vernuli net prgrammerov
            Case Else
                'vernuli oppachku
                GoTo BadFile
        End Select

        ' Exit Function keeps the success path from running into BadFile.
        Exit Function
BadFile:        ' set error condition.
        ' BadFile is reached by GoTo from a failed marker check or, through On Error, from a
        ' failed count conversion.
        MessageBox.Show("Not Correct File Format", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        PerevirkaProton = False
    End Function

    ''' <summary>
    ''' Lets the user pick a settings file and loads its lines into MyVar.RegData, from index 0 up
    ''' to and including a line equal to "End". It returns True once End is read and False when
    ''' reading throws. It also returns False when the dialog is cancelled, since the result is then
    ''' never set. Lines after End are ignored, and checking the contents is left to
    ''' PerevirkaProton.
    ''' </summary>
    Function ReadFileProton() As Boolean
        Dim openFileDialog1 As New OpenFileDialog()
        ' pozycia is a Byte, so the stored indices run from 0 to 255.
        Dim pozycia As Byte

        ' The dialog starts in the program's folder, the same folder where WriteFileProton
        ' proposes to save.
        openFileDialog1.InitialDirectory = Application.StartupPath
        openFileDialog1.Filter = "Setting Files (*.stp)|*.stp|All Files (*.*)|*.*"
        openFileDialog1.RestoreDirectory = False 'Ne vosstanovit direktory dvuhitsia kazhdiy raz pri zapuske
        openFileDialog1.Multiselect = False 'True- mnogo false-odin
        openFileDialog1.CheckFileExists = True  'Proverka na sushestvovanie faila
        openFileDialog1.Title = "Open File"

        ' Cancelling skips the read and leaves MyVar.RegData as it was.
        If (openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            Try
                Using sr As New System.IO.StreamReader(openFileDialog1.FileName)

                    pozycia = 0
                    Do
                        ' ReadLine returns Nothing at end of file, so a file with no "End" line never
                        ' meets the exit test. The loop then leaves only by an exception, which the
                        ' Catch turns into False; Using closes the file first.
                        MyVar.RegData(pozycia) = sr.ReadLine()
                        pozycia = pozycia + 1
                    Loop Until MyVar.RegData((pozycia - 1)) = "End" 'fail starogo formata
                    ReadFileProton = True
                End Using
            Catch Ex As Exception
                ' The message shows the exception text. The False result tells the caller not to
                ' go on to PerevirkaProton's check.
                MessageBox.Show("Cannot read file from disk. Original error: " & Ex.Message)
                ReadFileProton = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Asks for a target file through the main form's save dialog and writes MyVar.RegData from 0
    ''' to MyVar.MaxWrite, one entry per line. ReadRegProton sets MaxWrite to the index of its End
    ''' entry, so End is the last line written. The range is inclusive, so a MaxWrite of 92 gives 93
    ''' lines. If ReadRegProton returned False, MaxWrite is 0 and only the header line is written.
    ''' </summary>
    Sub WriteFileProton()
        ' Code that writes the file.
        ' Set default file format (the selected below unless specified extension would be saved to this format)
        With FormMain.SaveFileDialog1
            .InitialDirectory = Application.StartupPath
            .Filter = "Setting Files|*.stp"
            ' The suggested name embeds the current date in year_month_day order, so saved files
            ' sort by date.
            .FileName = "ProtonSetting_" & Format(Now(), "yyyy_MM_dd") & ".stp"
            .Title = "Save As"
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' This StreamWriter constructor overwrites an existing file of that name instead
                ' of appending to it.
                Dim SciStream As New System.IO.StreamWriter(.FileName)
                Dim i As Byte
                ' The loop bound is inclusive, so the entry at MaxWrite, normally "End", is
                ' written too.
                For i = 0 To MyVar.MaxWrite
                    SciStream.WriteLine(MyVar.RegData(i))
                Next i
                SciStream.Flush()
                SciStream.Close()
            End If
        End With
    End Sub

End Module
