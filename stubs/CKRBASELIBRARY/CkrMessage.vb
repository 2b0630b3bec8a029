' Stand-in for CKRBASELIBRARY.CkrMessage of the company's base library: message boxes.
Namespace CKRBASELIBRARY

    Public Class CkrMessage

        Public Shared Sub ShowErrorMessage(ByVal ex As Exception, ByVal strTitle As String)
            MessageBox.Show(ex.Message, strTitle, MessageBoxButton.OK, MessageBoxImage.Error)
        End Sub

        Public Shared Sub ShowInfomation(ByVal strMessage As String)
            MessageBox.Show(strMessage, "", MessageBoxButton.OK, MessageBoxImage.Information)
        End Sub

    End Class

End Namespace
