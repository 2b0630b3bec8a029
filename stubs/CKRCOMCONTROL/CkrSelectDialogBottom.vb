' Stand-in for CKRCOMCONTROL.CkrSelectDialogBottom of the company's control library: the OK and
' Cancel buttons at the foot of a selection dialog.
Namespace CKRCOMCONTROL

    Public Class CkrSelectDialogBottom
        Inherits StackPanel

        Public Event OnOkClick As RoutedEventHandler
        Public Event OnCancelClick As RoutedEventHandler

        Public Sub New()
            Orientation = Orientation.Horizontal
            HorizontalAlignment = HorizontalAlignment.Right
            Dim btnOk As New Button With {.Content = "OK", .Width = 90, .Margin = New Thickness(5, 15, 5, 15)}
            Dim btnCancel As New Button With {.Content = "キャンセル", .Width = 90, .Margin = New Thickness(5, 15, 10, 15)}
            AddHandler btnOk.Click, Sub(sender, e) RaiseEvent OnOkClick(Me, e)
            AddHandler btnCancel.Click, Sub(sender, e) RaiseEvent OnCancelClick(Me, e)
            Children.Add(btnOk)
            Children.Add(btnCancel)
        End Sub

    End Class

End Namespace
