Namespace Library.cmp
''' <summary>
''' Checks for the WebView2 runtime and starts a WebView2 control on it.
''' </summary>
Public Module WebViewRuntime
    ''' <summary>
    ''' True where the WebView2 runtime is installed.
    ''' </summary>
    Public Function IsInstalled() As Boolean
        Try
            Return Microsoft.Web.WebView2.Core.CoreWebView2Environment.GetAvailableBrowserVersionString() IsNot Nothing
        Catch ex As Microsoft.Web.WebView2.Core.WebView2RuntimeNotFoundException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts the control's CoreWebView2; its CoreWebView2InitializationCompleted event follows.
    ''' </summary>
    Public Sub Initialize(ByVal view As Microsoft.Web.WebView2.Wpf.WebView2)
        view.EnsureCoreWebView2Async()
    End Sub
End Module
End Namespace
