Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Library.Common
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Namespace App.Updater
Partial Public NotInheritable Class UpdateWindow

    ''' <summary>
    ''' Checks a server for a newer release and, when one is offered, downloads and launches it.
    ''' Window_Loaded shows the running version and starts FetchRelease, which sends the request,
    ''' parses the JSON reply and either stores the download link and enables the button or disables
    ''' it. dlLink is the shared state: FetchRelease sets it and StartDownload reads it, so a
    ''' download only has a link after a successful fetch. When the download completes, the button
    ''' is re-enabled, and then either the error is shown or the file is started and the application
    ''' shuts down.
    ''' </summary>
    Private _serverVer As String = "https://files.example/Office/Ver.txt" & Info.AppV
    Private dlLink As String = String.Empty
    Private downloadUrl As String = String.Empty
    Private downFileName As String = String.Empty
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' FetchRelease is not awaited, so the window finishes loading while the request is still
    ''' running.
    ''' </summary>
    Private Async Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Me.InitializeComponent()
        VersionLabel.Content = "" & Info.AppV
        FetchRelease()
    End Sub

    Private Async Sub FetchRelease()
        ServicePointManager.Expect100Continue = True
        ' This assignment replaces the process-wide protocol setting, so every later
        ' ServicePointManager connection in the process uses TLS 1.2 only.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim request As WebRequest = WebRequest.Create(New Uri(_serverVer))
        request.Credentials = CredentialCache.DefaultCredentials
        ' The header value is stored Base64-encoded in the ini file. A malformed value makes
        ' FromBase64String throw here, before the Try, so the catch below does not handle it.
        Dim token As String = Encoding.Default.GetString(Convert.FromBase64String(IniFile.ReadIniString("", "", String.Empty, String.Empty, String.Empty)))
        request.Headers.Add("", token)
        Try
            Using response As WebResponse = Await request.GetResponseAsync()
                Using responseStream As Stream = response.GetResponseStream()
                    Using reader As New StreamReader(responseStream)
                        Dim releaseInfo As JObject
                        Dim content As String = Await reader.ReadToEndAsync()
                        releaseInfo = JObject.Parse(content)
                        ' The reply field must parse as a number. A value of 0 offers the
                        ' download, any other number disables the button, and non-numeric text
                        ' throws an InvalidCastException that the catch below handles.
                        If CDbl(releaseInfo("").ToString()) = 0 Then
                            Dispatcher.Invoke(Sub()
                                                  dlLink = releaseInfo("").ToString()
                                                  ChangelogBox.Text = releaseInfo("").ToString()
                                                  ProgressLabel.Content = releaseInfo("").ToString()
                                                  DownloadButton.IsEnabled = True
                                              End Sub)
                        Else
                            Dispatcher.Invoke(Sub()
                                                  ProgressLabel.Content = releaseInfo("").ToString()
                                                  ChangelogBox.Text = releaseInfo("").ToString()
                                                  DownloadButton.Content = ""
                                                  DownloadButton.IsEnabled = False
                                              End Sub)
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' A failure in the request, the read, the parse or the cast ends here, with the button
            ' left disabled and the exception text shown.
            DownloadButton.Content = ""
            ChangelogBox.Text = "" & ex.ToString()
            DownloadButton.IsEnabled = False
        End Try
    End Sub

    Private Sub StartDownload()
        ' Random.Next excludes its upper bound, so the number is between 10000 and 999998, and
        ' each click picks a fresh file name.
        Dim number As Integer = New Random().Next(10000, 999999)
        downFileName = "" & number & ""
        Dim client As New WebClient()
        client.Headers.Add("", "")
        client.Headers.Add("", "")
        client.Headers.Add("", "")
        client.Headers.Add("", "")
        client.Headers.Add("", "")
        downloadUrl = dlLink
        AddHandler client.DownloadProgressChanged, AddressOf Client_DownloadProgressChanged
        AddHandler client.DownloadFileCompleted, AddressOf Client_DownloadFileCompleted
        ' DownloadFileAsync returns at once; the two handlers attached above report progress and
        ' completion.
        client.DownloadFileAsync(New Uri(downloadUrl), IniFile.EnsureDataFolder() & downFileName)
    End Sub

    Private Sub Client_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
        ProgressLabel.Content = String.Format("", e.ProgressPercentage)
    End Sub

    Private Sub Client_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs)
        ' The button is re-enabled before the error check, so a failed download can be retried.
        DownloadButton.IsEnabled = True
        If e.Error IsNot Nothing Then
            System.Windows.Forms.MessageBox.Show("" & e.Error.Message)
            Return
        End If
        ProgressLabel.Content = ""
        ' The new file is started first and the application exits right after.
        Process.Start(New ProcessStartInfo() With {.FileName = IniFile.EnsureDataFolder() & downFileName, .Verb = ""})
        Application.Current.Shutdown()
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

    Private Sub DownloadButton_Click(sender As Object, e As RoutedEventArgs)
        ' Disabling the button first stops a second click from starting a parallel download.
        DownloadButton.IsEnabled = False
        StartDownload()
    End Sub

End Class
End Namespace
