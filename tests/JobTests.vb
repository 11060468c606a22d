''' <summary>One test a job: a restore and a backup for each IDE, through FormMain.</summary>
Public Class JobTests
    Inherits Ui

    ''' <summary>
    ''' Load returning only the Open File title means no error box followed, so ReadFileProton and
    ''' PerevirkaProton both passed before WriteRegProton ran; each expected value is the one the
    ''' sample file holds.
    ''' </summary>
    <Fact>
    Public Sub ProtonRestoreWritesTheFileIntoTheRegistry()
        Assert.Equal({"Open File"}, Load("Proton", WriteFile("p.stp", Sample("Proton"))))
        ' Equal(Of Object) compares the boxed value read back, so a number passes only if it was
        ' stored as a DWORD and reads back as an Integer, while a text value must come back as a
        ' String.
        Assert.Equal(Of Object)(102, Key("ProtonIDE\Options\Highlighter").GetValue("FontSize"))
        Assert.Equal("s_MacroDefineStyle", Key("ProtonIDE\Options\Highlighter").GetValue("MacroDefineStyle"))
        Assert.Equal("s_Author", Key("ProtonIDE\Options").GetValue("Author"))
        Assert.Equal(Of Object)(171, Key("ProtonIDE\CodeEx").GetValue("SortNodes"))
        Assert.Equal(Of Object)(173, Key("ProtonIDE\Compiler").GetValue("c30_device"))
        ' Count 2 and the numbered subkeys 0 and 1 come from the sample's two programmers,
        ' restored because the file has a programmer section.
        Assert.Equal(Of Object)(2, Key("ProtonIDE\AvailableProgrammer").GetValue("Count"))
        Assert.Equal("CurRedirect", Key("ProtonIDE\CurrentProgrammer").GetValue("PluginRedirectName"))
        Assert.Equal("P0_DisplayName", Key("ProtonIDE\AvailableProgrammer\0").GetValue("DisplayName"))
        Assert.Equal("P1_Params", Key("ProtonIDE\AvailableProgrammer\1").GetValue("Params"))
    End Sub

    <Fact>
    Public Sub SwordfishRestoreWritesTheFileIntoTheRegistry()
        Assert.Equal({"Open File"}, Load("Swordfish", WriteFile("s.stp", Sample("Swordfish"))))
        Assert.Equal(Of Object)(128, Key("SwordfishIDE\Options\Highlighter").GetValue("WinColor"))
        Assert.Equal("s_DefaultSourceFolder", Key("SwordfishIDE\Options").GetValue("DefaultSourceFolder"))
        Assert.Equal(Of Object)(174, Key("SwordfishIDE\CodeEx").GetValue("AutoExpMac"))
        Assert.Equal(Of Object)(179, Key("SwordfishIDE\Compiler").GetValue("DeleteASM"))
        Assert.Equal(Of Object)(2, Key("SwordfishIDE\AvailableProgrammer").GetValue("Count"))
        Assert.Equal("CurName", Key("SwordfishIDE\CurrentProgrammer").GetValue("DisplayName"))
        Assert.Equal("P0_Filename", Key("SwordfishIDE\AvailableProgrammer\0").GetValue("Filename"))
        Assert.Equal("P1_Params", Key("SwordfishIDE\AvailableProgrammer\1").GetValue("Params"))
    End Sub

    ''' <summary>
    ''' Firewing also restores an Options\CodeFolding key, whose value names hold a dot and a
    ''' leading #, and its current programmer's PluginRedirect comes back as the number 1.
    ''' </summary>
    <Fact>
    Public Sub FirewingRestoreWritesTheFileIntoTheRegistry()
        Assert.Equal({"Open File"}, Load("Firewing", WriteFile("f.stp", Sample("Firewing"))))
        Assert.Equal("s_Device.Style", Key("FirewingIDE\Options\Highlighter").GetValue("Device.Style"))
        Assert.Equal(Of Object)(156, Key("FirewingIDE\Options").GetValue("SymbolFormat"))
        Assert.Equal(Of Object)(195, Key("FirewingIDE\Options\CodeFolding").GetValue("#ifndef.DrawStaple"))
        Assert.Equal(Of Object)(213, Key("FirewingIDE\CodeEx").GetValue("AutoExpMac"))
        Assert.Equal("s_GCCOptimize", Key("FirewingIDE\Compiler").GetValue("GCCOptimize"))
        Assert.Equal(Of Object)(2, Key("FirewingIDE\AvailableProgrammer").GetValue("Count"))
        Assert.Equal(Of Object)(1, Key("FirewingIDE\CurrentProgrammer").GetValue("PluginRedirect"))
        Assert.Equal("P0_Hook", Key("FirewingIDE\AvailableProgrammer\0").GetValue("Hook"))
        Assert.Equal("P1_Params", Key("FirewingIDE\AvailableProgrammer\1").GetValue("Params"))
    End Sub

    ''' <summary>
    ''' A backup with the box off: one value is set in each of four keys, so they exist and
    ''' ReadRegProton succeeds, and the Save As dialog must be the only window shown.
    ''' </summary>
    <Fact>
    Public Sub ProtonBackupWritesTheRegistryIntoAFile()
        Key("ProtonIDE\Options\Highlighter").SetValue("FontName", "Courier")
        Key("ProtonIDE\Options").SetValue("Author", "Ann")
        Key("ProtonIDE\CodeEx").SetValue("Width", 240)
        Key("ProtonIDE\Compiler").SetValue("c30_device", 5)
        Dim path = IO.Path.Combine(Dir, "p.stp")
        Assert.Equal({"Save As"}, Save("Proton", False, path))
        Dim lines = IO.File.ReadAllLines(path)
        ' The file opens with a title line naming the IDE key in quotes, then a section label;
        ' FontName lands at index 3.
        Assert.Equal({"""ProtonIDE"" Setting File", "Highlighter", "0", "Courier"}, lines.Take(4))
        ' Each set value has a fixed index in the layout, and End sits at 74, the programmer
        ' section's index in RuleTests, because with the box off that section is left out.
        Assert.Equal({"Ann", "240", "5", "End"}, {lines(47), lines(69), lines(73), lines(74)})
        ' 75 lines, indices 0 to 74, so nothing follows End.
        Assert.Equal(75, lines.Length)
    End Sub

    <Fact>
    Public Sub SwordfishBackupWritesTheRegistryIntoAFile()
        Key("SwordfishIDE\Options\Highlighter").SetValue("FontName", "Courier")
        Key("SwordfishIDE\Options").SetValue("Author", "Ann")
        Key("SwordfishIDE\CodeEx").SetValue("Width", 240)
        Key("SwordfishIDE\Compiler").SetValue("DeleteASM", 1)
        Dim path = IO.Path.Combine(Dir, "s.stp")
        Assert.Equal({"Save As"}, Save("Swordfish", False, path))
        Dim lines = IO.File.ReadAllLines(path)
        Assert.Equal({"""SwordfishIDE"" Setting File", "Highlighter", "0", "Courier"}, lines.Take(4))
        ' Swordfish's layout differs: Author at 34, Width at 59, DeleteASM at 79 and End at 80,
        ' giving 81 lines.
        Assert.Equal({"Ann", "240", "1", "End"}, {lines(34), lines(59), lines(79), lines(80)})
        Assert.Equal(81, lines.Length)
    End Sub

    <Fact>
    Public Sub FirewingBackupWritesTheRegistryIntoAFile()
        Key("FirewingIDE\Options\Highlighter").SetValue("HiFontName", "Courier")
        Key("FirewingIDE\Options").SetValue("Author", "Ann")
        Key("FirewingIDE\Options\CodeFolding").SetValue("sub.Enabled", 1)
        Key("FirewingIDE\CodeEx").SetValue("Width", 240)
        Key("FirewingIDE\Compiler").SetValue("GCCOptimize", "-O2")
        Dim path = IO.Path.Combine(Dir, "f.stp")
        Assert.Equal({"Save As"}, Save("Firewing", False, path))
        Dim lines = IO.File.ReadAllLines(path)
        Assert.Equal({"""FirewingIDE"" Setting File", "Highlighter", "0", "Courier"}, lines.Take(4))
        ' Firewing's CodeFolding value sits at 60, between Author and CodeEx; a text compiler
        ' value is written as it is, and End at 120 gives 121 lines.
        Assert.Equal({"Ann", "1", "240", "-O2", "End"}, {lines(38), lines(60), lines(97), lines(119), lines(120)})
        Assert.Equal(121, lines.Length)
    End Sub
End Class
