' Stand-in for CKRCOMCONTROL.CkrCSVOutput of the company's control library: writes a DataTable,
' after the filter text, to a CSV file that the user picks.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Namespace CKRCOMCONTROL

    Public Class CkrCSVOutput

        ''' <summary>The file name the save dialog proposes, without .csv.</summary>
        Public Property IsCsvFileName As String

        ''' <summary>False when the user cancels the save dialog.</summary>
        Public Function CsvOut(ByVal dtbData As DataTable, ByVal stbFilterText As StringBuilder) As Boolean
            Dim dlgSave As New SaveFileDialog With {.FileName = IsCsvFileName & ".csv", .DefaultExt = ".csv", .Filter = "CSV (*.csv)|*.csv"}
            If dlgSave.ShowDialog() <> True Then
                Return False
            End If

            Using writer As New StreamWriter(dlgSave.FileName, False, New UTF8Encoding(True))
                writer.Write(stbFilterText.ToString())
                writer.WriteLine(String.Join(",", dtbData.Columns.Cast(Of DataColumn).Select(Function(col) CsvField(col.ColumnName))))
                For Each drwRow As DataRow In dtbData.Rows
                    writer.WriteLine(String.Join(",", drwRow.ItemArray.Select(Function(value) CsvField(Convert.ToString(value)))))
                Next
            End Using
            Return True
        End Function

        Private Shared Function CsvField(ByVal strValue As String) As String
            If strValue.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then
                Return strValue
            End If
            Return """" & strValue.Replace("""", """""") & """"
        End Function

    End Class

End Namespace
