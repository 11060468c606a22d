' Backs up and restores the SwordfishIDE settings kept under HKEY_CURRENT_USER by way of a plain
' text file with one value per line. All the methods share the module-level RegData array, and
' each slot has a fixed meaning: section header strings sit at 0, 1, 29, 58, 75 and 80, each
' followed by that section's values, and the data ends in an "End" line whose slot depends on the
' programmer count. WriteFileSword writes only what ReadRegSwortfish left in RegData and MaxWrite.
' WriteRegSwordfish reads what ReadFileSword loaded, and it relies on the ReadProgammers flag that
' PerevirkaSword sets. Numbers travel as text and are parsed again with Val on the way back.
Imports System.IO
Imports Microsoft.Win32

Module SetSwordfish
    ''' <summary>
    ''' Copies RegData back into the registry using the same slot indices ReadRegSwortfish fills.
    ''' Each key is opened for writing and created only when missing, so values not named here keep
    ''' whatever they held before. It takes the layout and the count at slot 81 as given, so RegData
    ''' should already have passed PerevirkaSword, which also sets the ReadProgammers flag used
    ''' below.
    ''' </summary>
    Public Sub WriteRegSwordfish()
        Dim RegKey, RegKeyOptions, RegKeyHighlighter, RegKeyCodeEx, RegKeyCompiler, RegKeyAvaliableProgrammer As RegistryKey
        Dim RegKeyProgammer0, RegKeyProgammer1, RegKeyProgammer2 As RegistryKey 'up to 5
        Dim RegKeyProgammer3, RegKeyProgammer4, RegKeyProgammer5 As RegistryKey
        Dim RegKeyCurrentProgrammer As RegistryKey
        ' Byte is wide enough for every slot used here: with six programmers the highest slot is
        ' 87 + 4 + 30 = 121.
        Dim NumOfProgrammers, MaxPosWrite, PosWrite As Byte

        ' OpenSubKey returns Nothing for a key that does not exist, and each section below checks
        ' for that before writing.
        RegKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE", True)
        ' Registry key names are case-insensitive, so the "SOFTWARE" and "Software" spellings
        ' reach the same key.
        RegKeyOptions = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\Options", True)
        RegKeyHighlighter = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\Options\\Highlighter", True)
        RegKeyCodeEx = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\CodeEx", True)
        RegKeyCompiler = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\Compiler", True)
        RegKeyAvaliableProgrammer = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer", True)
        RegKeyProgammer0 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\0", True)
        RegKeyProgammer1 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\1", True)
        RegKeyProgammer2 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\2", True)
        RegKeyProgammer3 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\3", True)
        RegKeyProgammer4 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\4", True)
        RegKeyProgammer5 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\5", True)
        RegKeyCurrentProgrammer = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\CurrentProgrammer", True)

        ' The root key only has to exist; no values are written to it directly, and it is closed
        ' at the end.
        If RegKey Is Nothing Then
            RegKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE")
        End If

        ' CreateSubKey also creates any missing parent keys, so this call can create Options
        ' before the Options check below. The later CreateSubKey then just opens the existing key.
        If RegKeyHighlighter Is Nothing Then
            RegKeyHighlighter = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\Options\\Highlighter")
        End If

        ' Slots 2 to 28 follow the Highlighter header at slot 1. Size and colour slots go through
        ' Val and are stored as DWORD, while font name and style slots are stored as text
        ' unchanged. Val reads the leading number of a string and gives 0 for text that does not
        ' start with one.
        With RegKeyHighlighter
            .SetValue("FontSize", Val(RegData(2)), RegistryValueKind.DWord)
            .SetValue("FontName", RegData(3), RegistryValueKind.String)
            .SetValue("CommentColor", Val(RegData(4)), RegistryValueKind.DWord)
            .SetValue("CommentColorBk", Val(RegData(5)), RegistryValueKind.DWord)
            .SetValue("CommentStyle", RegData(6), RegistryValueKind.String)
            .SetValue("IdentifierColor", Val(RegData(7)), RegistryValueKind.DWord)
            .SetValue("IdentifierColorBk", Val(RegData(8)), RegistryValueKind.DWord)
            .SetValue("IdentifierStyle", RegData(9), RegistryValueKind.String)
            .SetValue("KeywordPreColor", Val(RegData(10)), RegistryValueKind.DWord)
            .SetValue("KeywordPreColorBk", Val(RegData(11)), RegistryValueKind.DWord)
            .SetValue("KeywordPreStyle", RegData(12), RegistryValueKind.String)
            .SetValue("KeywordCompilerColor", Val(RegData(13)), RegistryValueKind.DWord)
            .SetValue("KeywordCompilerColorBk", Val(RegData(14)), RegistryValueKind.DWord)
            .SetValue("KeywordCompilerStyle", RegData(15), RegistryValueKind.String)
            .SetValue("KeywordUserColor", Val(RegData(16)), RegistryValueKind.DWord)
            .SetValue("KeywordUserColorBk", Val(RegData(17)), RegistryValueKind.DWord)
            .SetValue("KeywordUserStyle", RegData(18), RegistryValueKind.String)
            .SetValue("NumberColor", Val(RegData(19)), RegistryValueKind.DWord)
            .SetValue("NumberColorBk", Val(RegData(20)), RegistryValueKind.DWord)
            .SetValue("NumberStyle", RegData(21), RegistryValueKind.String)
            .SetValue("StringColor", Val(RegData(22)), RegistryValueKind.DWord)
            .SetValue("StringColorBk", Val(RegData(23)), RegistryValueKind.DWord)
            .SetValue("StringStyle", RegData(24), RegistryValueKind.String)
            .SetValue("SymbolColor", Val(RegData(25)), RegistryValueKind.DWord)
            .SetValue("SymbolColorBk", Val(RegData(26)), RegistryValueKind.DWord)
            .SetValue("SymbolStyle", RegData(27), RegistryValueKind.String)
            .SetValue("WinColor", Val(RegData(28)), RegistryValueKind.DWord)
        End With

        If RegKeyOptions Is Nothing Then
            RegKeyOptions = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\Options")
        End If

        With RegKeyOptions
            .SetValue("AutoError", Val(RegData(30)), RegistryValueKind.DWord)
            .SetValue("OpenLastFile", Val(RegData(31)), RegistryValueKind.DWord)
            .SetValue("ClearUndo", Val(RegData(32)), RegistryValueKind.DWord)
            .SetValue("HeaderAuto", Val(RegData(33)), RegistryValueKind.DWord)
            .SetValue("Author", RegData(34), RegistryValueKind.String)
            .SetValue("Copyright", RegData(35), RegistryValueKind.String)
            .SetValue("ShowLineNumbers", Val(RegData(36)), RegistryValueKind.DWord)
            .SetValue("ShowParamHint", Val(RegData(37)), RegistryValueKind.DWord)
            .SetValue("ShowRightGutter", Val(RegData(38)), RegistryValueKind.DWord)
            .SetValue("RightGutterWidth", Val(RegData(39)), RegistryValueKind.DWord)
            .SetValue("SmartTab", Val(RegData(40)), RegistryValueKind.DWord)
            .SetValue("SpaceToTab", Val(RegData(41)), RegistryValueKind.DWord)
            .SetValue("TabWidth", Val(RegData(42)), RegistryValueKind.DWord)
            .SetValue("AutoIndent", Val(RegData(43)), RegistryValueKind.DWord)
            .SetValue("FullTitleFilename", Val(RegData(44)), RegistryValueKind.DWord)
            .SetValue("FileChangePrompt", Val(RegData(45)), RegistryValueKind.DWord)
            .SetValue("AutoSelect", Val(RegData(46)), RegistryValueKind.DWord)
            .SetValue("FullSummary", Val(RegData(47)), RegistryValueKind.DWord)
            .SetValue("DefaultSourceEnabled", Val(RegData(48)), RegistryValueKind.DWord)
            .SetValue("LargeIcons", Val(RegData(49)), RegistryValueKind.DWord)
            .SetValue("GrayIcons", Val(RegData(50)), RegistryValueKind.DWord)
            .SetValue("ToolbarCaptions", Val(RegData(51)), RegistryValueKind.DWord)
            .SetValue("CommitFormat", Val(RegData(52)), RegistryValueKind.DWord)
            .SetValue("UserPermission", Val(RegData(53)), RegistryValueKind.DWord)
            .SetValue("ToolbarIsLocked", Val(RegData(54)), RegistryValueKind.DWord)
            .SetValue("SymbolFormat", Val(RegData(55)), RegistryValueKind.DWord)
            .SetValue("SymbolAutoChange", Val(RegData(56)), RegistryValueKind.DWord)
            .SetValue("DefaultSourceFolder", RegData(57), RegistryValueKind.String)
        End With

        ' Slots 59 to 74 follow the CodeEx header at 58, and all of them are numeric.
        If RegKeyCodeEx Is Nothing Then
            RegKeyCodeEx = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\CodeEx")
        End If

        With RegKeyCodeEx
            .SetValue("Width", Val(RegData(59)), RegistryValueKind.DWord)
            .SetValue("Visible", Val(RegData(60)), RegistryValueKind.DWord)
            .SetValue("ExploreIncludes", Val(RegData(61)), RegistryValueKind.DWord)
            .SetValue("SortNodes", Val(RegData(62)), RegistryValueKind.DWord)
            .SetValue("SortNodesPublic", Val(RegData(63)), RegistryValueKind.DWord)
            .SetValue("FullDeclarationSyntax", Val(RegData(64)), RegistryValueKind.DWord)
            .SetValue("HighlightPrivate", Val(RegData(65)), RegistryValueKind.DWord)
            .SetValue("AutoExpInclude", Val(RegData(66)), RegistryValueKind.DWord)
            .SetValue("AutoExpConst", Val(RegData(67)), RegistryValueKind.DWord)
            .SetValue("AutoExpType", Val(RegData(68)), RegistryValueKind.DWord)
            .SetValue("AutoExpStruct", Val(RegData(69)), RegistryValueKind.DWord)
            .SetValue("AutoExpVar", Val(RegData(70)), RegistryValueKind.DWord)
            .SetValue("AutoExpSub", Val(RegData(71)), RegistryValueKind.DWord)
            .SetValue("AutoExpFunc", Val(RegData(72)), RegistryValueKind.DWord)
            .SetValue("AutoExpInt", Val(RegData(73)), RegistryValueKind.DWord)
            .SetValue("AutoExpMac", Val(RegData(74)), RegistryValueKind.DWord)
        End With

        ' Slots 76 to 79 follow the Compiler header at 75, and all of them are numeric.
        If RegKeyCompiler Is Nothing Then
            RegKeyCompiler = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\Compiler")
        End If

        With RegKeyCompiler
            .SetValue("GenerateSCL", Val(RegData(76)), RegistryValueKind.DWord)
            .SetValue("DeleteLST", Val(RegData(77)), RegistryValueKind.DWord)
            .SetValue("GenerateCOFF", Val(RegData(78)), RegistryValueKind.DWord)
            .SetValue("DeleteASM", Val(RegData(79)), RegistryValueKind.DWord)
        End With

        ' PerevirkaSword sets ReadProgammers only when slot 80 holds the AvailableProgrammer
        ' header. When it is False, the data ended at slot 80 and the programmer keys are left as
        ' they are.
        If ReadProgammers = True Then
            NumOfProgrammers = Val(RegData(81))
            ' PosWrite points at the count in slot 81, so PosWrite + 2 to + 4 are the
            ' CurrentProgrammer values at 83 to 85 (82 holds that section's header). MaxPosWrite =
            ' 87 is the first value after the Programmer-0 header at 86, and each later programmer
            ' sits 6 slots further on. For example, Programmer-2's DisplayName is at 87 + 12 = 99.
            PosWrite = 81
            MaxPosWrite = PosWrite + 6

            If RegKeyAvaliableProgrammer Is Nothing Then
                RegKeyAvaliableProgrammer = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer")
            End If

            ' The count is written even when it is 0, and in that case nothing after it is
            ' written.
            RegKeyAvaliableProgrammer.SetValue("Count", Val(RegData(PosWrite)), RegistryValueKind.DWord)

            ' Programmer k is written only when the count is greater than k, and keys 0 to 5 are
            ' the only programmer keys handled. Programmer subkeys beyond the count are neither
            ' written nor removed.
            If NumOfProgrammers > 0 Then
                If RegKeyCurrentProgrammer Is Nothing Then
                    RegKeyCurrentProgrammer = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\CurrentProgrammer")
                End If

                RegKeyCurrentProgrammer.SetValue("DisplayName", RegData(PosWrite + 2), RegistryValueKind.String)
                RegKeyCurrentProgrammer.SetValue("PluginRedirect", Val(RegData(PosWrite + 3)), RegistryValueKind.DWord)
                RegKeyCurrentProgrammer.SetValue("PluginRedirectName", RegData(PosWrite + 4), RegistryValueKind.String)

                If RegKeyProgammer0 Is Nothing Then
                    RegKeyProgammer0 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\0")
                End If

                ' Each programmer takes six slots: its header, then DisplayName, Filename, Hook,
                ' Path and Params. All five values are stored as text.
                RegKeyProgammer0.SetValue("DisplayName", RegData(MaxPosWrite + 0), RegistryValueKind.String)
                RegKeyProgammer0.SetValue("Filename", RegData(MaxPosWrite + 1), RegistryValueKind.String)
                RegKeyProgammer0.SetValue("Hook", RegData(MaxPosWrite + 2), RegistryValueKind.String)
                RegKeyProgammer0.SetValue("Path", RegData(MaxPosWrite + 3), RegistryValueKind.String)
                RegKeyProgammer0.SetValue("Params", RegData(MaxPosWrite + 4), RegistryValueKind.String)

                If NumOfProgrammers > 1 Then
                    If RegKeyProgammer1 Is Nothing Then
                        RegKeyProgammer1 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\1")
                    End If

                    RegKeyProgammer1.SetValue("DisplayName", RegData(MaxPosWrite + 0 + 6), RegistryValueKind.String)
                    RegKeyProgammer1.SetValue("Filename", RegData(MaxPosWrite + 1 + 6), RegistryValueKind.String)
                    RegKeyProgammer1.SetValue("Hook", RegData(MaxPosWrite + 2 + 6), RegistryValueKind.String)
                    RegKeyProgammer1.SetValue("Path", RegData(MaxPosWrite + 3 + 6), RegistryValueKind.String)
                    RegKeyProgammer1.SetValue("Params", RegData(MaxPosWrite + 4 + 6), RegistryValueKind.String)
                End If

                If NumOfProgrammers > 2 Then
                    If RegKeyProgammer2 Is Nothing Then
                        RegKeyProgammer2 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\2")
                    End If

                    RegKeyProgammer2.SetValue("DisplayName", RegData(MaxPosWrite + 0 + 12), RegistryValueKind.String)
                    RegKeyProgammer2.SetValue("Filename", RegData(MaxPosWrite + 1 + 12), RegistryValueKind.String)
                    RegKeyProgammer2.SetValue("Hook", RegData(MaxPosWrite + 2 + 12), RegistryValueKind.String)
                    RegKeyProgammer2.SetValue("Path", RegData(MaxPosWrite + 3 + 12), RegistryValueKind.String)
                    RegKeyProgammer2.SetValue("Params", RegData(MaxPosWrite + 4 + 12), RegistryValueKind.String)
                End If

                If NumOfProgrammers > 3 Then
                    If RegKeyProgammer3 Is Nothing Then
                        RegKeyProgammer3 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\3")
                    End If

                    RegKeyProgammer3.SetValue("DisplayName", RegData(MaxPosWrite + 0 + 18), RegistryValueKind.String)
                    RegKeyProgammer3.SetValue("Filename", RegData(MaxPosWrite + 1 + 18), RegistryValueKind.String)
                    RegKeyProgammer3.SetValue("Hook", RegData(MaxPosWrite + 2 + 18), RegistryValueKind.String)
                    RegKeyProgammer3.SetValue("Path", RegData(MaxPosWrite + 3 + 18), RegistryValueKind.String)
                    RegKeyProgammer3.SetValue("Params", RegData(MaxPosWrite + 4 + 18), RegistryValueKind.String)
                End If

                If NumOfProgrammers > 4 Then
                    If RegKeyProgammer4 Is Nothing Then
                        RegKeyProgammer4 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\4")
                    End If

                    RegKeyProgammer4.SetValue("DisplayName", RegData(MaxPosWrite + 0 + 24), RegistryValueKind.String)
                    RegKeyProgammer4.SetValue("Filename", RegData(MaxPosWrite + 1 + 24), RegistryValueKind.String)
                    RegKeyProgammer4.SetValue("Hook", RegData(MaxPosWrite + 2 + 24), RegistryValueKind.String)
                    RegKeyProgammer4.SetValue("Path", RegData(MaxPosWrite + 3 + 24), RegistryValueKind.String)
                    RegKeyProgammer4.SetValue("Params", RegData(MaxPosWrite + 4 + 24), RegistryValueKind.String)
                End If

                If NumOfProgrammers > 5 Then
                    If RegKeyProgammer5 Is Nothing Then
                        RegKeyProgammer5 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\5")
                    End If

                    RegKeyProgammer5.SetValue("DisplayName", RegData(MaxPosWrite + 0 + 30), RegistryValueKind.String)
                    RegKeyProgammer5.SetValue("Filename", RegData(MaxPosWrite + 1 + 30), RegistryValueKind.String)
                    RegKeyProgammer5.SetValue("Hook", RegData(MaxPosWrite + 2 + 30), RegistryValueKind.String)
                    RegKeyProgammer5.SetValue("Path", RegData(MaxPosWrite + 3 + 30), RegistryValueKind.String)
                    RegKeyProgammer5.SetValue("Params", RegData(MaxPosWrite + 4 + 30), RegistryValueKind.String)
                End If

            End If
        End If

        ' RegKey cannot be Nothing here because it was created above when missing. The other keys
        ' can still be Nothing when their section was skipped, for example programmer keys beyond
        ' the count, which is why the loop checks each one.
        RegKey.Close()
        For Each key As RegistryKey In {RegKeyOptions, RegKeyHighlighter, RegKeyCodeEx, RegKeyCompiler, RegKeyAvaliableProgrammer, RegKeyProgammer0, RegKeyProgammer1, RegKeyProgammer2, RegKeyProgammer3, RegKeyProgammer4, RegKeyProgammer5, RegKeyCurrentProgrammer}
            If key IsNot Nothing Then key.Close()
        Next
    End Sub

    ''' <summary>
    ''' Fills RegData from the registry in the slot layout that PerevirkaSword and WriteRegSwordfish
    ''' expect, and sets MaxWrite to the slot of the closing "End" so WriteFileSword knows how many
    ''' lines to write. It returns False as soon as a required key is missing, leaving RegData only
    ''' partly filled, and returns True once "End" is placed.
    ''' </summary>
    Public Function ReadRegSwortfish() As Boolean
        Dim RegKeyOptions, RegKeyHighlighter, RegKeyCodeEx, RegKeyCompiler, RegKeyAvaliableProgrammer As RegistryKey
        Dim RegKeyProgammer0, RegKeyProgammer1, RegKeyProgammer2 As RegistryKey 'up to 5
        Dim RegKeyProgammer3, RegKeyProgammer4, RegKeyProgammer5 As RegistryKey
        Dim RegKeyCurrentProgrammer As RegistryKey
        Dim NumOfProgrammers, MaxPosRead, PosRead As Byte

        ' A key that does not exist comes back as Nothing and produces a False result when its
        ' section is reached.
        RegKeyOptions = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\Options", True)
        RegKeyHighlighter = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\Options\\Highlighter", True)
        RegKeyCodeEx = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\CodeEx", True)
        RegKeyCompiler = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\Compiler", True)
        RegKeyAvaliableProgrammer = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer", True)
        RegKeyProgammer0 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\0", True)
        RegKeyProgammer1 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\1", True)
        RegKeyProgammer2 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\2", True)
        RegKeyProgammer3 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\3", True)
        RegKeyProgammer4 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\4", True)
        RegKeyProgammer5 = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\AvailableProgrammer\\5", True)
        RegKeyCurrentProgrammer = Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\SwordfishIDE\\CurrentProgrammer", True)

        ' The title line and MaxWrite are set before any key is checked. After an early False
        ' result MaxWrite is therefore 0, and WriteFileSword would write just this one line.
        RegData(0) = """SwordfishIDE"" Setting File"
        MaxWrite = 0

        If RegKeyHighlighter Is Nothing Then
            Return False
        End If

        ' GetValue with a default of 0 yields 0 for a missing value, so a missing setting reaches
        ' the file as the text "0". DWORD values are turned into text through Format, and string
        ' values are assigned directly.
        With RegKeyHighlighter
            RegData(1) = "Highlighter"
            RegData(2) = Format(.GetValue("FontSize", 0), "")
            RegData(3) = .GetValue("FontName", 0)
            RegData(4) = Format(.GetValue("CommentColor", 0), "")
            RegData(5) = Format(.GetValue("CommentColorBk", 0), "")
            RegData(6) = .GetValue("CommentStyle", 0)
            RegData(7) = Format(.GetValue("IdentifierColor", 0), "")
            RegData(8) = Format(.GetValue("IdentifierColorBk", 0), "")
            RegData(9) = .GetValue("IdentifierStyle", 0)
            RegData(10) = Format(.GetValue("KeywordPreColor", 0), "")
            RegData(11) = Format(.GetValue("KeywordPreColorBk", 0), "")
            RegData(12) = .GetValue("KeywordPreStyle", 0)
            RegData(13) = Format(.GetValue("KeywordCompilerColor", 0), "")
            RegData(14) = Format(.GetValue("KeywordCompilerColorBk", 0), "")
            RegData(15) = .GetValue("KeywordCompilerStyle", 0)
            RegData(16) = Format(.GetValue("KeywordUserColor", 0), "")
            RegData(17) = Format(.GetValue("KeywordUserColorBk", 0), "")
            RegData(18) = .GetValue("KeywordUserStyle", 0)
            RegData(19) = Format(.GetValue("NumberColor", 0), "")
            RegData(20) = Format(.GetValue("NumberColorBk", 0), "")
            RegData(21) = .GetValue("NumberStyle", 0)
            RegData(22) = Format(.GetValue("StringColor", 0), "")
            RegData(23) = Format(.GetValue("StringColorBk", 0), "")
            RegData(24) = .GetValue("StringStyle", 0)
            RegData(25) = Format(.GetValue("SymbolColor", 0), "")
            RegData(26) = Format(.GetValue("SymbolColorBk", 0), "")
            RegData(27) = .GetValue("SymbolStyle", 0)
            RegData(28) = Format(.GetValue("WinColor", 0), "")
        End With

        If RegKeyOptions Is Nothing Then
            Return False
        End If

        With RegKeyOptions
            RegData(29) = "Options"
            RegData(30) = Format(.GetValue("AutoError", 0), "")
            RegData(31) = Format(.GetValue("OpenLastFile", 0), "")
            RegData(32) = Format(.GetValue("ClearUndo", 0), "")
            RegData(33) = Format(.GetValue("HeaderAuto", 0), "")
            RegData(34) = .GetValue("Author", 0)
            RegData(35) = .GetValue("Copyright", 0)
            RegData(36) = Format(.GetValue("ShowLineNumbers", 0), "")
            RegData(37) = Format(.GetValue("ShowParamHint", 0), "")
            RegData(38) = Format(.GetValue("ShowRightGutter", 0), "")
            RegData(39) = Format(.GetValue("RightGutterWidth", 0), "")
            RegData(40) = Format(.GetValue("SmartTab", 0), "")
            RegData(41) = Format(.GetValue("SpaceToTab", 0), "")
            RegData(42) = Format(.GetValue("TabWidth", 0), "")
            RegData(43) = Format(.GetValue("AutoIndent", 0), "")
            RegData(44) = Format(.GetValue("FullTitleFilename", 0), "")
            RegData(45) = Format(.GetValue("FileChangePrompt", 0), "")
            RegData(46) = Format(.GetValue("AutoSelect", 0), "")
            RegData(47) = Format(.GetValue("FullSummary", 0), "")
            RegData(48) = Format(.GetValue("DefaultSourceEnabled", 0), "")
            RegData(49) = Format(.GetValue("LargeIcons", 0), "")
            RegData(50) = Format(.GetValue("GrayIcons", 0), "")
            RegData(51) = Format(.GetValue("ToolbarCaptions", 0), "")
            RegData(52) = Format(.GetValue("CommitFormat", 0), "")
            RegData(53) = Format(.GetValue("UserPermission", 0), "")
            RegData(54) = Format(.GetValue("ToolbarIsLocked", 0), "")
            RegData(55) = Format(.GetValue("SymbolFormat", 0), "")
            RegData(56) = Format(.GetValue("SymbolAutoChange", 0), "")
            RegData(57) = .GetValue("DefaultSourceFolder", 0)
        End With

        If RegKeyCodeEx Is Nothing Then
            Return False
        End If

        With RegKeyCodeEx
            RegData(58) = "CodeEx"
            RegData(59) = Format(.GetValue("Width", 0), "")
            RegData(60) = Format(.GetValue("Visible", 0), "")
            RegData(61) = Format(.GetValue("ExploreIncludes", 0), "")
            RegData(62) = Format(.GetValue("SortNodes", 0), "")
            RegData(63) = Format(.GetValue("SortNodesPublic", 0), "")
            RegData(64) = Format(.GetValue("FullDeclarationSyntax", 0), "")
            RegData(65) = Format(.GetValue("HighlightPrivate", 0), "")
            RegData(66) = Format(.GetValue("AutoExpInclude", 0), "")
            RegData(67) = Format(.GetValue("AutoExpConst", 0), "")
            RegData(68) = Format(.GetValue("AutoExpType", 0), "")
            RegData(69) = Format(.GetValue("AutoExpStruct", 0), "")
            RegData(70) = Format(.GetValue("AutoExpVar", 0), "")
            RegData(71) = Format(.GetValue("AutoExpSub", 0), "")
            RegData(72) = Format(.GetValue("AutoExpFunc", 0), "")
            RegData(73) = Format(.GetValue("AutoExpInt", 0), "")
            RegData(74) = Format(.GetValue("AutoExpMac", 0), "")
        End With

        If RegKeyCompiler Is Nothing Then
            Return False
        End If

        With RegKeyCompiler
            RegData(75) = "Compiler"
            RegData(76) = Format(.GetValue("GenerateSCL", 0), "")
            RegData(77) = Format(.GetValue("DeleteLST", 0), "")
            RegData(78) = Format(.GetValue("GenerateCOFF", 0), "")
            RegData(79) = Format(.GetValue("DeleteASM", 0), "")
        End With

        ' Slot 80 holds either the AvailableProgrammer header or, when programmers are not saved,
        ' the closing "End".
        PosRead = 80
        ' When SaveProgammers is False, the programmer keys are not needed at all and the data
        ' stops at slot 80.
        If SaveProgammers = True Then
            If RegKeyAvaliableProgrammer Is Nothing Then
                Return False
            End If

            RegData(PosRead) = "AvailableProgrammer"
            RegData(PosRead + 1) = Format(RegKeyAvaliableProgrammer.GetValue("Count", 0), "")
            ' The count text is converted to Byte here. It decides how many Programmer-k blocks
            ' are read and where "End" goes.
            NumOfProgrammers = RegData(PosRead + 1)
            ' Programmer blocks start at 86, after the header at 80, the count at 81 and the four
            ' CurrentProgrammer slots 82 to 85.
            MaxPosRead = PosRead + 6 'skip the Main section ++

            If NumOfProgrammers > 0 Then
                If RegKeyCurrentProgrammer Is Nothing Then
                    Return False
                End If

                RegData(PosRead + 2) = "CurrentProgrammer"
                ' DisplayName and PluginRedirectName are kept as text, while PluginRedirect is a
                ' DWORD formatted to text.
                RegData(PosRead + 3) = RegKeyCurrentProgrammer.GetValue("DisplayName", 0)
                RegData(PosRead + 4) = Format(RegKeyCurrentProgrammer.GetValue("PluginRedirect", 0), "")
                RegData(PosRead + 5) = RegKeyCurrentProgrammer.GetValue("PluginRedirectName", 0)

                If RegKeyProgammer0 Is Nothing Then
                    Return False
                End If

                ' The header "Programmer-k" fills the first of the block's six slots, and the five
                ' values follow in the order WriteRegSwordfish reads them back.
                RegData(MaxPosRead + 0) = "Programmer-0"
                RegData(MaxPosRead + 1) = RegKeyProgammer0.GetValue("DisplayName", 0)
                RegData(MaxPosRead + 2) = RegKeyProgammer0.GetValue("Filename", 0)
                RegData(MaxPosRead + 3) = RegKeyProgammer0.GetValue("Hook", 0)
                RegData(MaxPosRead + 4) = RegKeyProgammer0.GetValue("Path", 0)
                RegData(MaxPosRead + 5) = RegKeyProgammer0.GetValue("Params", 0)

                If NumOfProgrammers > 1 Then
                    ' Every programmer key up to the count has to exist; a missing one makes the
                    ' whole read return False.
                    If RegKeyProgammer1 Is Nothing Then
                        Return False
                    End If

                    RegData(MaxPosRead + 0 + 6) = "Programmer-1"
                    RegData(MaxPosRead + 1 + 6) = RegKeyProgammer1.GetValue("DisplayName", 0)
                    RegData(MaxPosRead + 2 + 6) = RegKeyProgammer1.GetValue("Filename", 0)
                    RegData(MaxPosRead + 3 + 6) = RegKeyProgammer1.GetValue("Hook", 0)
                    RegData(MaxPosRead + 4 + 6) = RegKeyProgammer1.GetValue("Path", 0)
                    RegData(MaxPosRead + 5 + 6) = RegKeyProgammer1.GetValue("Params", 0)
                End If

                If NumOfProgrammers > 2 Then
                    If RegKeyProgammer2 Is Nothing Then
                        Return False
                    End If

                    RegData(MaxPosRead + 0 + 12) = "Programmer-2"
                    RegData(MaxPosRead + 1 + 12) = RegKeyProgammer2.GetValue("DisplayName", 0)
                    RegData(MaxPosRead + 2 + 12) = RegKeyProgammer2.GetValue("Filename", 0)
                    RegData(MaxPosRead + 3 + 12) = RegKeyProgammer2.GetValue("Hook", 0)
                    RegData(MaxPosRead + 4 + 12) = RegKeyProgammer2.GetValue("Path", 0)
                    RegData(MaxPosRead + 5 + 12) = RegKeyProgammer2.GetValue("Params", 0)
                End If

                If NumOfProgrammers > 3 Then
                    If RegKeyProgammer3 Is Nothing Then
                        Return False
                    End If

                    RegData(MaxPosRead + 0 + 18) = "Programmer-3"
                    RegData(MaxPosRead + 1 + 18) = RegKeyProgammer3.GetValue("DisplayName", 0)
                    RegData(MaxPosRead + 2 + 18) = RegKeyProgammer3.GetValue("Filename", 0)
                    RegData(MaxPosRead + 3 + 18) = RegKeyProgammer3.GetValue("Hook", 0)
                    RegData(MaxPosRead + 4 + 18) = RegKeyProgammer3.GetValue("Path", 0)
                    RegData(MaxPosRead + 5 + 18) = RegKeyProgammer3.GetValue("Params", 0)
                End If

                If NumOfProgrammers > 4 Then
                    If RegKeyProgammer4 Is Nothing Then
                        Return False
                    End If

                    RegData(MaxPosRead + 0 + 24) = "Programmer-4"
                    RegData(MaxPosRead + 1 + 24) = RegKeyProgammer4.GetValue("DisplayName", 0)
                    RegData(MaxPosRead + 2 + 24) = RegKeyProgammer4.GetValue("Filename", 0)
                    RegData(MaxPosRead + 3 + 24) = RegKeyProgammer4.GetValue("Hook", 0)
                    RegData(MaxPosRead + 4 + 24) = RegKeyProgammer4.GetValue("Path", 0)
                    RegData(MaxPosRead + 5 + 24) = RegKeyProgammer4.GetValue("Params", 0)
                End If

                If NumOfProgrammers > 5 Then
                    If RegKeyProgammer5 Is Nothing Then
                        Return False
                    End If

                    RegData(MaxPosRead + 0 + 30) = "Programmer-5"
                    RegData(MaxPosRead + 1 + 30) = RegKeyProgammer5.GetValue("DisplayName", 0)
                    RegData(MaxPosRead + 2 + 30) = RegKeyProgammer5.GetValue("Filename", 0)
                    RegData(MaxPosRead + 3 + 30) = RegKeyProgammer5.GetValue("Hook", 0)
                    RegData(MaxPosRead + 4 + 30) = RegKeyProgammer5.GetValue("Path", 0)
                    RegData(MaxPosRead + 5 + 30) = RegKeyProgammer5.GetValue("Params", 0)
                End If

                ' "End" follows the last programmer block. With 2 programmers it sits at 86 + 6 *
                ' 2 = 98, so MaxWrite becomes 98 and the file gets 99 lines.
                RegData(MaxPosRead + 6 * NumOfProgrammers) = "End"
                MaxWrite = MaxPosRead + 6 * NumOfProgrammers
            Else
                ' With a count of 0 there is no CurrentProgrammer section, so "End" sits right
                ' after the count at 82. PerevirkaSword checks for exactly this case.
                RegData(PosRead + 2) = "End"
                MaxWrite = PosRead + 2

            End If
        Else
            ' Without programmers the file has 81 lines, slots 0 to 80.
            RegData(PosRead) = "End"
            MaxWrite = PosRead
        End If


        Return True
    End Function

    ''' <summary>
    ''' Checks that RegData, as loaded by ReadFileSword, has the layout ReadRegSwortfish produces,
    ''' and sets ReadProgammers to tell WriteRegSwordfish whether a programmer block follows. It
    ''' compares the fixed header slots, the CurrentProgrammer header when programmers exist, and
    ''' the slot of "End". Any mismatch or conversion error shows one error message and returns
    ''' False.
    ''' </summary>
    Public Function PerevirkaSword() As Boolean
        Dim NumOfProgrammers, MaxPosRead As Byte

        ' The result starts as True, and only the ErrFormat path changes it.
        PerevirkaSword = True 'No Error

        If Not (RegData(0) = """SwordfishIDE"" Setting File") Then
            GoTo ErrFormat
        End If
        If Not (RegData(1) = "Highlighter") Then
            GoTo ErrFormat
        End If
        If Not (RegData(29) = "Options") Then
            GoTo ErrFormat
        End If
        If Not (RegData(58) = "CodeEx") Then
            GoTo ErrFormat
        End If
        If Not (RegData(75) = "Compiler") Then
            GoTo ErrFormat
        End If

        ' Slot 80 decides among three cases: a programmer block follows, the data ends here, or
        ' the layout is wrong.
        If RegData(80) = "AvailableProgrammer" Then
            ' CByte raises an exception for a count that is not a number from 0 to 255, and so
            ' does a count too large for the file; both go to ErrFormat.
            On Error GoTo ErrFormat
            NumOfProgrammers = CByte(RegData(81)) '0-.. CurrentProgrammer
            ' 86 is where the Programmer-0 header sits when a CurrentProgrammer section exists.
            MaxPosRead = 80 + 6 'skip the Main section ++
            ' A backup with a count of 0 has its "End" right after the count, at 82.
            If NumOfProgrammers = 0 And RegData(82) = "End" Then MaxPosRead = 82

            ' MaxPosRead is 86 whenever the count-0 shortcut above did not apply, so this requires
            ' the CurrentProgrammer header at 82. A count of 0 whose slot 82 is not "End" also
            ' comes through here.
            If MaxPosRead = 86 And Not (RegData(82) = "CurrentProgrammer") Then
                GoTo ErrFormat
            End If

            ' For a count of 3 this looks for "End" at 86 + 18 = 104. With the count-0 shortcut it
            ' looks at 82.
            If Not (RegData(MaxPosRead + 6 * NumOfProgrammers) = "End") Then
                GoTo ErrFormat
            End If

            ' The individual Programmer-k header lines are not compared; only their combined span
            ' up to "End" is.
            ReadProgammers = True

        ElseIf (RegData(80) = "End") Then
            ' Data ending at slot 80 carries no programmer block, so WriteRegSwordfish leaves the
            ' programmer keys alone.
            ReadProgammers = False
        Else
            GoTo ErrFormat
        End If

        ' Leaves with the True assigned at the start.
        Exit Function
ErrFormat:
        ' Every failed comparison, and any error raised after On Error, ends here.
        MessageBox.Show("Not Correct File Format", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        PerevirkaSword = False
    End Function

    ''' <summary>
    ''' Writes RegData slots 0 through MaxWrite as text lines to a file the user picks. The last
    ''' line written is therefore the "End" placed by ReadRegSwortfish, which is the line
    ''' ReadFileSword stops on. Cancelling the dialog writes nothing. The dialog belongs to
    ''' FormMain, so the filter, suggested name and title set here stay on that shared dialog
    ''' afterwards.
    ''' </summary>
    Public Sub WriteFileSword()
        Dim myWrite As StreamWriter
        Dim SaveFile As SaveFileDialog
        Dim PosWrite As Byte

        SaveFile = FormMain.SaveFileDialog1
        SaveFile.InitialDirectory = Application.StartupPath
        SaveFile.Filter = "Setting Files|*.stp"
        ' The suggested name carries the current date as year, month and day joined by
        ' underscores.
        SaveFile.FileName = "SwordfishSetting_" + Format(Now(), "yyyy_MM_dd") + ".stp"
        SaveFile.Title = "Save As"
        If SaveFile.ShowDialog() = DialogResult.OK Then
            myWrite = New StreamWriter(SaveFile.FileName)
            ' The bound is inclusive, so the "End" line at slot MaxWrite is written too.
            For PosWrite = 0 To MaxWrite
                myWrite.WriteLine(RegData(PosWrite))
            Next
            myWrite.Flush()
            myWrite.Close()
        End If
    End Sub

    ''' <summary>
    ''' Loads a settings file chosen by the user into RegData, one line per slot from 0, and stops
    ''' after the first line that reads "End". It returns True once that line is read and False when
    ''' reading throws. It also returns False when the dialog is cancelled, because the result is
    ''' never assigned on that path. The layout is not checked here; PerevirkaSword does that
    ''' afterwards.
    ''' </summary>
    Public Function ReadFileSword() As Boolean
        Dim OpenFile As OpenFileDialog
        Dim PosRead As Byte

        ' A new dialog is built on each call, unlike WriteFileSword, which reuses the one on
        ' FormMain.
        OpenFile = New OpenFileDialog()

        OpenFile.InitialDirectory = Application.StartupPath
        OpenFile.Filter = "Setting Files (*.stp)|*.stp|All Files (*.*)|*.*"
        OpenFile.RestoreDirectory = False
        OpenFile.Multiselect = False
        OpenFile.CheckFileExists = True
        OpenFile.Title = "Open File"

        If OpenFile.ShowDialog() = DialogResult.OK Then
            Try
                Using myRead As New StreamReader(OpenFile.FileName)

                    PosRead = 0
                    ' Do...Loop Until runs the body first, so slot 0 is always read. At end of
                    ' file ReadLine returns Nothing, which never equals "End". A file without an
                    ' "End" line therefore keeps looping until the slot index or the Byte counter
                    ' goes out of range, and the Catch below reports that.
                    Do
                        RegData(PosRead) = myRead.ReadLine
                        PosRead += 1
                    Loop Until RegData(PosRead - 1) = "End"
                    ReadFileSword = True
                End Using
            Catch Ex As Exception
                ' Any read or range error lands here. Slots already filled before the error stay
                ' in RegData.
                MessageBox.Show("Cannot read file from disk. Original error: " & Ex.Message)
                ReadFileSword = False
            End Try
        End If
    End Function

End Module
