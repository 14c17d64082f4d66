' Lets the user build a list of AVI or other files, either picked directly or gathered recursively
' from a folder by a search pattern, and plays the selected one in an embedded Windows Media
' Player control. Selecting a list entry calls Start, which uses isBusy to guard StartProcessing.
' Two parallel arrays hold each entry's full path and directory, offset by one from the list
' indexes. The folder and filter are restored from My.Settings on load and saved on close or quit.
Option Explicit On
Imports System
Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Set while a file is being added, a folder is being scanned or the selected file is loading,
    ''' so other handlers return early. Closing the form during that time is refused and turns into
    ''' a cancel request.
    ''' </summary>
    Private isBusy As Boolean
    Private isCancelled As Boolean
    Private isProcessed As Boolean

    Private dirName2 As String
    Private filter2 As String
    ''' <summary>
    ''' Holds one more element than the list has items. Index 0 is never filled, and list item k is
    ''' stored at k+1. directoryNames uses the same layout.
    ''' </summary>
    Private filePaths As String() = {}
    Private directoryNames As String() = {}

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Show()
        Me.Focus()
        If System.Diagnostics.Debugger.IsAttached Then Button2.Enabled = True

        dirName2 = My.Settings.dirName
        filter2 = My.Settings.filter
        TextBox2.Text = filter2
    End Sub
    Private Sub Form1_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If isBusy Then
            isCancelled = True
            ' The close is refused rather than waited on. The recursive scan sees isCancelled at
            ' its next DoEvents and stops, and the user can then close again.
            e.Cancel = True
            Exit Sub
        End If

        SaveSettings()
    End Sub

    Private Sub btnAddfile_Click(sender As Object, e As EventArgs) Handles btnAddfile.Click
        If isBusy Then Return
        OpenFileDialog1.Filter = "AVI movie|*.avi|All files|*.*"
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            isBusy = True
            addFiles(OpenFileDialog1.FileNames)
            isBusy = False
        End If
    End Sub
    Private Sub btnClearfiles_Click(sender As Object, e As EventArgs) Handles btnClearfiles.Click
        If isBusy Then Return
        If lstFiles.Items.Count > 0 Then
            If MessageBox.Show("Do you want to clear the list?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                lstFiles.Items.Clear()
                ' A bound of -1 gives zero-length arrays, which puts the layout back to the state
                ' addFiles expects for an empty list.
                ReDim filePaths(-1), directoryNames(-1)
                ToolStripStatusLabel1.Text = ""
            End If
        End If
    End Sub

    Private Sub btnFromfolder_Click(sender As Object, e As EventArgs) Handles btnFromfolder.Click
        If isBusy Then Return

        With FolderBrowserDialog1
            .SelectedPath = dirName2
            If .ShowDialog = DialogResult.OK Then
                dirName2 = .SelectedPath
                LoadFilesFromFolder(dirName2)
            End If
        End With
    End Sub
    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        callWebsite("https://help.example/aviview.html")
    End Sub
    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        If MessageBox.Show("Do you want to exit the application?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            SaveSettings()
            Application.Exit()
        End If
    End Sub
    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        isCancelled = True
        If isProcessed Then btnStop.Enabled = False
        ProgressBar1.Visible = False
        btnStop.Enabled = False
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Used during testing
        If lstFiles.SelectedIndex = -1 Then Exit Sub
        Try
            ' The +1 converts the list index to the one-based array slot.
            Form2.TextBox1.Text = FileDossier.AVI.viewAVI(filePaths(lstFiles.SelectedIndex + 1))
            Form2.Show()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "File Format", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lstFiles_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseDoubleClick
        If lstFiles.Items.Count = 0 Then Exit Sub
        If e.Button <> MouseButtons.Left Then Return
        Dim vFileToOpen = filePaths(lstFiles.SelectedIndex + 1)
        Diagnostics.Process.Start(vFileToOpen)
    End Sub
    Private Sub lstFiles_MouseMove(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseMove
        Dim index = lstFiles.IndexFromPoint(e.Location)
        If index = -1 Then Exit Sub
        If index >= lstFiles.Items.Count Then Exit Sub

        ' SetToolTip is called only when the directory differs, so moving within the same item
        ' leaves the tooltip alone.
        If ToolTip1.GetToolTip(lstFiles) <> directoryNames(index + 1) Then
            ToolTip1.SetToolTip(lstFiles, directoryNames(index + 1))
        End If
    End Sub
    Private Sub lstFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFiles.SelectedIndexChanged
        ' Any selection change, including one made by keyboard, loads and plays the selected file.
        Start()
    End Sub

    Private Sub ToolStripMenuItem5_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem5.Click
    End Sub

    Private Sub Start()
        If isBusy Then Return
        If lstFiles.Items.Count = 0 Then
            MessageBox.Show("Please add files.", "Add files", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        isBusy = True
        isProcessed = True
        StartProcessing()
        isProcessed = False
        isBusy = False
    End Sub
    Private Sub StartProcessing()
        ' When nothing is selected, SelectedIndex is -1 and this gives 0. With an empty list,
        ' filePaths has length 0, so the range check rejects it.
        Dim vIndex = lstFiles.SelectedIndex + 1 ' Adjust index for filePaths array
        If vIndex < 0 OrElse vIndex >= filePaths.Length Then
            MessageBox.Show("Invalid selection.")
            Exit Sub
        End If

        Dim vFileSelected = filePaths(vIndex)
        If Not My.Computer.FileSystem.FileExists(vFileSelected) Then
            MessageBox.Show("File Not Found: " & vFileSelected)
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        AxWindowsMediaPlayer1.URL = ""
        ToolStripStatusLabel1.Text = ""
        ' Lets the cleared player and status label repaint before the file reads below block the
        ' UI thread.
        Application.DoEvents()

        ' File info
        Dim vFileInfo = New FileInfo(vFileSelected)
        Dim vExt = vFileInfo.Extension.ToLower.TrimStart("."c)
        Dim vFileSize = vFileInfo.Length

        Dim MyFileS = IO.File.ReadAllText(vFileSelected)
        Dim MyFileB As Byte() = IO.File.ReadAllBytes(vFileSelected)

        If vExt = "avi" Then
            AxWindowsMediaPlayer1.Visible = True
            AxWindowsMediaPlayer1.URL = vFileSelected
        End If

        ToolStripStatusLabel1.Text = String.Format("{0};  {1}", vFileSelected, vFileSize)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub HandleImageLoadError(ByVal filePath As String, ByVal ex As Exception)
        ToolStripStatusLabel1.Text = "Error loading image: " & filePath
        MessageBox.Show("Error loading image: " & ex.Message)
    End Sub

    Private Sub addFiles(TfileNames As String())
        Try
            ' Starts at the current item count so that new paths go after the existing ones. For
            ' example, adding two files to an empty list first grows the arrays to length 2 with
            ' the path at 1, then to length 3 with the path at 2.
            Dim i = lstFiles.Items.Count
            For Each vFileName In TfileNames
                ' Paths already in the list are skipped, so picking the same file twice or
                ' rescanning a folder adds no duplicates.
                If filePaths.Contains(vFileName) Then Continue For
                Dim vFileInfo = New FileInfo(vFileName)
                ReDim Preserve filePaths(i + 1)
                ReDim Preserve directoryNames(i + 1)
                filePaths(i + 1) = vFileName
                directoryNames(i + 1) = vFileInfo.DirectoryName

                lstFiles.Items.Add(vFileInfo.Name)
                i += 1
            Next
        Catch
        End Try
    End Sub
    Private Sub callWebsite(Url As String)
        Try
            Process.Start(Url)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Could not open website", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub LoadFilesFromFolder(folderPath As String)
        ' A subfolder's call finds isBusy set and leaves the reset below to the first call.
        Dim isSubfolder = isBusy
        Try
            ProgressBar1.Visible = True
            btnStop.Enabled = True
            isBusy = True
            isCancelled = False
            ' The text box value is used as the Directory.GetFiles search pattern and is also kept
            ' for SaveSettings.
            filter2 = TextBox2.Text

            ' Load files in the current folder
            addFiles(Directory.GetFiles(folderPath, filter2))

            ' Recursively load files from subfolders
            For Each subdir In Directory.GetDirectories(folderPath)
                ' Keeps the form responsive between subfolders, so the Stop button and form
                ' closing can set isCancelled during the scan.
                Application.DoEvents()
                If isCancelled Then Exit For 'Cancel loading files
                LoadFilesFromFolder(subdir) ' Call the function recursively
            Next
        Catch ex As Exception
            ' Handle any exceptions that occur during the recursive call
        Finally
            ' Only the outermost call hides the progress bar and clears isBusy, so nested calls do
            ' not release the busy state while the scan is still running.
            If Not isSubfolder Then
                ProgressBar1.Visible = False
                btnStop.Enabled = False
                isBusy = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Called both when the form closes and when the user quits, so the folder and the current text
    ''' box filter persist between runs.
    ''' </summary>
    Private Sub SaveSettings()
        My.Settings.dirName = dirName2
        filter2 = TextBox2.Text
        My.Settings.filter = filter2
        My.Settings.Save()
    End Sub

End Class
