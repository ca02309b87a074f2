''' <summary>
''' Starts the newly placed executable when the button is clicked, then ends this process.
''' </summary>
Public Class Form2
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Call Process.Start(Application.StartupPath & "\TOOL_ALL_IN_ONE.exe")
        End
    End Sub
End Class
