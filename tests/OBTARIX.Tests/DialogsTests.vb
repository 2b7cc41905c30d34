Imports System.IO
Imports OBTARIX.CommonDialogs

''' <summary>
''' The Open and Save dialogs through the comdlg32/user32 stand-in: each test writes what the
''' user types into a file that COMDLG_ANSWERS names.
''' </summary>
Public Class DialogsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named from a fresh GUID, so
    ''' repeated or parallel runs never read each other's files.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "obtarix-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. a.txt and b.txt
    ''' give the existence checks and the multi-selection real files to find.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_dir)
        File.WriteAllText(Path.Combine(_dir, "a.txt"), "a")
        File.WriteAllText(Path.Combine(_dir, "b.txt"), "b")
    End Sub

    ''' <summary>
    ''' The variable is cleared before the folder goes, so a later test cannot follow it to a
    ''' deleted answers file. The recursive delete also removes every answers file written here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("COMDLG_ANSWERS", Nothing)
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Writes one answer per line to a new uniquely named file and points COMDLG_ANSWERS at it.
    ''' Each ShowDialog takes the next line, and calling this again switches to a fresh list.
    ''' </summary>
    Private Sub Answers(ByVal ParamArray lines() As String)
        Dim file As String = Path.Combine(_dir, "answers-" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllLines(file, lines)
        Environment.SetEnvironmentVariable("COMDLG_ANSWERS", file)
    End Sub

    <Fact>
    Public Sub OpenReturnsTheTypedFileAndRunsTheHooks()
        Answers("a.txt")
        Using dlg As New OpenFileDialogEx()
            dlg.InitialDirectory = _dir
            dlg.Filter = "Text (*.txt)|*.txt"
            Dim seen As New List(Of String)
            Dim panel As New Label()
            AddHandler dlg.InitFileDialog,
                Sub(s, e)
                    ' The size is captured first so the growth caused by SetDialogSpace can be
                    ' measured.
                    Dim before As Size = dlg.Size
                    Dim bar As Rectangle = e.GetControlRect(FileDialogControl.Toolbar)
                    e.SetDialogSpace(DialogSpace.Right, 180)
                    seen.Add("wider by " & (dlg.Size.Width - before.Width).ToString())
                    e.SetControlText(FileDialogControl.BtnOk, "&Take")
                    seen.Add(e.GetControlText(FileDialogControl.BtnOk))
                    seen.Add(e.GetControlText(FileDialogControl.LblFile))
                    ' The panel sits 8 pixels right of the toolbar. With the toolbar at X=390 and
                    ' Width=160, Right is 550, so the panel lands at X=558, which is checked
                    ' below.
                    e.AddControl(panel, bar.Right + 8, bar.Y)
                    seen.Add("toolbar " & bar.ToString())
                End Sub
            AddHandler dlg.FolderChanged, Sub(s, e) seen.Add("folder " & e.FolderPath)
            AddHandler dlg.FilesSelected, Sub(s, e) seen.Add("selected " & e.FileName)

            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            Assert.Equal(Path.Combine(_dir, "a.txt"), dlg.FileName)
            Assert.Equal({Path.Combine(_dir, "a.txt")}, dlg.FileNames)
            ' The order matters: every init-hook entry comes first, then the folder change, then
            ' the selection.
            Assert.Equal({"wider by 180", "&Take", "File &name:", "toolbar {X=390,Y=6,Width=160,Height=26}",
                          "folder " & _dir, "selected " & Path.Combine(_dir, "a.txt")}, seen.ToArray())
            Assert.Equal(New Point(558, 6), panel.Location)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyLineOrNoLineLeftIsCancel()
        ' The first show reads the empty line and cancels, leaving FileName as "keep". The second
        ' reads b.txt. The third finds no line left and cancels again.
        Answers("", "b.txt")
        Using dlg As New OpenFileDialogEx()
            dlg.InitialDirectory = _dir
            dlg.FileName = "keep"
            Assert.Equal(DialogResult.Cancel, dlg.ShowDialog())
            Assert.Equal("keep", dlg.FileName)
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            Assert.Equal(Path.Combine(_dir, "b.txt"), dlg.FileName)
            Assert.Equal(DialogResult.Cancel, dlg.ShowDialog())
        End Using
    End Sub

    <Fact>
    Public Sub MultiSelectionJoinsTheFolderWithEachName()
        ' Quoted names separated by spaces make a multi-selection. Each name is joined with the
        ' folder, and FileName is the first of them.
        Answers("""a.txt"" ""b.txt""")
        Using dlg As New OpenFileDialogEx()
            dlg.InitialDirectory = _dir
            dlg.AllowMultiSelect = True
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            Assert.Equal({Path.Combine(_dir, "a.txt"), Path.Combine(_dir, "b.txt")}, dlg.FileNames)
            Assert.Equal(Path.Combine(_dir, "a.txt"), dlg.FileName)

            ' Names that together pass 256 characters.
            Dim names() As String = {New String("x"c, 100) & ".txt", New String("y"c, 100) & ".txt", New String("z"c, 100) & ".txt"}
            ' Each name is 104 characters, so the answer line is 3×104 + 6 quotes + 2 spaces = 320
            ' characters. All three paths must still come back whole.
            Answers(String.Join(" ", names.Select(Function(n) """" & n & """")))
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            Assert.Equal(names.Select(Function(n) Path.Combine(_dir, n)).ToArray(), dlg.FileNames)
        End Using
    End Sub

    <Fact>
    Public Sub TopSpaceShiftsTheFileNameBoxEachTimeTheDialogShows()
        ' One answer per show, because the hook runs on each ShowDialog.
        Answers("a.txt", "a.txt")
        Using dlg As New OpenFileDialogEx()
            dlg.InitialDirectory = _dir
            Dim shifts As New List(Of Integer)
            AddHandler dlg.InitFileDialog,
                Sub(s, e)
                    Dim box As Rectangle = e.GetControlRect(FileDialogControl.CboFile)
                    Dim label As Rectangle = e.GetControlRect(FileDialogControl.LblFile)
                    e.SetDialogSpace(DialogSpace.Top, 40)
                    ' Each shift is measured from the rectangle read before SetDialogSpace.
                    ' Getting 40 on both shows, {40,40,40,40}, means the top space does not pile
                    ' up across shows.
                    shifts.Add(e.GetControlRect(FileDialogControl.CboFile).Y - box.Y)
                    shifts.Add(e.GetControlRect(FileDialogControl.LblFile).Y - label.Y)
                End Sub
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            Assert.Equal({40, 40, 40, 40}, shifts.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub FileMustExistRefusesAMissingFile()
        ' With CheckFileExist set, the missing name is refused and the show cancels. After the
        ' flag is cleared, the same name on the second line is accepted.
        Answers("missing.txt", "missing.txt")
        Using dlg As New OpenFileDialogEx()
            dlg.InitialDirectory = _dir
            dlg.CheckFileExist = True
            Assert.Equal(DialogResult.Cancel, dlg.ShowDialog())
            dlg.CheckFileExist = False
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
        End Using
    End Sub

    <Fact>
    Public Sub SaveAddsTheDefaultExtension()
        ' "report" has no extension, so DefaultExt supplies ".txt". "sub/report.csv" names a
        ' subfolder that does not exist under the folder, so CheckPathExist makes that show
        ' cancel.
        Answers("report", "sub/report.csv")
        Using dlg As New SaveFileDialogEx()
            dlg.InitialDirectory = _dir
            dlg.DefaultExt = "txt"
            ' Title already reads "Save" before any show.
            Assert.Equal("Save", dlg.Title)
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            Assert.Equal(Path.Combine(_dir, "report.txt"), dlg.FileName)
            dlg.CheckPathExist = True
            Assert.Equal(DialogResult.Cancel, dlg.ShowDialog())
        End Using
    End Sub

End Class
