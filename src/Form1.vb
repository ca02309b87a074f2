Imports System.IO
Imports System.ComponentModel
Imports System.Net


''' <summary>
''' Runs only when a marker file sits beside the executable: it downloads the configured address
''' asynchronously to a temporary ".download" file, then on completion swaps that file in for the
''' existing executable, removes the marker and shows Form2; otherwise it shows a message and ends.
''' </summary>
Public Class Form1
    Private WithEvents Downloader As New WebClient
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If File.Exists(Application.StartupPath & "\Version.updater") Then
                Downloader.DownloadFileAsync(New Uri(My.Settings.DownloadAddress), Application.StartupPath & "\TOOL_ALL_IN_ONE.exe.download")

        Else
                MsgBox("Updater is a TOOL ALL IN ONE component!!!")
                End
        End If

    End Sub

    Private Sub Downloader_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles Downloader.DownloadFileCompleted
        If e.Error IsNot Nothing Then
            MsgBox("Download failed: " & e.Error.Message)
            End
        End If
        ' File.Move fails if the target already exists, so the old executable is deleted first.
        File.Delete(Application.StartupPath & "\TOOL_ALL_IN_ONE.exe")
        File.Move(Application.StartupPath & "\TOOL_ALL_IN_ONE.exe.download", Application.StartupPath & "\TOOL_ALL_IN_ONE.exe")
        File.Delete(Application.StartupPath & "\Version.updater")
        Form2.Show()
        Me.Hide()
    End Sub
End Class
