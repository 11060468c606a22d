''' <summary>
''' The rules that the jobs rest on, for each IDE: the file check, the programmer section and the
''' missing keys. The index given with an IDE is the line of its programmer section.
''' </summary>
Public Class RuleTests
    Inherits Ui

    <Theory>
    <InlineData("Proton", 42, "Option")>
    <InlineData("Proton", 75, "1")>
    <InlineData("Swordfish", 58, "Code")>
    <InlineData("Swordfish", 81, "1")>
    <InlineData("Firewing", 57, "Folding")>
    <InlineData("Firewing", 121, "1")>
    Public Sub LoadRefusesAWrongLabelOrCountAndChangesNothing(ide As String, line As Integer, text As String)
        Dim lines = Sample(ide)
        lines(line) = text
        Assert.Equal({"Open File", "ERROR"}, Load(ide, WriteFile("bad.stp", lines)))
        ' The tree was deleted before the test, so its absence shows the check finishes before
        ' anything is written to the registry.
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\MecaniqueUK"))
    End Sub

    <Theory>
    <InlineData("Proton", 74)>
    <InlineData("Swordfish", 80)>
    <InlineData("Firewing", 120)>
    Public Sub LoadWithoutProgrammerSectionKeepsTheProgrammerKeys(ide As String, section As Integer)
        Key(ide & "IDE\AvailableProgrammer").SetValue("Count", 5)
        Key(ide & "IDE\CurrentProgrammer").SetValue("DisplayName", "Mine")
        Dim lines = Sample(ide).Take(section).Concat({"End"}).ToArray()
        lines(3) = "Courier"
        Assert.Equal({"Open File"}, Load(ide, WriteFile("short.stp", lines)))
        Assert.Equal("Courier", Key(ide & "IDE\Options\Highlighter").GetValue(If(ide = "Firewing", "HiFontName", "FontName")))
        ' The programmer keys set beforehand survive because WriteRegX restores that section only
        ' when the file has one.
        Assert.Equal(Of Object)(5, Key(ide & "IDE\AvailableProgrammer").GetValue("Count"))
        Assert.Equal("Mine", Key(ide & "IDE\CurrentProgrammer").GetValue("DisplayName"))
    End Sub

    <Theory>
    <InlineData("Proton")>
    <InlineData("Swordfish")>
    <InlineData("Firewing")>
    Public Sub BackupWithoutKeysSaysSoAndWritesNoFile(ide As String)
        Dim path = IO.Path.Combine(Dir, "none.stp")
        ' With no keys at all ReadRegX fails, so the error box is the only window and the Save As
        ' dialog never opens.
        Assert.Equal({"ERROR"}, Save(ide, True, path))
        Assert.False(IO.File.Exists(path))
    End Sub

    <Theory>
    <InlineData("Proton", 74)>
    <InlineData("Swordfish", 80)>
    <InlineData("Firewing", 120)>
    Public Sub BackupHoldsTheProgrammersOnlyWithTheBoxOn(ide As String, section As Integer)
        Dim lines = Sample(ide)
        Load(ide, WriteFile("in.stp", lines))
        Dim withBox = IO.Path.Combine(Dir, "with.stp")
        Dim withoutBox = IO.Path.Combine(Dir, "without.stp")
        Save(ide, True, withBox)
        Save(ide, False, withoutBox)
        ' Loading the sample and saving it again gives the same lines with the box on, and with it
        ' off the lines before the section plus End.
        Assert.Equal(lines, IO.File.ReadAllLines(withBox))
        Assert.Equal(lines.Take(section).Concat({"End"}), IO.File.ReadAllLines(withoutBox))
    End Sub

    <Theory>
    <InlineData("Proton", 74)>
    <InlineData("Swordfish", 80)>
    <InlineData("Firewing", 120)>
    Public Sub BackupWithAProgrammerCountOf0LoadsAgain(ide As String, section As Integer)
        ' Keeps the programmer section label, then a count of 0 and End, so an empty programmer
        ' list must survive a save and load again.
        Dim lines = Sample(ide).Take(section + 1).Concat({"0", "End"}).ToArray()
        Assert.Equal({"Open File"}, Load(ide, WriteFile("zero.stp", lines)))
        Dim path = IO.Path.Combine(Dir, "back.stp")
        Save(ide, True, path)
        Assert.Equal(lines, IO.File.ReadAllLines(path))
        Assert.Equal({"Open File"}, Load(ide, path))
        Assert.Equal(Of Object)(0, Key(ide & "IDE\AvailableProgrammer").GetValue("Count"))
    End Sub
End Class
