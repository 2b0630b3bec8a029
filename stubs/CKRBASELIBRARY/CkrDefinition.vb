' Stand-in for CKRBASELIBRARY.CkrDefinition of the company's base library: the enums the program
' names.
Namespace CKRBASELIBRARY

    Public Class CkrDefinition

        Public Enum ENM_PRINT_MODE
            Excel
        End Enum

        Public Enum ENM_GNEGO_CONV
            Gneng_nn年mm月dd日
        End Enum

    End Class

End Namespace
