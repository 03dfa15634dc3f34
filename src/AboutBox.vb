''' <summary>
''' Help > About: the program's name, version and release date beside the logo.
''' </summary>
Friend Class AboutBox
    Inherits Form

    ''' <summary>
    ''' Builds the whole dialog in code, with the logo on the left, the text on the right and OK
    ''' below; when shown modally, the OK button's DialogResult closes the form.
    ''' </summary>
    Public Sub New()
        Dim logo As New PictureBox With {.Image = My.Resources.FEMModelAnalyzer.valvovex_logo_new, .SizeMode = PictureBoxSizeMode.Zoom, .Bounds = New Rectangle(12, 12, 100, 100)}
        ' Version and release date are read from MainFEMAnalyser each time a box is constructed,
        ' and the date uses the current culture's short format.
        Dim info As New Label With {.Bounds = New Rectangle(124, 12, 260, 100), .Text = "FEMAG Model Analyzer" & vbCrLf & "Version " & MainFEMAnalyser.FEMVersion & vbCrLf & "Release Date " & MainFEMAnalyser.ReleaseDate.ToShortDateString}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(309, 124)}
        Me.Text = "About FEMAG Model Analyzer"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(396, 160)
        ' Lets the Enter key press OK.
        Me.AcceptButton = ok
        Me.Controls.AddRange(New Control() {logo, info, ok})
    End Sub
End Class
