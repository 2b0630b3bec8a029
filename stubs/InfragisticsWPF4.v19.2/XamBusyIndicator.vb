' Stand-in for the XamBusyIndicator of the third-party control library: shows BusyContent over its
' content while IsBusy is True.
Imports System.Windows.Data

Namespace Infragistics.Controls.Interactions

    Public Enum BusyAnimationStyle
        Fill3BarsAnimation
    End Enum

    Public Class XamBusyIndicator
        Inherits ContentControl

        Public Shared ReadOnly IsBusyProperty As DependencyProperty =
            DependencyProperty.Register("IsBusy", GetType(Boolean), GetType(XamBusyIndicator))

        Public Shared ReadOnly BusyContentProperty As DependencyProperty =
            DependencyProperty.Register("BusyContent", GetType(Object), GetType(XamBusyIndicator))

        Public Property IsBusy As Boolean
            Get
                Return CBool(GetValue(IsBusyProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsBusyProperty, value)
            End Set
        End Property

        Public Property BusyContent As Object
            Get
                Return GetValue(BusyContentProperty)
            End Get
            Set(value As Object)
                SetValue(BusyContentProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' AnimationStyle here is a plain property that nothing reads, so it changes nothing on
        ''' screen, unlike the library, where it picks the busy animation.
        ''' </summary>
        Public Property AnimationStyle As BusyAnimationStyle

        Public Sub New()
            Dim fefGrid As New FrameworkElementFactory(GetType(Grid))
            fefGrid.AppendChild(New FrameworkElementFactory(GetType(ContentPresenter)))
            Dim fefBusy As New FrameworkElementFactory(GetType(ContentPresenter))
            fefBusy.SetBinding(ContentPresenter.ContentProperty, New Binding("BusyContent") With {.RelativeSource = RelativeSource.TemplatedParent})
            fefBusy.SetBinding(VisibilityProperty, New Binding("IsBusy") With {.RelativeSource = RelativeSource.TemplatedParent, .Converter = New BooleanToVisibilityConverter})
            fefBusy.SetValue(HorizontalAlignmentProperty, HorizontalAlignment.Center)
            fefBusy.SetValue(VerticalAlignmentProperty, VerticalAlignment.Center)
            fefGrid.AppendChild(fefBusy)
            Template = New ControlTemplate(GetType(XamBusyIndicator)) With {.VisualTree = fefGrid}
        End Sub

    End Class

End Namespace
