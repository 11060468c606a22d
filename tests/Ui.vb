' The modules share MyVar and the registry is one per user, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives FormMain as a user would: picks an IDE, clicks a button and answers the dialogs that
''' follow. Every test starts from a registry without HKCU\Software\MecaniqueUK.
''' </summary>
Public MustInherit Class Ui
    Implements IDisposable

    Protected ReadOnly Form As New FormMain
    Protected ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "rwsetting-tests")

    Protected Sub New()
        ' Mono keeps every registry key that it has opened in a cache keyed by its path, and a
        ' cached key outlives its deletion; so the cache is emptied first, as a new process finds it.
        Dim handler = GetType(Registry).Assembly.GetType("Microsoft.Win32.KeyHandler")
        If handler IsNot Nothing Then
            SyncLock handler
                For Each field In {"dir_to_handler", "key_to_handler"}
                    CType(handler.GetField(field, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Hashtable).Clear()
                Next
            End SyncLock
        End If
        Registry.CurrentUser.DeleteSubKeyTree("Software\MecaniqueUK", False)
        If IO.Directory.Exists(Dir) Then IO.Directory.Delete(Dir, True)
        IO.Directory.CreateDirectory(Dir)
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub

    ' The shipped sample file of an IDE (Proton, Swordfish or Firewing), two programmers in it.
    Protected Shared Function Sample(ide As String) As String()
        Return IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", ide.ToLower() & ".stp"))
    End Function

    Protected Function WriteFile(name As String, lines As IEnumerable(Of String)) As String
        Dim path = IO.Path.Combine(Dir, name)
        IO.File.WriteAllLines(path, lines)
        Return path
    End Function

    ' Clicks Load from file for the IDE and opens the file; returns the titles of the windows shown.
    Protected Function Load(ide As String, path As String) As List(Of String)
        Choose(ide)
        Return Answer(Form.ButtonLoad, path)
    End Function

    ' Clicks Save to file for the IDE into the file name; returns the titles of the windows shown.
    Protected Function Save(ide As String, withProgrammers As Boolean, path As String) As List(Of String)
        Choose(ide)
        Form.CheckBoxProgrammers.Checked = withProgrammers
        Return Answer(Form.ButtonSave, path)
    End Function

    Private Sub Choose(ide As String)
        CType(Form.Controls("RadioButton" & ide), RadioButton).Checked = True
    End Sub

    ' Clicks the button; a timer answers each dialog that opens: a file dialog gets the path, a
    ' message box its OK.
    Private Function Answer(button As Button, path As String) As List(Of String)
        Dim titles As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim top = Application.OpenForms(Application.OpenForms.Count - 1)
                If top Is Form OrElse top.AcceptButton Is Nothing Then Return
                If top.Text = "Open File" OrElse top.Text = "Save As" Then
                    If top.ActiveControl Is Nothing Then Return
                    top.ActiveControl.Text = path
                End If
                titles.Add(top.Text)
                CType(top.AcceptButton, Button).PerformClick()
            End Sub
        timer.Start()
        button.PerformClick()
        timer.Stop()
        timer.Dispose()
        Return titles
    End Function

    ' A key under HKCU\Software\MecaniqueUK, created if missing. Its path is spelt as the modules
    ' spell theirs, with doubled backslashes, so that under Mono it is the same cached key.
    Protected Shared Function Key(path As String) As RegistryKey
        Return Registry.CurrentUser.CreateSubKey(("Software\MecaniqueUK\" & path).Replace("\", "\\"))
    End Function
End Class
