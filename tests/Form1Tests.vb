''' <summary>
''' Drives Form1's private handlers through reflection on a shown form, using files in fresh temp
''' folders, then checks the file list, status bar, player control, saved filter setting and Form2.
''' CallPrivate finds a non-public instance method by name and invokes it. NewFolder and NewFile
''' make a uniquely named folder and one-byte files, and ShownForm shows Form1 before any handler
''' runs.
''' </summary>
Public Class Form1Tests

    Private Shared Sub CallPrivate(f As Form1, name As String, ParamArray args As Object())
        ' A wrong name makes GetMethod return Nothing and Invoke then fails. An exception thrown
        ' inside the handler arrives wrapped in a TargetInvocationException.
        GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
    End Sub

    Private Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    Private Shared Function NewFile(folder As String, name As String) As String
        Dim file = Path.Combine(folder, name)
        IO.File.WriteAllText(file, "x")
        Return file
    End Function

    Private Shared Function ShownForm() As Form1
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    ' Add files: the code that runs once the OpenFileDialog returns.
    <Fact>
    Public Sub AddFiles_SamePathTwice_ListedOnce()
        Dim file = NewFile(NewFolder(), "a.avi")
        Dim f = ShownForm()
        ' The String array is wrapped in an Object array because a String() passed alone would
        ' become the ParamArray itself, giving addFiles two arguments instead of one array.
        CallPrivate(f, "addFiles", New Object() {New String() {file, file}})
        CallPrivate(f, "addFiles", New Object() {New String() {file}})
        Assert.Equal(New Object() {"a.avi"}, f.lstFiles.Items.Cast(Of Object)().ToArray())
    End Sub

    ' Add files from folder: the code that runs once the FolderBrowserDialog returns.
    <Fact>
    Public Sub LoadFilesFromFolder_ListsFilesMatchingTheFilterInSubfolders()
        Dim folder = NewFolder()
        NewFile(folder, "a.avi")
        NewFile(folder, "b.txt")
        NewFile(Directory.CreateDirectory(Path.Combine(folder, "sub", "deeper")).FullName, "c.avi")
        Dim f = ShownForm()
        f.TextBox2.Text = "*.avi"
        CallPrivate(f, "LoadFilesFromFolder", folder)
        Assert.Equal(New Object() {"a.avi", "c.avi"}, f.lstFiles.Items.Cast(Of Object)().ToArray())
        Assert.False(f.btnStop.Enabled)
    End Sub

    <Fact>
    Public Sub LoadFilesFromFolder_StopAfterTheFirstSubfolder_CancelsTheRest()
        Dim folder = NewFolder()
        For i = 1 To 100
            NewFile(Directory.CreateDirectory(Path.Combine(folder, "d" & i.ToString("000"))).FullName, "m.avi")
        Next
        Dim f = ShownForm()
        f.TextBox2.Text = "*.avi"
        ' This Windows Forms timer ticks only while messages are pumped, so the test depends on
        ' LoadFilesFromFolder letting the message loop run between folders. With 100 subfolders, a
        ' count from 1 to 99 shows that Stop arrived after the first find and before the last.
        Dim timer As New Timer With {.Interval = 1}
        AddHandler timer.Tick, Sub() If f.lstFiles.Items.Count > 0 Then f.btnStop.PerformClick()
        timer.Start()
        CallPrivate(f, "LoadFilesFromFolder", folder)
        timer.Stop()
        Assert.InRange(f.lstFiles.Items.Count, 1, 99)
    End Sub

    <Fact>
    Public Sub SelectingAnItem_ShowsPathAndSizeAndHandsItToThePlayer()
        Dim file = NewFile(NewFolder(), "a.avi")
        Dim f = ShownForm()
        CallPrivate(f, "addFiles", New Object() {New String() {file}})
        f.lstFiles.SelectedIndex = 0
        ' NewFile wrote the single character "x", so the size shown after the path is 1.
        Assert.Equal(file & ";  1", f.ToolStripStatusLabel1.Text)
        Assert.Equal(file, f.AxWindowsMediaPlayer1.URL)
        Assert.True(f.AxWindowsMediaPlayer1.Visible)
    End Sub

    <Fact>
    Public Sub Closing_SavesTheFilterAndClosesTheForm()
        Dim f = ShownForm()
        f.TextBox2.Text = "*.mkv"
        f.Close()
        Assert.True(f.IsDisposed)
        Assert.Equal("*.mkv", Global.AVIView.My.MySettings.Default.filter)
    End Sub

    ' Technical: Button2 is enabled only under a debugger, so its handler is called directly.
    <Fact>
    Public Sub Technical_ShowsTheSelectedFilesReportInForm2()
        Dim file = AVITests.WriteAvi(AVITests.Sample())
        Dim f = ShownForm()
        CallPrivate(f, "addFiles", New Object() {New String() {file}})
        f.lstFiles.SelectedIndex = 0
        CallPrivate(f, "Button2_Click", f.Button2, EventArgs.Empty)
        Dim form2 = Global.AVIView.My.MyProject.Forms.Form2
        Assert.True(form2.Visible)
        Assert.Equal(FileDossier.AVI.viewAVI(file), form2.TextBox1.Text)
    End Sub
End Class
