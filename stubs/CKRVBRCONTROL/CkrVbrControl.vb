' Stand-in for CkrVbrControl, the company's wrapper of a spreadsheet report engine that can't be
' had here. It fills the Excel template with ClosedXML: each page is a copy of a template sheet,
' SetCellValue writes at the cell that holds a **KEY marker, and the sheet-scoped name MEISAI of a
' template sheet marks the detail rows of one page.
Imports System.IO
Imports ClosedXML.Excel
Imports CKRBASELIBRARY
Imports Microsoft.Win32

Public Class CkrVbrControl

    Private ReadOnly m_strTemplateName As String
    Private ReadOnly m_strSaveName As String

    Public Property OwnerWindow As Window
    Public Property IsPrintMode As CkrDefinition.ENM_PRINT_MODE
    Public Property IsShowSaveDialog As Boolean

    ''' <summary>Writes into the template; set by XlsPrintStart.</summary>
    Public ReadOnly Property VbReportCtrl As CkrVbrControlClass

    ''' <param name="strTemplateName">the template beside the program, without .xlsx</param>
    ''' <param name="strSaveName">the file name proposed on saving, without .xlsx</param>
    ''' <param name="blnFlag">not used by this stand-in</param>
    Public Sub New(ByVal strTemplateName As String, ByVal strSaveName As String, ByVal blnFlag As Boolean)
        m_strTemplateName = strTemplateName
        m_strSaveName = strSaveName
    End Sub

    ''' <summary>Detail lines a page of the template holds.</summary>
    Public ReadOnly Property PageMeisaiCount As Integer
        Get
            Return VbReportCtrl.PageMeisaiCount
        End Get
    End Property

    ''' <summary>Template rows each detail line takes.</summary>
    Public ReadOnly Property MeisaiRowCount As Integer
        Get
            Return VbReportCtrl.MeisaiRowCount
        End Get
    End Property

    Public Function XlsPrintStart() As Boolean
        Dim strPath As String = Path.Combine(AppContext.BaseDirectory, m_strTemplateName & ".xlsx")
        If Not File.Exists(strPath) Then
            CkrMessage.ShowInfomation("帳票テンプレートが見つかりません。" & strPath)
            Return False
        End If
        _VbReportCtrl = New CkrVbrControlClass(strPath)
        Return True
    End Function

    ''' <summary>Saves the report; False when the user cancels the save dialog.</summary>
    Public Function XlsPrintMain() As Boolean
        Dim strFile As String = m_strSaveName & ".xlsx"
        If IsShowSaveDialog Then
            Dim dlgSave As New SaveFileDialog With {.FileName = strFile, .DefaultExt = ".xlsx", .Filter = "Excel (*.xlsx)|*.xlsx"}
            If dlgSave.ShowDialog(OwnerWindow) <> True Then
                Return False
            End If
            strFile = dlgSave.FileName
        End If
        VbReportCtrl.SaveAs(strFile)
        Return True
    End Function

    Public Sub Close()
        If VbReportCtrl IsNot Nothing Then
            VbReportCtrl.Dispose()
        End If
    End Sub

    Public Class CkrVbrControlClass
        Implements IDisposable

        Private ReadOnly m_strTemplatePath As String
        Private m_xlBook As XLWorkbook
        Private m_lstTemplateSheets As List(Of IXLWorksheet)
        Private m_xlTemplate As IXLWorksheet
        Private m_xlPage As IXLWorksheet
        Private m_intPageNo As Integer
        ''' <summary>**KEY marker → its cell in the template sheet of the current page</summary>
        Private m_dicMarkers As Dictionary(Of String, IXLAddress)
        ''' <summary>cells written on the current page</summary>
        Private m_hsWritten As HashSet(Of String)

        Public ReadOnly Property PageMeisaiCount As Integer
        Public ReadOnly Property MeisaiRowCount As Integer

        Friend Sub New(ByVal strTemplatePath As String)
            m_strTemplatePath = strTemplatePath
        End Sub

        Public Sub ReportStart()
            Dispose()
            m_xlBook = Nothing
        End Sub

        ''' <summary>Opens the template as the report's workbook.</summary>
        Public Sub ReportFile()
            m_xlBook = New XLWorkbook(m_strTemplatePath)
            m_lstTemplateSheets = m_xlBook.Worksheets.ToList()
        End Sub

        ''' <summary>Starts the first page, named strPageName, from the template sheet strSheetName.</summary>
        Public Sub PageStart(ByVal strSheetName As String, ByVal strPageName As String)
            m_xlTemplate = m_xlBook.Worksheet(strSheetName)
            m_dicMarkers = New Dictionary(Of String, IXLAddress)
            For Each xlCell As IXLCell In m_xlTemplate.CellsUsed()
                If xlCell.Value.IsText AndAlso xlCell.Value.GetText().StartsWith("**") Then
                    m_dicMarkers(xlCell.Value.GetText()) = xlCell.Address
                End If
            Next
            Dim xlMeisai As IXLRange = m_xlTemplate.DefinedName("MEISAI").Ranges.First()
            Dim intFirstRow As Integer = xlMeisai.RangeAddress.FirstAddress.RowNumber
            Dim intLastRow As Integer = xlMeisai.RangeAddress.LastAddress.RowNumber
            _MeisaiRowCount = m_dicMarkers.Values.Where(Function(adr) adr.RowNumber >= intFirstRow AndAlso adr.RowNumber <= intLastRow).Max(Function(adr) adr.RowNumber) - intFirstRow + 1
            _PageMeisaiCount = xlMeisai.RowCount() \ MeisaiRowCount
            m_intPageNo = CInt(strPageName)
            NewPage()
        End Sub

        ''' <summary>The page holds the template block intCount times, one below another; values go to the first.</summary>
        Public Sub PageRepeat(ByVal intCount As Integer)
            Dim xlBlock As IXLRange = m_xlTemplate.RangeUsed(XLCellsUsedOptions.All)
            For intCopy As Integer = 1 To intCount - 1
                xlBlock.CopyTo(m_xlPage.Cell(xlBlock.RangeAddress.FirstAddress.RowNumber + intCopy * xlBlock.RowCount(), xlBlock.RangeAddress.FirstAddress.ColumnNumber))
            Next
        End Sub

        Public Sub PageNext()
            PageEnd()
            m_intPageNo += 1
            NewPage()
        End Sub

        ''' <summary>Clears the markers left unfilled on the current page.</summary>
        Public Sub PageEnd()
            For Each adrMarker As IXLAddress In m_dicMarkers.Values
                If Not m_hsWritten.Contains(adrMarker.ToStringRelative()) Then
                    m_xlPage.Cell(adrMarker.RowNumber, adrMarker.ColumnNumber).Clear(XLClearOptions.Contents)
                End If
            Next
        End Sub

        ''' <summary>Removes the template sheets, leaving the pages.</summary>
        Public Sub ReportEnd()
            For Each xlSheet As IXLWorksheet In m_lstTemplateSheets
                xlSheet.Delete()
            Next
        End Sub

        ''' <summary>Writes value at the cell of the marker strKey, moved intX columns and intY rows.</summary>
        Public Sub SetCellValue(ByVal strKey As String, ByVal value As Object, Optional ByVal intX As Integer = 0, Optional ByVal intY As Integer = 0)
            Dim adrMarker As IXLAddress = m_dicMarkers(strKey)
            Dim xlCell As IXLCell = m_xlPage.Cell(adrMarker.RowNumber + intY, adrMarker.ColumnNumber + intX)
            xlCell.Value = XLCellValue.FromObject(value)
            m_hsWritten.Add(xlCell.Address.ToStringRelative())
        End Sub

        Friend Sub SaveAs(ByVal strFile As String)
            m_xlBook.SaveAs(strFile)
        End Sub

        Private Sub NewPage()
            m_xlPage = m_xlTemplate.CopyTo(CStr(m_intPageNo))
            m_hsWritten = New HashSet(Of String)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_xlBook IsNot Nothing Then
                m_xlBook.Dispose()
            End If
        End Sub

    End Class

End Class
