' Application-wide handlers that refresh the DevExpress theme name, show unhandled UI-thread
' exception messages in a message box, and set Spanish (Spain) formatting on the startup thread.
Imports DevExpress.Xpf.Core

Imports System.Threading
Imports System.Windows

Partial Public Class Application

    Private Sub OnAppStartup_UpdateThemeName(ByVal sender As Object, ByVal e As StartupEventArgs)
        ApplicationThemeHelper.UpdateApplicationThemeName()
    End Sub
    ''' <summary>
    ''' e.Handled stays False, so after the message the exception still propagates and WPF shuts the
    ''' application down.
    ''' </summary>
    Private Sub App_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        MsgBox(e.Exception.Message)
    End Sub


    Private Sub App_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        ' Only this thread's CurrentCulture changes, so 1234.5 formats as "1234,5" here, while
        ' other threads and CurrentUICulture keep their defaults.
        Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
    End Sub
End Class

