' Stand-in for CkrCmnFunc of the company's base library: the processing-month title, date strings
' and time formatting.
Namespace CKRBASELIBRARY

    Public Class CkrCmnFunc

        ''' <summary>SF010.時間換算区分</summary>
        Public Enum ENM_TIMEDSP_MODE
            ''' <summary>h:mm</summary>
            HourMinute = 0
            ''' <summary>hours with two decimals</summary>
            HourDecimal = 1
        End Enum

        ''' <summary>
        ''' yyyy年MM月 from SF001.年月N of the processing month. This stand-in has no logged-in company,
        ''' so it reads the lowest 会社コード.
        ''' </summary>
        Public Shared Function GetKyuyoShoriYM(ByVal blnFlag As Boolean, ByVal intShoriMonth As Integer) As String
            Dim clsCon As New COMLIBRARY.DataConnection(CkrConnectionInfo.ConnectionStringKyu)
            Dim intYm As Integer = CkrFunc.CnvCInt(clsCon.ExecuteScaler(String.Format("SELECT 年月{0} FROM SF001 ORDER BY 会社コード", intShoriMonth)), 0)
            Return String.Format("{0:0000}年{1:00}月", intYm \ 100, intYm Mod 100)
        End Function

        ''' <summary>yyyymmdd as yyyy/MM/dd.</summary>
        Public Shared Function MakeShoriYmdStringKy(ByVal intYmd As Integer) As String
            Return String.Format("{0:0000}/{1:00}/{2:00}", intYmd \ 10000, (intYmd Mod 10000) \ 100, intYmd Mod 100)
        End Function

        ''' <summary>Minutes as h:mm, or as hours with two decimals.</summary>
        Public Shared Function ConvLongTime(ByVal intMinutes As Integer, ByVal enmMode As ENM_TIMEDSP_MODE) As String
            If enmMode = ENM_TIMEDSP_MODE.HourDecimal Then
                Return (intMinutes / 60).ToString("0.00")
            End If
            Return String.Format("{0}{1}:{2:00}", If(intMinutes < 0, "-", ""), Math.Abs(intMinutes) \ 60, Math.Abs(intMinutes) Mod 60)
        End Function

    End Class

End Namespace
