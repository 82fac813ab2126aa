''' <summary>
''' Builds a nag message from daysLeft and shows it when the form loads; a value of -1 means the
''' evaluation has ended, which also disables Proceed. Register starts a registration wizard from
''' the startup folder, passing it this program's path, then closes this form and Form1. Callers set
''' daysLeft and use64bitUnlock before the form loads.
''' </summary>
Public Class nagScreen

    ''' <summary>
    ''' Untyped, so Object; any value other than -1 is shown as the day count.
    ''' </summary>
    Public daysLeft
    Public use64bitUnlock = False

    Private Sub nagScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim nagText As String

        If daysleft = -1 Then
            nagText = "Your Evaluation Period has ended. " & vbCrLf & vbCrLf
        Else
            nagText = "Your software is not registered.  You currently have " & daysleft & " days left in your evaluation period.  "
        End If

        txtNagText.Text = nagText & "Please contact Example Software Ltd. between 8:30AM and 5:00PM EST for an unlocking number. " & vbCrLf & vbCrLf & _
                          "   Phone: 555 010-0100     Fax: 555 010-0199" & vbCrLf & _
                          "   Web: www.examplesoftware.example   Email: support@examplesoftware.example" & vbCrLf & vbCrLf & _
                          "Press Proceed to continue your evaluation or Register to run the Example Registration Wizard."

        If daysleft = -1 Then
            btnProceed.enabled = false
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnProceed.Click
        Me.Close()
    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        ' Shell finds the wizard by a relative name, so the current directory is set to the
        ' program's folder first.
        Environment.CurrentDirectory = Application.StartupPath
        If use64bitUnlock Then
            ' The 64-bit wizard gets the path as a quoted RUN= argument, while the other wizard
            ' gets it bare.
            Shell("regwiz64.exe RUN=""" & Environment.CurrentDirectory & "\wcme.exe""", AppWinStyle.NormalFocus)
        Else
            Shell("regwiz.exe " & Environment.CurrentDirectory & "\wcme.exe", AppWinStyle.NormalFocus)
        End If
        Me.Close()
        Form1.Close()
    End Sub

End Class
