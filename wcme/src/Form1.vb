Public Class Form1

    Private WithEvents parser As DalroLor

    ' The evaluation runs 30 days from the first start, kept in My.Settings; the nag comes first.
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If My.Settings.FirstStartDate = Nothing Then
            My.Settings.FirstStartDate = Today
            My.Settings.Save()
        End If
        Dim daysLeft = 30 - DateDiff(DateInterval.Day, My.Settings.FirstStartDate, Today)
        Using nag As New nagScreen
            nag.daysLeft = If(daysLeft < 0, -1, daysLeft)
            nag.use64bitUnlock = Environment.Is64BitOperatingSystem
            nag.ShowDialog()
        End Using
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        parser = New DalroLor
        parser.inputFile = txtInputFile.Text
        parser.profile = txtProfile.Text
        parser.outputFile = txtOutputFile.Text
        ' radiusToSyslog compares useConnectTime with "1".
        parser.useConnectTime = If(chkUseConnectTime.Checked, "1", "")

        lblStatus.Text = ""
        ProgressBar1.Value = 0
        If IO.File.Exists(txtInputFile.Text) Then
            ProgressBar1.Maximum = IO.File.ReadAllLines(txtInputFile.Text).Length
        Else
            ProgressBar1.Maximum = 0
        End If
        parser.startParse()
    End Sub

    ' The count takes in the lines an accounting line expands into, so it can pass the file's
    ' line count.
    Private Sub parser_updateProgressBar(ByVal value As Integer) Handles parser.updateProgressBar
        ProgressBar1.Value = Math.Min(value, ProgressBar1.Maximum)
    End Sub

    Private Sub parser_ParseComplete() Handles parser.ParseComplete
        lblStatus.Text = "Parse complete."
    End Sub

End Class
