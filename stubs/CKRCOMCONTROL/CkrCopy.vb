' Stand-in for CKRCOMCONTROL.CkrCopy of the company's control library: Target binds an editor's
' text two-way to the DataContext property of that name; Value is the enum value a RadioButton
' stands for.
Imports System.Windows.Data

Namespace CKRCOMCONTROL

    Public Class CkrCopy

        Public Shared ReadOnly TargetProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Target", GetType(String), GetType(CkrCopy), New PropertyMetadata(Nothing, AddressOf OnTargetChanged))

        Public Shared Function GetTarget(ByVal element As DependencyObject) As String
            Return CStr(element.GetValue(TargetProperty))
        End Function

        Public Shared Sub SetTarget(ByVal element As DependencyObject, ByVal value As String)
            element.SetValue(TargetProperty, value)
        End Sub

        Private Shared Sub OnTargetChanged(ByVal element As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            BindingOperations.SetBinding(element, TextBox.TextProperty, New Binding(CStr(e.NewValue)) With {.Mode = BindingMode.TwoWay})
        End Sub

        Public Shared ReadOnly ValueProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Value", GetType(Object), GetType(CkrCopy))

        Public Shared Function GetValue(ByVal element As DependencyObject) As Object
            Return element.GetValue(ValueProperty)
        End Function

        Public Shared Sub SetValue(ByVal element As DependencyObject, ByVal value As Object)
            element.SetValue(ValueProperty, value)
        End Sub

    End Class

End Namespace
