''' <summary>
''' Shows the two OBTARIX libraries at work: a blinking label, an expander holding a text box,
''' and an Open dialog with a panel of its own that reports the chosen file.
''' </summary>
Public Class Program
    Inherits Form

    Private WithEvents btnOpen As New Button()
    Private lblWarning As New BlinkingLabel()
    Private expander As New UExpander()
    Private lblChosen As New Label()

    Public Sub New()
        Text = "OBTARIX example"
        ClientSize = New Size(420, 260)

        lblWarning.Text = "Nothing chosen yet"
        lblWarning.Bounds = New Rectangle(10, 10, 400, 24)
        lblWarning.Interval = 500
        lblWarning.Blink = True

        expander.CaptionText = "Notes"
        expander.CaptionPosition = ECaptionPosition.Top
        expander.Bounds = New Rectangle(10, 44, 400, 120)
        Dim notes As New TextBox()
        notes.Multiline = True
        notes.Dock = DockStyle.Fill
        notes.Text = "Click the caption to fold this away."
        expander.Controls.Add(notes)

        btnOpen.Text = "&Open..."
        btnOpen.Bounds = New Rectangle(10, 176, 100, 26)
        lblChosen.Bounds = New Rectangle(120, 180, 290, 60)

        Controls.AddRange(New Control() {lblWarning, expander, btnOpen, lblChosen})
    End Sub

    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpen.Click
        Using dlg As New OpenFileDialogEx()
            dlg.Filter = "All files (*.*)|*.*"
            AddHandler dlg.InitFileDialog, AddressOf InitDialog
            AddHandler dlg.FilesSelected, Sub(s, a) lblChosen.Text = "Selected: " & a.FileName
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                lblWarning.Blink = False
                lblWarning.Text = "Chosen: " & dlg.FileName
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Makes room on the right of the dialog and puts a label there, beside the toolbar.
    ''' </summary>
    Private Sub InitDialog(ByVal sender As Object, ByVal e As InitFileDialogEventArgs)
        Dim bar As Rectangle = e.GetControlRect(FileDialogControl.Toolbar)
        e.SetDialogSpace(DialogSpace.Right, 180)
        Dim hint As New Label()
        hint.Text = "Pick any file"
        hint.Size = New Size(160, 20)
        e.AddControl(hint, bar.Right + 8, bar.Y)
        e.SetControlText(FileDialogControl.BtnOk, "&Take")
    End Sub

    Public Shared Sub Main()
        Application.Run(New Program())
    End Sub

End Class
