' Stand-in for CKRCOMCONTROL.CkrCtrlYmdJP of the company's control library: a text editor for a
' date held as a yyyymmdd Integer (bound through CkrCopy.Target).
Namespace CKRCOMCONTROL

    Public Class CkrCtrlYmdJP
        Inherits TextBox

        Public Sub New()
            MaxLength = 8
            Width = 80
            VerticalContentAlignment = VerticalAlignment.Center
        End Sub

    End Class

End Namespace
