Imports System.Windows
Imports CKRBASELIBRARY
''' <summary>
''' WPF application class. On startup it shows the dialog ObtaRen for the company code, processing
''' month and optional 処理区分 of the command line, then shuts the application down.
''' </summary>
Class Application

    Inherits System.Windows.Application

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Dim intCompCd, intShoriMonth, intShoriKbn As Integer
        If e.Args.Length < 2 OrElse Not Integer.TryParse(e.Args(0), intCompCd) OrElse Not Integer.TryParse(e.Args(1), intShoriMonth) _
            OrElse (e.Args.Length > 2 AndAlso Not Integer.TryParse(e.Args(2), intShoriKbn)) Then
            CkrMessage.ShowInfomation("使い方: OBTAREN.exe <会社コード> <処理月数> [<処理区分>]")
            Shutdown(1)
            Return
        End If

        Try
            Call New ObtaRen(intCompCd, intShoriMonth, intShoriKbn).ShowDialog()
        Catch ex As InvalidOperationException
            ' The constructor has already closed the window (初期値の取得に失敗), so it cannot be shown.
        End Try
        Shutdown()
    End Sub

End Class
