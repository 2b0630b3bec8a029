' Stand-in for the XamMaskedEditor and XamTextEditor of the third-party editor library: plain text
' boxes with the members the dialog sets.
Namespace Infragistics.Windows.Editors

    Public Class XamMaskedEditor
        Inherits TextBox

        ''' <summary>The character shown for a position not yet typed; without a mask none is shown.</summary>
        Public Property PromptChar As Char = "_"c

        Public Sub New()
            VerticalContentAlignment = VerticalAlignment.Center
        End Sub

    End Class

    Public Class XamTextEditor
        Inherits TextBox

    End Class

End Namespace
