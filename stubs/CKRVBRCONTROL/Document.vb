' Stand-in for AdvanceSoftware.VBReport.Document of the third-party report engine: the program only
' declares a field of this type.
Namespace AdvanceSoftware.VBReport

    Public Class Document
    End Class

End Namespace
