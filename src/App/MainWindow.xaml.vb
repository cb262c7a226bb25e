Imports Library.SharedClass
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Drawing
Imports Library.Common
Imports System.Threading
Imports Library.cmp
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.Wpf
Namespace App
''' <summary>
''' The window hosts a WebView2 control. OnLoaded makes the instance the shared Current and adds it
''' to OpenWindows, so Current refers to the most recently loaded window.
''' </summary>
Public Class MainWindow
    Public StatusText As String = String.Empty
    Public Shared Current As MainWindow
    Private timer As DispatcherTimer
    ''' <summary>
    ''' Whole seconds since the Unix epoch, set whenever the window gets keyboard focus; it stays
    ''' zero until the first focus.
    ''' </summary>
    Private lastFocusTime As Integer = 0

    Public Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

    Public Shared OpenWindows As New System.Collections.ObjectModel.Collection(Of MainWindow)

    Public Sub New()
        InitializeComponent()
        ' NavigateTo needs CoreWebView2, which exists only after this initialization completes, so
        ' the window cannot navigate without the runtime.
        If WebViewRuntime.IsInstalled() Then
            WebViewRuntime.Initialize(WebView)
            AddHandler WebView.CoreWebView2InitializationCompleted, AddressOf WebView_CoreWebView2InitializationCompleted
        End If
    End Sub

    Public Sub OnLoaded(ByVal sender As Object, ByVal e As EventArgs)
        Current = Me
        OpenWindows.Add(Me)
        AddHandler Me.GotKeyboardFocus, Sub(focusSender As Object, focusArgs As KeyboardFocusChangedEventArgs)
                                            UpdateFocusTime()
                                        End Sub
        ' DispatcherTimer ticks run on the UI thread, so Timer_Tick can touch the window directly.
        timer = New DispatcherTimer
        timer.Interval = TimeSpan.FromSeconds(0.8)
        AddHandler timer.Tick, AddressOf Timer_Tick
        timer.Start()
    End Sub

    Private Sub UpdateFocusTime()
        lastFocusTime = CInt(GetUnixTime())
    End Sub

    Private Sub WebView_CoreWebView2InitializationCompleted(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2InitializationCompletedEventArgs)
        ' The host object and the two startup scripts apply to every document created after this
        ' point in this view.
        AddHandler WebView.CoreWebView2.NewWindowRequested, AddressOf CoreWebView2_NewWindowRequested
        WebView.CoreWebView2.Settings.UserAgent = WebView.CoreWebView2.Settings.UserAgent + StringTable.GetString(1787276144) + Library.Common.Info.AppV
        WebView.CoreWebView2.AddHostObjectToScript(StringTable.GetString(1787276103), New ScriptHost())
        WebView.CoreWebView2.AddScriptToExecuteOnDocumentCreatedAsync(StringTable.GetString(1787276115))
        WebView.CoreWebView2.AddScriptToExecuteOnDocumentCreatedAsync(StringTable.GetString(1787276057))
    End Sub

    Public Sub NavigateTo(ByVal url As String)
        WebView.CoreWebView2.Navigate(url)
    End Sub

    Private Sub WebView_NavigationCompleted(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs)

    End Sub

    Private Sub CoreWebView2_NewWindowRequested(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs)
        ' Another site is left to open in its own WebView2 window, which has no host object.
        If Uri.Compare(New Uri(e.Uri), New Uri(WebView.CoreWebView2.Source), UriComponents.SchemeAndServer, UriFormat.Unescaped, StringComparison.OrdinalIgnoreCase) <> 0 Then Return
        e.Handled = True
        WebView.CoreWebView2.Navigate(e.Uri)
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The window, the timer and the tick arguments are handed to a target supplied by
        ' TickHandler, along with a method name string.
        TickHandler.GetInvoker().Invoke(TickHandler.GetTarget(), "DoB]9_8*t:", New Object() {Me, sender, e})
    End Sub

    ''' <summary>
    ''' Converts a 96-DPI value using the vertical DPI of a 1x1 bitmap: at 120 DPI, 10 becomes 12.5,
    ''' which CInt rounds to 12. A failed DPI read returns the value unscaled; a failed bitmap
    ''' returns 1.
    ''' </summary>
    Private Function ScaleForDpi(ByVal value As Integer) As Integer
        Try
            Using img As New Bitmap(1, 1)
                Using g = Graphics.FromImage(img)
                    Try
                        Dim dpi = g.DpiY
                        Return CInt(value * (dpi / 96.0F))
                    Catch
                        Return value
                    End Try
                End Using
            End Using
        Catch
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' CLng rounds fractional seconds to the nearest whole second, so 100.6 seconds gives 101.
    ''' </summary>
    Private Function GetUnixTime() As Long
        Dim dt = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        Return CLng((DateTime.UtcNow - dt).TotalSeconds)
    End Function
End Class
End Namespace
