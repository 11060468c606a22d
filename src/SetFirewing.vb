''' <summary>
''' Moves the IDE's settings between one branch of the current user's registry and a plain-text .stp
''' file, one value per line, with the shared array RegData holding every value at a fixed slot. To
''' export, ReadRegFire fills RegData and its section labels from the registry and sets MaxWrite,
''' then WriteFileFire writes slots 0 to MaxWrite. To import, ReadFileFire loads lines up to the
''' first End, PerevirkaFire checks the labels and sets ReadProgammers, then WriteRegFire writes the
''' values back. SaveProgammers decides whether the programmer section is exported, and
''' ReadProgammers whether it is imported.
''' </summary>
Module SetFirewing

    ''' <summary>
    ''' Writes RegData back to the registry using the slot layout that ReadRegFire builds. The label
    ''' slots 0, 1, 34, 57, 96 and 114 are never read here, and neither is slot 120. Numeric slots
    ''' pass through Val, so "12" is written as 12, text with no leading number becomes 0, and
    ''' string slots are written as they are. Each key is opened writable first and created only if
    ''' missing. Values under a key that are not listed here are left as they were. ReadProgammers
    ''' decides whether the programmer keys are written, and only PerevirkaFire sets it in this
    ''' module.
    ''' </summary>
    Public Sub WriteRegFire()

        ' OpenSubKey returns Nothing for a key that does not exist. Each key stays Nothing until
        ' the check just before its values are written creates it.
        Dim pkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE", True)
        Dim MainKeyn As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\Options", True)
        Dim Keyn5 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\Options\\Highlighter", True)
        Dim Keyn4 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\Options\\CodeFolding", True)
        Dim Keyn3 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\CodeEx", True)
        Dim RegKeyCompiler As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\Compiler", True)

        ' The numbered subkeys 0 to 5 are the only programmer entries this module handles, so at
        ' most six programmer entries are written, whatever the stored count.
        Dim RegKeyAvailableProgrammer As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer", True)
        Dim Keyn7 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\0", True)
        Dim Keyn8 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\1", True)
        Dim Keyn9 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\2", True)
        Dim Keyn10 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\3", True)
        Dim Keyn11 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\4", True)
        Dim Keyn12 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\5", True)
        Dim RegKeyCurrentProgrammer As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\CurrentProgrammer", True)
        ' CreateSubKey opens the key if it already exists, creates any missing parent keys, and
        ' returns the key writable.
        If pkey Is Nothing Then
            pkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE")
        End If

        ' Creating Options\Highlighter also creates Options, so the later CreateSubKey for Options
        ' only opens it.
        If Keyn5 Is Nothing Then
            Keyn5 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\Options\\Highlighter")
        End If
        ' Slot 2 is the font size and slot 3 the font name. Slots 4 to 33 then come in triples for
        ' each token kind: Color, ColorBG, Style. For example, slots 4, 5 and 6 are Window.Color,
        ' Window.ColorBG and Window.Style, and slots 31 to 33 belong to Device.
        Keyn5.SetValue("HiFontSize", Val(RegData(2)), Microsoft.Win32.RegistryValueKind.DWord)
        ' The font name and the Style values go in as strings, exactly as they appear in the file.
        Keyn5.SetValue("HiFontName", RegData(3), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("Window.Color", Val(RegData(4)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Window.ColorBG", Val(RegData(5)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Window.Style", RegData(6), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("Symbol.Color", Val(RegData(7)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Symbol.ColorBG", Val(RegData(8)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Symbol.Style", RegData(9), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("Number.Color", Val(RegData(10)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Number.ColorBG", Val(RegData(11)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Number.Style", RegData(12), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("String.Color", Val(RegData(13)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("String.ColorBG", Val(RegData(14)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("String.Style", RegData(15), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("Identifier.Color", Val(RegData(16)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Identifier.ColorBG", Val(RegData(17)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Identifier.Style", RegData(18), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("Comment.Color", Val(RegData(19)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Comment.ColorBG", Val(RegData(20)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Comment.Style", RegData(21), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("Reserved Word.Color", Val(RegData(22)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Reserved Word.ColorBG", Val(RegData(23)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Reserved Word.Style", RegData(24), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("Preprocessor.Color", Val(RegData(25)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Preprocessor.ColorBG", Val(RegData(26)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Preprocessor.Style", RegData(27), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("ASM.Color", Val(RegData(28)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("ASM.ColorBG", Val(RegData(29)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("ASM.Style", RegData(30), Microsoft.Win32.RegistryValueKind.String)
        Keyn5.SetValue("Device.Color", Val(RegData(31)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Device.ColorBG", Val(RegData(32)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn5.SetValue("Device.Style", RegData(33), Microsoft.Win32.RegistryValueKind.String)

        ' MainKeyn is still Nothing if the key was missing at the start, even though the
        ' Highlighter creation above may have made the key since. CreateSubKey then simply opens
        ' it.
        If MainKeyn Is Nothing Then
            MainKeyn = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\Options")
        End If
        MainKeyn.SetValue("AutoError", Val(RegData(35)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("OpenLastFile", Val(RegData(36)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("HeaderAuto", Val(RegData(37)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("Author", RegData(38), Microsoft.Win32.RegistryValueKind.String)
        MainKeyn.SetValue("Copyright", RegData(39), Microsoft.Win32.RegistryValueKind.String)
        MainKeyn.SetValue("ShowLineNumbers", Val(RegData(40)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("ShowRightGutter", Val(RegData(41)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("RightGutterWidth", Val(RegData(42)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("SmartCaret", Val(RegData(43)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("SpaceToTab", Val(RegData(44)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("TabWidth", Val(RegData(45)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("AutoIndent", Val(RegData(46)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("FullTitleFilename", Val(RegData(47)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("FileChangePrompt", Val(RegData(48)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("AutoSelect", Val(RegData(49)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("UndoAfterSave", Val(RegData(50)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("FullSummary", Val(RegData(51)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("LargeIcons", Val(RegData(52)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("GrayIcons", Val(RegData(53)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("ToolbarCaptions", Val(RegData(54)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("ToolbarIsLocked", Val(RegData(55)), Microsoft.Win32.RegistryValueKind.DWord)
        MainKeyn.SetValue("SymbolFormat", Val(RegData(56)), Microsoft.Win32.RegistryValueKind.DWord)

        If Keyn4 Is Nothing Then
            Keyn4 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\Options\\CodeFolding")
        End If
        ' Slots 58 to 95 hold one pair per fold construct, Enabled then DrawStaple, so construct n
        ' (counting from 0) uses slots 58 + 2n and 59 + 2n. For example, if...then is construct 7,
        ' at slots 72 and 73.
        Keyn4.SetValue("function.Enabled", Val(RegData(58)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("function.DrawStaple", Val(RegData(59)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("sub.Enabled", Val(RegData(60)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("sub.DrawStaple", Val(RegData(61)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("interrupt.Enabled", Val(RegData(62)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("interrupt.DrawStaple", Val(RegData(63)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("macro.Enabled", Val(RegData(64)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("macro.DrawStaple", Val(RegData(65)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("for...next.Enabled", Val(RegData(66)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("for...next.DrawStaple", Val(RegData(67)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("while...end while.Enabled", Val(RegData(68)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("while...end while.DrawStaple", Val(RegData(69)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("do...loop.Enabled", Val(RegData(70)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("do...loop.DrawStaple", Val(RegData(71)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("if...then.Enabled", Val(RegData(72)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("if...then.DrawStaple", Val(RegData(73)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("select...end select.Enabled", Val(RegData(74)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("select...end select.DrawStaple", Val(RegData(75)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("with...end with.Enabled", Val(RegData(76)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("with...end with.DrawStaple", Val(RegData(77)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("asm...end asm.Enabled", Val(RegData(78)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("asm...end asm.DrawStaple", Val(RegData(79)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("enum...end enum.Enabled", Val(RegData(80)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("enum...end enum.DrawStaple", Val(RegData(81)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("struct...end struct.Enabled", Val(RegData(82)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("struct...end struct.DrawStaple", Val(RegData(83)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("comment block.Enabled", Val(RegData(84)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("comment block.DrawStaple", Val(RegData(85)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("comment line.Enabled", Val(RegData(86)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("comment line.DrawStaple", Val(RegData(87)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("comment line slash.Enabled", Val(RegData(88)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("comment line slash.DrawStaple", Val(RegData(89)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("#if.Enabled", Val(RegData(90)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("#if.DrawStaple", Val(RegData(91)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("#ifdef.Enabled", Val(RegData(92)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("#ifdef.DrawStaple", Val(RegData(93)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("#ifndef.Enabled", Val(RegData(94)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn4.SetValue("#ifndef.DrawStaple", Val(RegData(95)), Microsoft.Win32.RegistryValueKind.DWord)

        If Keyn3 Is Nothing Then
            Keyn3 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\CodeEx")
        End If
        ' Slots 97 to 113 are all DWORDs, in the order ReadRegFire stores them.
        Keyn3.SetValue("Width", Val(RegData(97)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("Visible", Val(RegData(98)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("ExploreIncludes", Val(RegData(99)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("SortNodes", Val(RegData(100)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("SortNodesPublic", Val(RegData(101)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("ShowDevice", Val(RegData(102)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("FullDeclarationSyntax", Val(RegData(103)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("HighlightPrivate", Val(RegData(104)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpInclude", Val(RegData(105)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpConst", Val(RegData(106)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpType", Val(RegData(107)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpStruct", Val(RegData(108)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpVar", Val(RegData(109)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpSub", Val(RegData(110)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpFunc", Val(RegData(111)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpInt", Val(RegData(112)), Microsoft.Win32.RegistryValueKind.DWord)
        Keyn3.SetValue("AutoExpMac", Val(RegData(113)), Microsoft.Win32.RegistryValueKind.DWord)

        If RegKeyCompiler Is Nothing Then
            RegKeyCompiler = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\Compiler")
        End If
        ' In the compiler section, Optimize (117) and GCCOptimize (119) are written as strings and
        ' the other three as DWORDs.
        RegKeyCompiler.SetValue("GenerateCOFF", Val(RegData(115)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKeyCompiler.SetValue("UseBootloaderScript", Val(RegData(116)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKeyCompiler.SetValue("Optimize", RegData(117), Microsoft.Win32.RegistryValueKind.String)
        RegKeyCompiler.SetValue("DeleteWorkingFiles", Val(RegData(118)), Microsoft.Win32.RegistryValueKind.DWord)
        RegKeyCompiler.SetValue("GCCOptimize", RegData(119), Microsoft.Win32.RegistryValueKind.String)

        ' This is True only when PerevirkaFire found AvailableProgrammer at slot 120. Otherwise
        ' the file ended at 120 and there is nothing more to write.
        If ReadProgammers Then
            ' Byte positions are wide enough here: the highest slot read is 127 + 30 + 4 = 161.
            Dim curposi As Byte
            Dim finisPosi As Byte
            Dim CPcount As Byte

            ' Slot 121 holds the count, and 122 is the CurrentProgrammer label, so the current
            ' programmer's three values are at 123 to 125. finisPosi = 127 is the first
            ' programmer's DisplayName, one past its Programmer-0 label at 126.
            curposi = 121
            ' PerevirkaFire has already converted this slot to a Byte, so Val yields a whole
            ' number from 0 to 255 that fits CPcount.
            CPcount = Val(RegData(curposi))
            finisPosi = curposi + 6

            If RegKeyAvailableProgrammer Is Nothing Then
                RegKeyAvailableProgrammer = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer")
            End If
            ' The count is stored even when it is 0. In that case no current-programmer key and no
            ' numbered key is opened for writing.
            RegKeyAvailableProgrammer.SetValue("Count", Val(RegData(curposi)), Microsoft.Win32.RegistryValueKind.DWord)

            If (CPcount > 0) Then

                If RegKeyCurrentProgrammer Is Nothing Then
                    RegKeyCurrentProgrammer = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\CurrentProgrammer")
                End If
                ' These are slots 123, 124 and 125. The CurrentProgrammer label at 122 is skipped.
                RegKeyCurrentProgrammer.SetValue("DisplayName", RegData(curposi + 2), Microsoft.Win32.RegistryValueKind.String)
                RegKeyCurrentProgrammer.SetValue("PluginRedirect", Val(RegData(curposi + 3)), Microsoft.Win32.RegistryValueKind.DWord)
                RegKeyCurrentProgrammer.SetValue("PluginRedirectName", RegData(curposi + 4), Microsoft.Win32.RegistryValueKind.String)

                If Keyn7 Is Nothing Then
                    Keyn7 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\0")
                End If
                ' Entry k uses slots finisPosi + 6k to finisPosi + 6k + 4, skipping its label at
                ' finisPosi + 6k − 1. For example, for k = 2, DisplayName is slot 139 and Params
                ' is slot 143, after the Programmer-2 label at 138.
                Keyn7.SetValue("DisplayName", RegData(finisPosi + 0), Microsoft.Win32.RegistryValueKind.String)
                Keyn7.SetValue("Filename", RegData(finisPosi + 1), Microsoft.Win32.RegistryValueKind.String)
                Keyn7.SetValue("Hook", RegData(finisPosi + 2), Microsoft.Win32.RegistryValueKind.String)
                Keyn7.SetValue("Path", RegData(finisPosi + 3), Microsoft.Win32.RegistryValueKind.String)
                Keyn7.SetValue("Params", RegData(finisPosi + 4), Microsoft.Win32.RegistryValueKind.String)


                ' Each further entry is written only when the count is larger than its index, so a
                ' count of 2 writes keys 0 and 1 only.
                If (CPcount > 1) Then
                    If Keyn8 Is Nothing Then
                        Keyn8 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\1")
                    End If
                    Keyn8.SetValue("DisplayName", RegData(finisPosi + 0 + 6), Microsoft.Win32.RegistryValueKind.String)
                    Keyn8.SetValue("Filename", RegData(finisPosi + 1 + 6), Microsoft.Win32.RegistryValueKind.String)
                    Keyn8.SetValue("Hook", RegData(finisPosi + 2 + 6), Microsoft.Win32.RegistryValueKind.String)
                    Keyn8.SetValue("Path", RegData(finisPosi + 3 + 6), Microsoft.Win32.RegistryValueKind.String)
                    Keyn8.SetValue("Params", RegData(finisPosi + 4 + 6), Microsoft.Win32.RegistryValueKind.String)
                End If
                If (CPcount > 2) Then
                    If Keyn9 Is Nothing Then
                        Keyn9 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\2")
                    End If
                    Keyn9.SetValue("DisplayName", RegData(finisPosi + 0 + 12), Microsoft.Win32.RegistryValueKind.String)
                    Keyn9.SetValue("Filename", RegData(finisPosi + 1 + 12), Microsoft.Win32.RegistryValueKind.String)
                    Keyn9.SetValue("Hook", RegData(finisPosi + 2 + 12), Microsoft.Win32.RegistryValueKind.String)
                    Keyn9.SetValue("Path", RegData(finisPosi + 3 + 12), Microsoft.Win32.RegistryValueKind.String)
                    Keyn9.SetValue("Params", RegData(finisPosi + 4 + 12), Microsoft.Win32.RegistryValueKind.String)
                End If
                If (CPcount > 3) Then
                    If Keyn10 Is Nothing Then
                        Keyn10 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\3")
                    End If
                    Keyn10.SetValue("DisplayName", RegData(finisPosi + 0 + 18), Microsoft.Win32.RegistryValueKind.String)
                    Keyn10.SetValue("Filename", RegData(finisPosi + 1 + 18), Microsoft.Win32.RegistryValueKind.String)
                    Keyn10.SetValue("Hook", RegData(finisPosi + 2 + 18), Microsoft.Win32.RegistryValueKind.String)
                    Keyn10.SetValue("Path", RegData(finisPosi + 3 + 18), Microsoft.Win32.RegistryValueKind.String)
                    Keyn10.SetValue("Params", RegData(finisPosi + 4 + 18), Microsoft.Win32.RegistryValueKind.String)
                End If
                If (CPcount > 4) Then
                    If Keyn11 Is Nothing Then
                        Keyn11 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\4")
                    End If
                    Keyn11.SetValue("DisplayName", RegData(finisPosi + 0 + 24), Microsoft.Win32.RegistryValueKind.String)
                    Keyn11.SetValue("Filename", RegData(finisPosi + 1 + 24), Microsoft.Win32.RegistryValueKind.String)
                    Keyn11.SetValue("Hook", RegData(finisPosi + 2 + 24), Microsoft.Win32.RegistryValueKind.String)
                    Keyn11.SetValue("Path", RegData(finisPosi + 3 + 24), Microsoft.Win32.RegistryValueKind.String)
                    Keyn11.SetValue("Params", RegData(finisPosi + 4 + 24), Microsoft.Win32.RegistryValueKind.String)
                End If
                ' The sixth entry is the last one this code writes. Blocks for any higher count
                ' stay in RegData but reach no key.
                If (CPcount > 5) Then
                    If Keyn12 Is Nothing Then
                        Keyn12 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\5")
                    End If
                    Keyn12.SetValue("DisplayName", RegData(finisPosi + 0 + 30), Microsoft.Win32.RegistryValueKind.String)
                    Keyn12.SetValue("Filename", RegData(finisPosi + 1 + 30), Microsoft.Win32.RegistryValueKind.String)
                    Keyn12.SetValue("Hook", RegData(finisPosi + 2 + 30), Microsoft.Win32.RegistryValueKind.String)
                    Keyn12.SetValue("Path", RegData(finisPosi + 3 + 30), Microsoft.Win32.RegistryValueKind.String)
                    Keyn12.SetValue("Params", RegData(finisPosi + 4 + 30), Microsoft.Win32.RegistryValueKind.String)
                End If
            End If

        End If

        ' The root key is closed on its own. The loop then closes each other key that was opened
        ' or created. Keys that neither existed nor were needed are still Nothing and are skipped.
        pkey.Close()
        For Each key As Microsoft.Win32.RegistryKey In {MainKeyn, RegKeyCompiler, Keyn3, Keyn4, Keyn5, RegKeyAvailableProgrammer, Keyn7, Keyn8, Keyn9, Keyn10, Keyn11, Keyn12, RegKeyCurrentProgrammer}
            If key IsNot Nothing Then key.Close()
        Next

    End Sub
    ''' <summary>
    ''' Fills RegData from the registry in file order and returns True once every needed key was
    ''' found. Numeric values become decimal text through Format with an empty style. A value
    ''' missing from an existing key reads as the default 0 and is stored as "0". A missing section
    ''' key makes it return False at once, leaving RegData filled only up to that section.
    ''' </summary>
    Public Function ReadRegFire() As Boolean

        Dim MainKeyn As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\Options", True)
        Dim Keyn5 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\Options\\Highlighter", True)
        Dim Keyn4 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\Options\\CodeFolding", True)
        Dim Keyn3 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\CodeEx", True)
        Dim RegKeyCompiler As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\Compiler", True)

        Dim RegKeyAvailableProgrammer As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer", True)

        Dim Keyn7 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\0", True)
        Dim Keyn8 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\1", True)
        Dim Keyn9 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\2", True)
        Dim Keyn10 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\3", True)
        Dim Keyn11 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\4", True)
        Dim Keyn12 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\AvailableProgrammer\\5", True)

        Dim RegKeyCurrentProgrammer As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\MecaniqueUK\\FirewingIDE\\CurrentProgrammer", True)

        ' Slot 0 is the header line that PerevirkaFire compares exactly, quotes included.
        RegData(0) = """FirewingIDE"" Setting File"
        ' MaxWrite is reset first, so after a False return WriteFileFire would write only the
        ' header line.
        MaxWrite = 0

        ' Sections are checked in file order. When a later key is missing, the slots of earlier
        ' sections stay filled.
        If Keyn5 Is Nothing Then
            Return False
        End If
        RegData(1) = "Highlighter"

        ' With an empty format, Format gives the value's plain text form; for example, a DWORD of
        ' 10 becomes "10".
        RegData(2) = Format(Keyn5.GetValue("HiFontSize", 0), "")
        ' String values are stored as they come, with no Format. A missing one arrives as the
        ' default 0 and is stored as "0".
        RegData(3) = Keyn5.GetValue("HiFontName", 0)

        RegData(4) = Format(Keyn5.GetValue("Window.Color", 0), "")
        RegData(5) = Format(Keyn5.GetValue("Window.ColorBG", 0), "")
        RegData(6) = Keyn5.GetValue("Window.Style", 0)

        RegData(7) = Format(Keyn5.GetValue("Symbol.Color", 0), "")
        RegData(8) = Format(Keyn5.GetValue("Symbol.ColorBG", 0), "")
        RegData(9) = Keyn5.GetValue("Symbol.Style", 0)

        RegData(10) = Format(Keyn5.GetValue("Number.Color", 0), "")
        RegData(11) = Format(Keyn5.GetValue("Number.ColorBG", 0), "")
        RegData(12) = Keyn5.GetValue("Number.Style", 0)

        RegData(13) = Format(Keyn5.GetValue("String.Color", 0), "")
        RegData(14) = Format(Keyn5.GetValue("String.ColorBG", 0), "")
        RegData(15) = Keyn5.GetValue("String.Style", 0)

        RegData(16) = Format(Keyn5.GetValue("Identifier.Color", 0), "")
        RegData(17) = Format(Keyn5.GetValue("Identifier.ColorBG", 0), "")
        RegData(18) = Keyn5.GetValue("Identifier.Style", 0)

        RegData(19) = Format(Keyn5.GetValue("Comment.Color", 0), "")
        RegData(20) = Format(Keyn5.GetValue("Comment.ColorBG", 0), "")
        RegData(21) = Keyn5.GetValue("Comment.Style", 0)

        RegData(22) = Format(Keyn5.GetValue("Reserved Word.Color", 0), "")
        RegData(23) = Format(Keyn5.GetValue("Reserved Word.ColorBG", 0), "")
        RegData(24) = Keyn5.GetValue("Reserved Word.Style", 0)

        RegData(25) = Format(Keyn5.GetValue("Preprocessor.Color", 0), "")
        RegData(26) = Format(Keyn5.GetValue("Preprocessor.ColorBG", 0), "")
        RegData(27) = Keyn5.GetValue("Preprocessor.Style", 0)

        RegData(28) = Format(Keyn5.GetValue("ASM.Color", 0), "")
        RegData(29) = Format(Keyn5.GetValue("ASM.ColorBG", 0), "")
        RegData(30) = Keyn5.GetValue("ASM.Style", 0)

        RegData(31) = Format(Keyn5.GetValue("Device.Color", 0), "")
        RegData(32) = Format(Keyn5.GetValue("Device.ColorBG", 0), "")
        RegData(33) = Keyn5.GetValue("Device.Style", 0)

        If MainKeyn Is Nothing Then
            Return False
        End If
        RegData(34) = "Options"

        ' The options section runs from slot 35 to 56. Its label at slot 34 sits between the
        ' highlighter block and this one.
        RegData(35) = Format(MainKeyn.GetValue("AutoError", 0), "")
        RegData(36) = Format(MainKeyn.GetValue("OpenLastFile", 0), "")
        RegData(37) = Format(MainKeyn.GetValue("HeaderAuto", 0), "")
        RegData(38) = MainKeyn.GetValue("Author", 0)
        RegData(39) = MainKeyn.GetValue("Copyright", 0)
        RegData(40) = Format(MainKeyn.GetValue("ShowLineNumbers", 0), "")
        RegData(41) = Format(MainKeyn.GetValue("ShowRightGutter", 0), "")
        RegData(42) = Format(MainKeyn.GetValue("RightGutterWidth", 0), "")
        RegData(43) = Format(MainKeyn.GetValue("SmartCaret", 0), "")
        RegData(44) = Format(MainKeyn.GetValue("SpaceToTab", 0), "")
        RegData(45) = Format(MainKeyn.GetValue("TabWidth", 0), "")
        RegData(46) = Format(MainKeyn.GetValue("AutoIndent", 0), "")
        RegData(47) = Format(MainKeyn.GetValue("FullTitleFilename", 0), "")
        RegData(48) = Format(MainKeyn.GetValue("FileChangePrompt", 0), "")
        RegData(49) = Format(MainKeyn.GetValue("AutoSelect", 0), "")
        RegData(50) = Format(MainKeyn.GetValue("UndoAfterSave", 0), "")
        RegData(51) = Format(MainKeyn.GetValue("FullSummary", 0), "")
        RegData(52) = Format(MainKeyn.GetValue("LargeIcons", 0), "")
        RegData(53) = Format(MainKeyn.GetValue("GrayIcons", 0), "")
        RegData(54) = Format(MainKeyn.GetValue("ToolbarCaptions", 0), "")
        RegData(55) = Format(MainKeyn.GetValue("ToolbarIsLocked", 0), "")
        RegData(56) = Format(MainKeyn.GetValue("SymbolFormat", 0), "")

        If Keyn4 Is Nothing Then
            Return False
        End If
        RegData(57) = "CodeFolding"

        ' Fold pairs are stored as Enabled then DrawStaple for each construct, the same order
        ' WriteRegFire reads back.
        RegData(58) = Format(Keyn4.GetValue("function.Enabled", 0), "")
        RegData(59) = Format(Keyn4.GetValue("function.DrawStaple", 0), "")
        RegData(60) = Format(Keyn4.GetValue("sub.Enabled", 0), "")
        RegData(61) = Format(Keyn4.GetValue("sub.DrawStaple", 0), "")
        RegData(62) = Format(Keyn4.GetValue("interrupt.Enabled", 0), "")
        RegData(63) = Format(Keyn4.GetValue("interrupt.DrawStaple", 0), "")
        RegData(64) = Format(Keyn4.GetValue("macro.Enabled", 0), "")
        RegData(65) = Format(Keyn4.GetValue("macro.DrawStaple", 0), "")
        RegData(66) = Format(Keyn4.GetValue("for...next.Enabled", 0), "")
        RegData(67) = Format(Keyn4.GetValue("for...next.DrawStaple", 0), "")
        RegData(68) = Format(Keyn4.GetValue("while...end while.Enabled", 0), "")
        RegData(69) = Format(Keyn4.GetValue("while...end while.DrawStaple", 0), "")
        RegData(70) = Format(Keyn4.GetValue("do...loop.Enabled", 0), "")
        RegData(71) = Format(Keyn4.GetValue("do...loop.DrawStaple", 0), "")
        RegData(72) = Format(Keyn4.GetValue("if...then.Enabled", 0), "")
        RegData(73) = Format(Keyn4.GetValue("if...then.DrawStaple", 0), "")
        RegData(74) = Format(Keyn4.GetValue("select...end select.Enabled", 0), "")
        RegData(75) = Format(Keyn4.GetValue("select...end select.DrawStaple", 0), "")
        RegData(76) = Format(Keyn4.GetValue("with...end with.Enabled", 0), "")
        RegData(77) = Format(Keyn4.GetValue("with...end with.DrawStaple", 0), "")
        RegData(78) = Format(Keyn4.GetValue("asm...end asm.Enabled", 0), "")
        RegData(79) = Format(Keyn4.GetValue("asm...end asm.DrawStaple", 0), "")
        RegData(80) = Format(Keyn4.GetValue("enum...end enum.Enabled", 0), "")
        RegData(81) = Format(Keyn4.GetValue("enum...end enum.DrawStaple", 0), "")
        RegData(82) = Format(Keyn4.GetValue("struct...end struct.Enabled", 0), "")
        RegData(83) = Format(Keyn4.GetValue("struct...end struct.DrawStaple", 0), "")
        RegData(84) = Format(Keyn4.GetValue("comment block.Enabled", 0), "")
        RegData(85) = Format(Keyn4.GetValue("comment block.DrawStaple", 0), "")
        RegData(86) = Format(Keyn4.GetValue("comment line.Enabled", 0), "")
        RegData(87) = Format(Keyn4.GetValue("comment line.DrawStaple", 0), "")
        RegData(88) = Format(Keyn4.GetValue("comment line slash.Enabled", 0), "")
        RegData(89) = Format(Keyn4.GetValue("comment line slash.DrawStaple", 0), "")
        RegData(90) = Format(Keyn4.GetValue("#if.Enabled", 0), "")
        RegData(91) = Format(Keyn4.GetValue("#if.DrawStaple", 0), "")
        RegData(92) = Format(Keyn4.GetValue("#ifdef.Enabled", 0), "")
        RegData(93) = Format(Keyn4.GetValue("#ifdef.DrawStaple", 0), "")
        RegData(94) = Format(Keyn4.GetValue("#ifndef.Enabled", 0), "")
        RegData(95) = Format(Keyn4.GetValue("#ifndef.DrawStaple", 0), "")

        If Keyn3 Is Nothing Then
            Return False
        End If
        RegData(96) = "CodeEx"

        ' The CodeEx values fill slots 97 to 113, right after the label at 96.
        RegData(97) = Format(Keyn3.GetValue("Width", 0), "")
        RegData(98) = Format(Keyn3.GetValue("Visible", 0), "")
        RegData(99) = Format(Keyn3.GetValue("ExploreIncludes", 0), "")
        RegData(100) = Format(Keyn3.GetValue("SortNodes", 0), "")
        RegData(101) = Format(Keyn3.GetValue("SortNodesPublic", 0), "")
        RegData(102) = Format(Keyn3.GetValue("ShowDevice", 0), "")
        RegData(103) = Format(Keyn3.GetValue("FullDeclarationSyntax", 0), "")
        RegData(104) = Format(Keyn3.GetValue("HighlightPrivate", 0), "")
        RegData(105) = Format(Keyn3.GetValue("AutoExpInclude", 0), "")
        RegData(106) = Format(Keyn3.GetValue("AutoExpConst", 0), "")
        RegData(107) = Format(Keyn3.GetValue("AutoExpType", 0), "")
        RegData(108) = Format(Keyn3.GetValue("AutoExpStruct", 0), "")
        RegData(109) = Format(Keyn3.GetValue("AutoExpVar", 0), "")
        RegData(110) = Format(Keyn3.GetValue("AutoExpSub", 0), "")
        RegData(111) = Format(Keyn3.GetValue("AutoExpFunc", 0), "")
        RegData(112) = Format(Keyn3.GetValue("AutoExpInt", 0), "")
        RegData(113) = Format(Keyn3.GetValue("AutoExpMac", 0), "")

        If RegKeyCompiler Is Nothing Then
            Return False
        End If
        RegData(114) = "Compiler"

        RegData(115) = Format(RegKeyCompiler.GetValue("GenerateCOFF", 0), "")
        RegData(116) = Format(RegKeyCompiler.GetValue("UseBootloaderScript", 0), "")
        ' Optimize and GCCOptimize are kept as strings. The other compiler slots are numbers
        ' formatted to text.
        RegData(117) = RegKeyCompiler.GetValue("Optimize", 0)
        RegData(118) = Format(RegKeyCompiler.GetValue("DeleteWorkingFiles", 0), "")
        RegData(119) = RegKeyCompiler.GetValue("GCCOptimize", 0)

        Dim curposi As Byte
        Dim finisPosi As Byte
        Dim CPcount As Byte

        ' Slot 120 decides how the file ends. With SaveProgammers False it holds End and MaxWrite
        ' is 120, giving a file of 121 lines.
        curposi = 120
        If SaveProgammers Then

            If RegKeyAvailableProgrammer Is Nothing Then
                Return False
            End If

            RegData(curposi) = "AvailableProgrammer"

            ' The count is kept as text in slot 121, then converted back to a Byte for the checks
            ' below.
            RegData(curposi + 1) = Format(RegKeyAvailableProgrammer.GetValue("Count", 0), "")

            CPcount = RegData(curposi + 1)
            ' finisPosi = 126 is the Programmer-0 label. Programmer k starts at 126 + 6k with its
            ' label, then DisplayName, Filename, Hook, Path and Params.
            finisPosi = curposi + 6

            ' A nonzero count needs the CurrentProgrammer key and every numbered key up to count −
            ' 1. If any of them is missing, the function returns False.
            If (CPcount > 0) Then

                If RegKeyCurrentProgrammer Is Nothing Then
                    Return False
                End If

                RegData(curposi + 2) = "CurrentProgrammer"

                ' The current programmer's values sit at 123 to 125, right after its label at 122.
                RegData(curposi + 3) = RegKeyCurrentProgrammer.GetValue("DisplayName", 0)
                RegData(curposi + 4) = Format(RegKeyCurrentProgrammer.GetValue("PluginRedirect", 0), "")
                RegData(curposi + 5) = RegKeyCurrentProgrammer.GetValue("PluginRedirectName", 0)


                If Keyn7 Is Nothing Then
                    Return False
                End If
                RegData(finisPosi + 0) = "Programmer-0"
                RegData(finisPosi + 1) = Keyn7.GetValue("DisplayName", 0)
                RegData(finisPosi + 2) = Keyn7.GetValue("Filename", 0)
                RegData(finisPosi + 3) = Keyn7.GetValue("Hook", 0)
                RegData(finisPosi + 4) = Keyn7.GetValue("Path", 0)
                RegData(finisPosi + 5) = Keyn7.GetValue("Params", 0)

                ' Block k is read only when the count is larger than k, matching the conditions in
                ' WriteRegFire.
                If (CPcount > 1) Then
                    If Keyn8 Is Nothing Then
                        Return False
                    End If
                    RegData(finisPosi + 0 + 6) = "Programmer-1"
                    RegData(finisPosi + 1 + 6) = Keyn8.GetValue("DisplayName", 0)
                    RegData(finisPosi + 2 + 6) = Keyn8.GetValue("Filename", 0)
                    RegData(finisPosi + 3 + 6) = Keyn8.GetValue("Hook", 0)
                    RegData(finisPosi + 4 + 6) = Keyn8.GetValue("Path", 0)
                    RegData(finisPosi + 5 + 6) = Keyn8.GetValue("Params", 0)
                End If
                If (CPcount > 2) Then
                    If Keyn9 Is Nothing Then
                        Return False
                    End If
                    RegData(finisPosi + 0 + 12) = "Programmer-2"
                    RegData(finisPosi + 1 + 12) = Keyn9.GetValue("DisplayName", 0)
                    RegData(finisPosi + 2 + 12) = Keyn9.GetValue("Filename", 0)
                    RegData(finisPosi + 3 + 12) = Keyn9.GetValue("Hook", 0)
                    RegData(finisPosi + 4 + 12) = Keyn9.GetValue("Path", 0)
                    RegData(finisPosi + 5 + 12) = Keyn9.GetValue("Params", 0)
                End If
                If (CPcount > 3) Then
                    If Keyn10 Is Nothing Then
                        Return False
                    End If
                    RegData(finisPosi + 0 + 18) = "Programmer-3"
                    RegData(finisPosi + 1 + 18) = Keyn10.GetValue("DisplayName", 0)
                    RegData(finisPosi + 2 + 18) = Keyn10.GetValue("Filename", 0)
                    RegData(finisPosi + 3 + 18) = Keyn10.GetValue("Hook", 0)
                    RegData(finisPosi + 4 + 18) = Keyn10.GetValue("Path", 0)
                    RegData(finisPosi + 5 + 18) = Keyn10.GetValue("Params", 0)
                End If
                If (CPcount > 4) Then
                    If Keyn11 Is Nothing Then
                        Return False
                    End If
                    RegData(finisPosi + 0 + 24) = "Programmer-4"
                    RegData(finisPosi + 1 + 24) = Keyn11.GetValue("DisplayName", 0)
                    RegData(finisPosi + 2 + 24) = Keyn11.GetValue("Filename", 0)
                    RegData(finisPosi + 3 + 24) = Keyn11.GetValue("Hook", 0)
                    RegData(finisPosi + 4 + 24) = Keyn11.GetValue("Path", 0)
                    RegData(finisPosi + 5 + 24) = Keyn11.GetValue("Params", 0)
                End If
                If (CPcount > 5) Then
                    If Keyn12 Is Nothing Then
                        Return False
                    End If
                    RegData(finisPosi + 0 + 30) = "Programmer-5"
                    RegData(finisPosi + 1 + 30) = Keyn12.GetValue("DisplayName", 0)
                    RegData(finisPosi + 2 + 30) = Keyn12.GetValue("Filename", 0)
                    RegData(finisPosi + 3 + 30) = Keyn12.GetValue("Hook", 0)
                    RegData(finisPosi + 4 + 30) = Keyn12.GetValue("Path", 0)
                    RegData(finisPosi + 5 + 30) = Keyn12.GetValue("Params", 0)
                End If

                ' End goes right after the last block. For example, with a count of 2 the blocks
                ' fill 126–131 and 132–137, so End and MaxWrite are 138.
                RegData(finisPosi + 6 * CPcount) = "End"
                MaxWrite = finisPosi + 6 * CPcount
            Else
                ' With a count of 0 the section is only the label and the count, so End lands at
                ' 122.
                RegData(curposi + 2) = "End"
                MaxWrite = curposi + 2
            End If

        Else
            ' This is the layout PerevirkaFire accepts when no programmer section is present.
            RegData(curposi) = "End"
            MaxWrite = curposi
        End If

        Return True

    End Function

    ''' <summary>
    ''' Checks that RegData, as loaded by ReadFileFire, has every fixed label in its slot and an End
    ''' line where the programmer count puts it, and returns True if so. Every failed check ends at
    ''' err, which shows an error box and returns False. Only the labels and the End line are
    ''' compared. The values between them, and the Programmer-n labels, are accepted as they are. It
    ''' also sets ReadProgammers, which WriteRegFire uses to decide whether to write the programmer
    ''' keys.
    ''' </summary>
    Public Function PerevirkaFire() As Boolean

        Dim mPCount, mPPosi As Byte
        ' The result starts as True, and only the err path changes it to False.
        PerevirkaFire = True
        ' Each label is compared for exact equality with the text ReadRegFire writes into the same
        ' slot.
        If RegData(0) <> """FirewingIDE"" Setting File" Then
            GoTo err
        End If
        If RegData(1) <> "Highlighter" Then
            GoTo err
        End If
        If RegData(34) <> "Options" Then
            GoTo err
        End If
        If RegData(57) <> "CodeFolding" Then
            GoTo err
        End If
        If RegData(96) <> "CodeEx" Then
            GoTo err
        End If
        If RegData(114) <> "Compiler" Then
            GoTo err
        End If

        ' A programmer section is only accepted when its End line is exactly where ReadRegFire
        ' puts it, at 126 + 6 × count, or at 122 for a count of 0. With a count of 1 that is
        ' index 132.
        If RegData(120) = "AvailableProgrammer" Then
            ' A count that is no number from 0 to 255, or too large for the file, goes to err.
            On Error GoTo err
            mPCount = RegData(121)
            ' 126 is where the Programmer-0 label sits. The End check below adds 6 slots for each
            ' programmer.
            mPPosi = 121 + 5
            ' A count of 0 whose slot 122 is not End keeps 126. It then passes only if slot 122 is
            ' CurrentProgrammer and slot 126 is End.
            If mPCount = 0 And RegData(122) = "End" Then mPPosi = 122
            ' A section that does not end there must also carry the CurrentProgrammer label at
            ' 122.
            If mPPosi = 126 And RegData(122) <> "CurrentProgrammer" Then
                GoTo err
            End If
            ' For example, a count of 3 leaves mPPosi at 126, so End must be at 126 + 18 = 144.
            If RegData(mPPosi + 6 * mPCount) <> "End" Then
                GoTo err
            End If
            ReadProgammers = True
        Else
            ' Without a programmer section the file must end at slot 120, as ReadRegFire writes it
            ' when SaveProgammers is False.
            If RegData(120) <> "End" Then
                GoTo err
            End If
            ReadProgammers = False
        End If

        Exit Function

err:
        ' This is reached from each GoTo check, and from any run-time error raised after On Error,
        ' such as a count that cannot be converted.
        MessageBox.Show("Not Correct File Format", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        PerevirkaFire = False
    End Function

    ''' <summary>
    ''' Writes RegData slots 0 to MaxWrite, one per line, to a file chosen in the main form's save
    ''' dialog. MaxWrite must already point at the End slot, and in this module only ReadRegFire
    ''' sets it. Cancelling the dialog writes nothing.
    ''' </summary>
    Public Sub WriteFileFire()

        With FormMain.SaveFileDialog1
            .InitialDirectory = Application.StartupPath
            .Filter = "Setting Files|*.stp"
            ' The suggested name carries the current date as year_month_day, so saved files sort
            ' by date.
            .FileName = "FirewingSetting_" & Format(Now, "yyyy_MM_dd") & ".stp"
            .Title = "Save As"
            If .ShowDialog() = DialogResult.OK Then
                Dim objWriter As New System.IO.StreamWriter(.FileName)

                ' The bound is inclusive, so a MaxWrite of 138 writes 139 lines, the last one End.
                For i As Byte = 0 To MaxWrite
                    objWriter.WriteLine(RegData(i))
                Next
                ' The file is flushed and closed before returning, so it can be opened again at
                ' once.
                objWriter.Flush()
                objWriter.Close()
            End If
        End With

    End Sub
    ''' <summary>
    ''' Lets the user pick a settings file and loads its lines into RegData from slot 0, stopping
    ''' after the first line equal to End. Returns True once that line is stored. A read error shows
    ''' a message and returns False. Cancelling also returns False, because the result is never set
    ''' on that path. The loaded values are not checked here; PerevirkaFire does that. Slots after
    ''' the End line keep whatever they held before.
    ''' </summary>
    Public Function ReadFileFire() As Boolean

        ' A new dialog is created on each call, unlike WriteFileFire, which reuses the main form's
        ' dialog.
        Dim fileToread As New OpenFileDialog()
        Dim mLine As Byte

        With fileToread
            .InitialDirectory = Application.StartupPath
            ' All Files is offered as well, so a file with any extension can be chosen. Its format
            ' is checked only later, by PerevirkaFire.
            .Filter = "Setting Files (*.stp)|*.stp|All Files (*.*)|*.*"
            .RestoreDirectory = False
            .Multiselect = False
            ' With CheckFileExists set, the dialog will not accept the name of a file that does
            ' not exist.
            .CheckFileExists = True
            .Title = "Open File"
            If .ShowDialog() = DialogResult.OK Then

                Try

                    ' Using disposes the reader on every exit, including when the exception below
                    ' is caught.
                    Using objReader As New System.IO.StreamReader(fileToread.FileName)
                        mLine = 0
                        ' Do...Loop While stores a line before testing it, so the End line is kept
                        ' as the last slot. For example, a file whose End is its 121st line fills
                        ' slots 0 to 120.
                        Do
                            RegData(mLine) = objReader.ReadLine()
                            mLine += 1
                        Loop While RegData(mLine - 1) <> "End"

                        ReadFileFire = True
                    End Using

                Catch ex As Exception
                    ' Any exception from opening or reading the file, or from an index beyond
                    ' RegData, is reported here.
                    MessageBox.Show("Cannot read file from disk. Original error: " & ex.Message)
                    ReadFileFire = False
                End Try

            End If
        End With


    End Function


End Module
