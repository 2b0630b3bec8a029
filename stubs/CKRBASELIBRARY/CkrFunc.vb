' Stand-in for CKRBASELIBRARY.CkrFunc of the company's base library: value conversions, the
' Japanese-era date and the radio-button choice of an enum.
Imports System.Globalization
Imports CKRCOMCONTROL

Namespace CKRBASELIBRARY

    Public Class CkrFunc

        ''' <summary>The default for Nothing, DBNull or a value that does not convert.</summary>
        Public Shared Function CnvCInt(ByVal value As Object, ByVal intDefault As Integer) As Integer
            If value Is Nothing OrElse IsDBNull(value) Then
                Return intDefault
            End If
            Try
                Return CInt(value)
            Catch ex As Exception
                Return intDefault
            End Try
        End Function

        ''' <summary>The default for Nothing, DBNull or a value that does not convert.</summary>
        Public Shared Function CnvCStr(ByVal value As Object, ByVal strDefault As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then
                Return strDefault
            End If
            Try
                Return CStr(value)
            Catch ex As Exception
                Return strDefault
            End Try
        End Function

        ''' <summary>The value (CkrCopy.Value) of the checked RadioButton in the panel, as that enum.</summary>
        Public Shared Function ConvertRadioValueToENUM(ByVal pnlRadio As Panel, ByVal typEnum As Type) As Object
            For Each radButton As RadioButton In pnlRadio.Children.OfType(Of RadioButton)()
                If radButton.IsChecked = True Then
                    Return [Enum].ToObject(typEnum, CkrCopy.GetValue(radButton))
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Checks the RadioButton in the panel whose CkrCopy.Value is value.</summary>
        Public Shared Sub IsCheckedEnumValue(ByVal pnlRadio As Panel, ByVal typEnum As Type, ByVal value As Object)
            For Each radButton As RadioButton In pnlRadio.Children.OfType(Of RadioButton)()
                If [Enum].ToObject(typEnum, CkrCopy.GetValue(radButton)).Equals([Enum].ToObject(typEnum, value)) Then
                    radButton.IsChecked = True
                End If
            Next
        End Sub

        Public Class ConvertDate

            ''' <summary>yyyymmdd as a Japanese-era date, for example 20240401 as 令和06年04月01日.</summary>
            Public Shared Function convertEra(ByVal intYmd As Integer, ByVal enmConv As CkrDefinition.ENM_GNEGO_CONV, ByVal clsCon As COMLIBRARY.DataConnection) As String
                Dim culJapan As New CultureInfo("ja-JP")
                culJapan.DateTimeFormat.Calendar = New JapaneseCalendar()
                Return New Date(intYmd \ 10000, (intYmd Mod 10000) \ 100, intYmd Mod 100).ToString("ggyy年MM月dd日", culJapan)
            End Function

        End Class

    End Class

End Namespace
