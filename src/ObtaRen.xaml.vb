' Collects filter ranges (employee, construction code, work date, slip number), a sort order and a
' retiree option in a WPF dialog, then reads daily work report rows from the payroll database and
' writes them either to an Excel report through the VBReport wrapper or to a CSV file. The
' constructor loads the company name, report period and processing year-month into shared fields,
' and ContentRendered builds the ClsPrintFil that the controls bind to. OK validates the ranges,
' reads the radio buttons and branches on IsShoriKbn: 0 goes to XlsPrintMain, anything else to
' CsvOutputMain. Both paths call GetJikanKbn and then MakePrintdata, which runs one query and
' fills either m_PrintData or m_dtbCsvData. Because every step reads shared fields set by an
' earlier one, the call order matters.
Imports System.Text
Imports System.Windows
Imports CKRCOMCONTROL
Imports CKRBASELIBRARY
Imports CKRVBRCONTROL
Imports CKRCOMCONTROL.CkrCtrlYmdJP

''' <summary>
''' ObtaRen.xaml の相互作用ロジック
''' </summary>
Public Class ObtaRen

#Region "【定数 / 列挙 / 構造体定義】"

    ''' <summary>
    ''' Result codes returned by GetJikanKbn; both callers stop unless they get KYS_RTN_NORMAL.
    ''' </summary>
    Private Const KYS_RTN_NORMAL As Integer = 0
    Private Const KYS_RTN_NODATA As Integer = 1
    Private Const KYS_RTN_ERROR As Integer = -1

    ''' <summary>
    ''' Messages shown by CheckInputs when the slip number or work date range is reversed.
    ''' </summary>
    Public Const KYS_MSG_DENNORANGEERR As String = "伝票Noの下限が上限を上回っています。"
    Public Const KYS_MSG_SAGYODAYRANGEERR As String = "作業日付の下限が上限を上回っています。"

    ''' <summary>
    ''' Bound to the radio buttons in the XAML; XlsPrintSub picks the sheet and the Excel break keys
    ''' by these members.
    ''' </summary>
    Public Enum ENM_PRT_ORDER As Integer

        ''' <summary>社員コード順</summary>
        PrtShain = 1

        ''' <summary>作業日付順</summary>
        PrtSagyo = 2

        ''' <summary>工事コード順</summary>
        PrtKoji = 3

    End Enum

    ''' <summary>
    ''' Members after Kyuyo = 1 take the next values, so Shoyo is 2 and ShoriAll is 3.
    ''' </summary>
    Public Enum ENM_SHORI_KBN As Integer

        ''' <summary>給与処理</summary>
        Kyuyo = 1

        ''' <summary>賞与明細</summary>
        Shoyo

        ''' <summary>すべて</summary>
        ShoriAll

    End Enum

    ''' <summary>
    ''' MakePrintdata adds a filter only for TaishokNo; InitialMainData selects TaishokYes by
    ''' default.
    ''' </summary>
    Public Enum ENM_TAISHOK_KBN As Integer

        ''' <summary>退職者を印刷する</summary>
        TaishokYes = 1

        ''' <summary>退職者を印刷しない</summary>
        TaishokNo = 2

    End Enum

    Private Structure STC_EXCELFILE_INFO
        Public strSize As String
        Public strOrientation As String
        Public intMeisai As Integer
    End Structure

#End Region

#Region "■変数定義"

#Region "【インスタンス】"

    ''' <summary>給与DB用データコネクション</summary>
    Friend Shared f_clsConKyu As COMLIBRARY.DataConnection

    ''' <summary>COMMON用データコネクション</summary>
    Friend Shared f_clsConCmn As COMLIBRARY.DataConnection

    ''' <summary>Excelレイアウトページ数等のプロパティ</summary>
    Friend Shared f_clsPrintFil As ClsPrintFil

#End Region

#Region "【帳票出力パラメータ変数定義】"

    ''' <summary>印刷種別</summary>
    Friend Shared f_intPrtOrder As Integer

    ''' <summary>在職者のみ出力フラグ</summary>
    Friend Shared f_intTaishokKbn As Integer

    ''' <summary>会社コード</summary>
    Friend Shared f_intCompCd As Integer

    ''' <summary>処理月数</summary>
    Friend Shared f_intShoriMonth As Integer

    ''' <summary>処理月数の開始日付</summary>
    Friend Shared f_intFirstDay As Integer

    ''' <summary>処理月数の終了日付</summary>
    Friend Shared f_intLastDay As Integer

    ''' <summary>会社名</summary>
    Friend Shared f_strCompNm As String

    ''' <summary>処理年月</summary>
    Friend Shared f_intSyoriYm As Integer

    ''' <summary>処理年月</summary>
    Friend Shared f_strSyoriYm2 As String

#End Region

#End Region

    ''' <summary>
    ''' Set from the constructor's optional argument, which defaults to 0; OK and MakePrintdata
    ''' treat 0 as Excel output and any other value as CSV output.
    ''' </summary>
    Public Property IsShoriKbn As Integer

#Region "【導出されたデータ】"

    ''' <summary>
    ''' Not assigned in this class; XlsPrintMain passes it to CkrVbrControl as the owner of its
    ''' windows.
    ''' </summary>
    Friend OwnerWindow As Window

#End Region

    Friend Shared f_bNenTyo As Boolean

    Friend Shared f_iMyNoFlg As Integer


#Region " Thisクラス変数 "
    Private m_stcFileInfo As STC_EXCELFILE_INFO
#End Region

#Region " VbReport用変数 "
    ' Wrapper of XLS Creator
    Private m_clsVbRepCtrl As CkrVbrControlClass
    ''' <summary>
    ''' Created anew by each XlsPrintMain run and closed in its Finally block; XlsPrintSub reads the
    ''' report control and the page size values from it.
    ''' </summary>
    Private m_objVbrControl As CkrVbrControl
    ''' <summary>
    ''' Rebuilt by MakePrintdata only in Excel mode, with one entry per query row, in the chosen
    ''' sort order.
    ''' </summary>
    Private m_PrintData As List(Of ClsPrintData)
    Private m_docReport As AdvanceSoftware.VBReport.Document
#End Region

    ''' <summary>時間換算区分</summary>
    Private JikanKbn As CkrCmnFunc.ENM_TIMEDSP_MODE

    'CSV用変数
    ''' <summary>CSVデータ格納用のDataTable</summary>
    Private m_dtbCsvData As DataTable

    ''' <summary>抽出条件表示メッセージ</summary>
    Private m_stbCsvFilterText As StringBuilder

#Region "【Excel帳票 開始処理】"

    ''' <summary>
    ''' NAME1 is the first argument to CkrVbrControl, NAME2 is the stem of the Excel save name, and
    ''' NAME3 is the stem of the CSV file name.
    ''' </summary>
    Private Const STR_SAVE_NAME1 As String = "作業日報入力明細一覧表-横"
    Private Const STR_SAVE_NAME2 As String = "作業日報入力明細一覧表"
    Private Const STR_SAVE_NAME3 As String = "作業日報"

    ''' <summary>
    ''' ShoriMonth is the processing month number used as 処理月数 in every query, and it also picks the
    ''' SF001 column.
    ''' </summary>
    Public Sub New(ByVal CompCd As Integer, ByVal ShoriMonth As Integer, Optional ByVal ShoriKbn As Integer = 0)

        InitializeComponent()

        ' These connections are opened outside the Try, so a failure here escapes the constructor
        ' to the caller instead of being shown as a message.
        f_clsConKyu = New COMLIBRARY.DataConnection(CkrConnectionInfo.ConnectionStringKyu)
        f_clsConCmn = New COMLIBRARY.DataConnection(CkrConnectionInfo.ConnectionStringCom)

        Try
            Me.IsShoriKbn = ShoriKbn
            f_intCompCd = CompCd
            f_intShoriMonth = ShoriMonth

            ' OrElse runs Get_Nengetu only after GetSF010 succeeds. Each returns False only when
            ' its query throws. A query that finds no row still returns True and leaves the shared
            ' fields at their earlier values.
            If GetSF010() = False OrElse Get_Nengetu(f_intShoriMonth) = False Then

                Call CkrMessage.ShowInfomation(
                    "初期値の取得に失敗しました。" & System.Environment.NewLine & "プログラムを終了します。"
                )

                ' ウィンドウを閉じる
                Call Me.Close()

                Exit Sub
            End If

            '給与処理月タイトル表示
            Dim strSyoriYm As String = CkrCmnFunc.GetKyuyoShoriYM(False, f_intShoriMonth)

            ' The header label shows the processing month text from GetKyuyoShoriYM.
            xtxtNenGetu.Content = strSyoriYm

            ' f_intSyoriYm is a yyyymm value. Multiplying it by 100 and adding 1 gives the
            ' yyyymmdd of the month's first day, which convertEra formats as an era date. The
            ' result is reused in the Excel save name, the report header and the CSV file name.
            f_strSyoriYm2 = CkrFunc.ConvertDate.convertEra(f_intSyoriYm * 100 + 1, CkrDefinition.ENM_GNEGO_CONV.Gneng_nn年mm月dd日, f_clsConCmn)

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Runs after the window's content is first shown, so the bound filter object and the default
    ''' radio choices are set up at that point.
    ''' </summary>
    Private Sub ObtaRen_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        Try
            Call InitialMainData()

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' OKボタン押下処理
    ''' </summary>
    Private Sub CkrSelectDialogButton_OnOkClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnOkClick

        Try
            ' Validation comes first, so a reversed range stops the run before any query or output
            ' happens.
            If CheckInputs() = False Then
                Exit Sub
            End If

            ' Set to Excel before either branch; only XlsPrintMain reads it, when it hands the
            ' value to CkrVbrControl.
            Me.IsPrintMode = CkrDefinition.ENM_PRINT_MODE.Excel

            ' The checked radio button is mapped to its enum member and then to Integer, with 0 as
            ' the CnvCInt fallback. Because 0 matches no ENM_PRT_ORDER member, with that value
            ' XlsPrintSub starts no sheet, MakePrintdata adds no ORDER BY, and the CSV branch
            ' reports that there is no data.
            f_intPrtOrder = CkrFunc.CnvCInt(CkrFunc.ConvertRadioValueToENUM(docPrtOrder, GetType(ENM_PRT_ORDER)), 0)
            f_intTaishokKbn = CkrFunc.CnvCInt(CkrFunc.ConvertRadioValueToENUM(docKbnTaishok, GetType(ENM_TAISHOK_KBN)), 0)

            ' IsShoriKbn is fixed when the dialog is constructed, so one dialog instance always
            ' takes the same output path.
            If Me.IsShoriKbn = 0 Then
                XlsPrintMain()
            Else
                CsvOutputMain()
            End If

            ' Reached after either output routine returns, whatever Boolean it returned. Setting
            ' DialogResult closes a window opened with ShowDialog.
            Me.DialogResult = True

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' キャンセルボタン押下処理
    ''' </summary>
    Private Sub CkrSelectDialogButton_OnCancelClick(sender As Object, e As RoutedEventArgs) Handles ckrSelectDialogButton.OnCancelClick

        Try
            ' Closes a modal dialog with a False result and produces no output.
            Me.DialogResult = False

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' 初期表示処理
    ''' </summary>
    ''' <remarks>主にコントロールの初期化、コントロールのEventHandlerで設定が必要なものは</remarks>
    Private Sub InitialMainData()

        'DataContextを初期化
        DataContext = Nothing

        'Excelレイアウトページ数等のプロパティ
        f_clsPrintFil = New ClsPrintFil(f_intCompCd, f_intShoriMonth, f_intFirstDay, f_intLastDay)

        'DataContextを設定
        DataContext = f_clsPrintFil

        ' Defaults are employee order and printing retirees. IsCheckedEnumValue reflects the
        ' values back onto the radio groups, and OK reads those groups again later.
        f_intPrtOrder = ENM_PRT_ORDER.PrtShain
        CkrFunc.IsCheckedEnumValue(docPrtOrder, GetType(ENM_PRT_ORDER), f_intPrtOrder)

        f_intTaishokKbn = ENM_TAISHOK_KBN.TaishokYes
        CkrFunc.IsCheckedEnumValue(docKbnTaishok, GetType(ENM_TAISHOK_KBN), f_intTaishokKbn)

        ' Puts the initial keyboard focus on the employee-order radio button.
        radPrtShain.Focus()
    End Sub

    ''' <summary>
    ''' SF010：作業日報期間開始、終了日付と会社名を求める
    ''' </summary>
    Private Function GetSF010() As Boolean
        ' Loads the company name and the work report period for the company and month into shared
        ' fields. If several rows match, the last row wins.
        Dim strSQL As String
        Dim dtbSF010 As DataTable

        strSQL = String.Format("SELECT 会社名, 作業日報期間開始, 作業日報期間終了 FROM SF010 " _
                               & "WHERE 会社コード={0} AND 処理月数={1}",
                            f_intCompCd, f_intShoriMonth)

        Try
            dtbSF010 = f_clsConKyu.GetTableSchema(strSQL, True)

            ' If no row matches, f_strCompNm, f_intFirstDay and f_intLastDay keep whatever an
            ' earlier instance left in them, and the function still returns True.
            If dtbSF010.Rows.Count > 0 Then
                For Each drwTemp As DataRow In dtbSF010.Rows
                    f_strCompNm = CkrFunc.CnvCStr(drwTemp("会社名"), "")
                    f_intFirstDay = CkrFunc.CnvCInt(drwTemp("作業日報期間開始"), 0)
                    f_intLastDay = CkrFunc.CnvCInt(drwTemp("作業日報期間終了"), 0)
                Next
            End If

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
            ' Only an exception from the query makes this return False, after the error has been
            ' shown.
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' 印刷チェック処理を行う関数
    ''' </summary>
    ''' <remarks>誤入力チェック、重複チェック、関連性チェック等を行う</remarks>
    Private Function CheckInputs() As Boolean

        ' Checks run in a fixed order: construction code, employee code, slip number, then work
        ' date. The first reversed pair moves focus to its lower-bound box and shows a message.
        ' Equal bounds pass.
        If f_clsPrintFil.KojiStart > f_clsPrintFil.KojiEnd Then
            Call xtxtKojiFromCode.Focus()
            Call CkrMessage.ShowInfomation("工事コードの下限が上限を上回っています。")
            Return False
        ElseIf f_clsPrintFil.ShainStart > f_clsPrintFil.ShainEnd Then
            Call xtxtShainFromCode.Focus()
            Call CkrMessage.ShowInfomation("社員コードの下限が上限を上回っています。")
            Return False
        ElseIf f_clsPrintFil.FromDenNo > f_clsPrintFil.ToDenNo Then
            Call xtxtFromDenNo.Focus()
            Call CkrMessage.ShowInfomation(KYS_MSG_DENNORANGEERR)
            Return False
        ElseIf f_clsPrintFil.NippoStartYmd > f_clsPrintFil.NippoEndYmd Then
            Call xtxtNippoStartYmd.Focus()
            Call CkrMessage.ShowInfomation(KYS_MSG_SAGYODAYRANGEERR)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 年度調整の為　処理年月の年度の先頭月から、処理月の年度、各月の計算
    ''' </summary>
    Private Function Get_Nengetu(ByVal intTuki As Integer) As Boolean
        Dim strSql As String
        Dim strCol As String
        Dim dtbSF001 As DataTable

        ' The column name comes from the month number; for example, intTuki 3 reads column 年月3 of
        ' SF001.
        strCol = String.Format("年月{0}", intTuki)

        strSql = String.Format("SELECT {0} FROM SF001 WHERE 会社コード={1} ", strCol, f_intCompCd)

        Try
            dtbSF001 = f_clsConKyu.GetTableSchema(strSql, True)

            If dtbSF001.Rows.Count > 0 Then
                For Each drwTemp As DataRow In dtbSF001.Rows

                    ' The value is kept as the yyyymm processing year-month used in the
                    ' constructor. If several rows match, the last row wins; if none match, the
                    ' earlier value stays.
                    f_intSyoriYm = CkrFunc.CnvCInt(drwTemp(strCol), 0)

                Next
            End If

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
            Return False
        End Try

        Return True
    End Function

#Region "【Excelモード】"

    ''' <summary>
    ''' Set to Excel by the OK handler and passed to CkrVbrControl.
    ''' </summary>
    Public Property IsPrintMode As CkrDefinition.ENM_PRINT_MODE

    Public Property IsDispProgress As Boolean = True

    ''' <summary>
    ''' Excel帳票出力 メイン処理
    ''' </summary>
    Public Function XlsPrintMain() As Boolean

        Try
            ' The busy indicator and wait cursor are undone in the outer Finally, which also runs
            ' on the early Returns below.
            Me.xamBusyIndicator.IsBusy = True

            Me.Cursor = System.Windows.Input.Cursors.Wait

            ' JikanKbn must be loaded before MakePrintdata, because the hour columns are formatted
            ' with it.
            If GetJikanKbn() <> KYS_RTN_NORMAL Then
                Return False
            End If

            ' MakePrintdata returns False when there are no rows or the query fails, and it has
            ' already shown a message. This path then returns True without creating a report.
            If MakePrintdata() = False Then
                Return True
            End If

            Dim bolResult As Boolean = True

            '開始処理
            Try

                ' For example, employee order gives STR_SAVE_NAME2 & "【社員コード順】-" & the era month.
                ' An order value matching no Case leaves the bare stem.
                Dim strSaveName As String = STR_SAVE_NAME2
                Select Case f_intPrtOrder
                    Case ENM_PRT_ORDER.PrtShain : strSaveName = strSaveName & "【社員コード順】-" & f_strSyoriYm2
                    Case ENM_PRT_ORDER.PrtSagyo : strSaveName = strSaveName & "【作業日付順】-" & f_strSyoriYm2
                    Case ENM_PRT_ORDER.PrtKoji : strSaveName = strSaveName & "【工事コード順】-" & f_strSyoriYm2
                End Select

                m_objVbrControl = New CkrVbrControl(STR_SAVE_NAME1,
                                                     strSaveName,
                                                     True) With {
                    .OwnerWindow = Me.OwnerWindow,
                    .IsPrintMode = Me.IsPrintMode,
                    .IsShowSaveDialog = True
                }

                ' AndAlso runs each step only if all earlier ones succeeded: start the report,
                ' write the pages, then finish through XlsPrintMain of the control.
                bolResult = bolResult AndAlso m_objVbrControl.XlsPrintStart

                ' Cached after XlsPrintStart, because XlsPrintHead writes through this field while
                ' XlsPrintSub writes through its own local copy of the same property.
                m_clsVbRepCtrl = m_objVbrControl.VbReportCtrl

                '帳票書込み
                bolResult = bolResult AndAlso XlsPrintSub()

                '終了処理
                bolResult = bolResult AndAlso m_objVbrControl.XlsPrintMain

            Finally

                ' Close runs even when a step throws; the exception then reaches the outer Catch
                ' and the function returns False.
                m_objVbrControl.Close()

            End Try

            Return bolResult

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
            Return False
        Finally
            ' Restores the cursor and busy state and returns focus to the employee lower bound
            ' with its text selected, ready for another run.
            Me.Cursor = Nothing

            Me.xamBusyIndicator.IsBusy = False

            xtxtShainFromCode.Focus()
            xtxtShainFromCode.SelectAll()

        End Try

    End Function

    ''' <summary>
    ''' 帳票ページ書込み処理
    ''' </summary>
    Private Function XlsPrintSub() As Boolean

        ' intMeisaiCnt is a row offset rather than a record count. It grows by MeisaiRowCount per
        ' record, and a page is full when it reaches PageMeisaiCount * MeisaiRowCount. For
        ' example, with 30 details of 2 rows each, the 31st record arrives at offset 60 and starts
        ' page 2.
        Dim intPageCnt As Integer = 0          'ページカウンタ
        Dim intMeisaiCnt As Integer = 0        '明細カウンタ
        Dim intOldShaincd As Integer = 0       '一つ前の社員コード
        Dim intOldSagyoday As Integer = 0      '一つ前の作業日付
        Dim intOldKojiCd As Integer = 0        '一つ前の工事コード


        Try
            Dim clsVbr As CkrVbrControlClass = m_objVbrControl.VbReportCtrl

            ' The report is opened, then one sheet is started according to the sort order; each
            ' order has its own sheet layout.
            clsVbr.ReportStart()

            '帳票ファイルオープン
            clsVbr.ReportFile()

            '印刷順によって処理判定
            Select Case f_intPrtOrder

                ' Any other value starts no page.
                Case ENM_PRT_ORDER.PrtShain
                    '社員コード順
                    clsVbr.PageStart("Sheet1", "1")

                Case ENM_PRT_ORDER.PrtSagyo
                    '作業日付順
                    clsVbr.PageStart("Sheet2", "1")

                Case ENM_PRT_ORDER.PrtKoji
                    '工事コード順
                    clsVbr.PageStart("Sheet3", "1")

            End Select

            '繰り返し対象セル（WorkSheet1）
            clsVbr.PageRepeat(1)

            For Each tmpPrintData As ClsPrintData In m_PrintData

                'セット用明細明細カウンタ判断
                If intPageCnt = 0 OrElse intMeisaiCnt = (m_objVbrControl.PageMeisaiCount * m_objVbrControl.MeisaiRowCount) Then
                    ' On the first record intPageCnt is 0, so no PageNext is issued; later pages
                    ' call PageNext and reset the offset to the top of the page.
                    If intPageCnt <> 0 Then
                        '印字エリアがいっぱいの時Pageをインクリメントして次へ
                        clsVbr.PageNext()

                        '繰り返し対象セル（WorkSheet1）
                        clsVbr.PageRepeat(1)

                        'クリア(Next)
                        intMeisaiCnt = 0
                    End If

                    'クリア(初回&Next)
                    intOldShaincd = 0
                    ' The break keys are cleared on every new page, so the group headings are
                    ' printed again on the first row of each page.
                    intOldSagyoday = 0
                    intOldKojiCd = 0

                    'ページカウントをカウントアップしてヘッド出力
                    intPageCnt = intPageCnt + 1
                    ' The header is written once per page, after the page count has been
                    ' increased, so the first page is numbered 1.
                    XlsPrintHead(intPageCnt)

                End If

                Select Case f_intPrtOrder
                    Case ENM_PRT_ORDER.PrtShain
                        '社員コード順
                        If intOldShaincd <> tmpPrintData.intSHAINCD Then
                            intOldShaincd = tmpPrintData.intSHAINCD
                            intOldSagyoday = 0

                            clsVbr.SetCellValue(String.Format("**{0}", "SHAINCD"), tmpPrintData.SHAINCD, 0, intMeisaiCnt)
                            clsVbr.SetCellValue(String.Format("**{0}", "SHAINNM"), tmpPrintData.SHAINNM, 0, intMeisaiCnt)
                        End If

                        ' Within one employee, the date is printed only on the first row for each
                        ' date.
                        If intOldSagyoday <> tmpPrintData.intSAGYODAY Then
                            intOldSagyoday = tmpPrintData.intSAGYODAY

                            clsVbr.SetCellValue(String.Format("**{0}", "SAGYODAY"), tmpPrintData.SAGYODAY, 0, intMeisaiCnt)
                        End If

                        ' In employee order, the construction code and name appear on every row.
                        clsVbr.SetCellValue(String.Format("**{0}", "KOJICD"), tmpPrintData.KOJICD, 0, intMeisaiCnt)
                        clsVbr.SetCellValue(String.Format("**{0}", "KOJINM"), tmpPrintData.KOJINM, 0, intMeisaiCnt)

                    Case ENM_PRT_ORDER.PrtSagyo
                        '作業日付順
                        If intOldSagyoday <> tmpPrintData.intSAGYODAY Then
                            intOldSagyoday = tmpPrintData.intSAGYODAY
                            ' 工事コード 0 (工事外作業) is a real code, so the reset uses -1.
                            intOldKojiCd = -1

                            clsVbr.SetCellValue(String.Format("**{0}", "SAGYODAY"), tmpPrintData.SAGYODAY, 0, intMeisaiCnt)
                        End If

                        ' Within one date, the construction code and name print only when the code
                        ' changes; the employee fields below print on every row.
                        If intOldKojiCd <> tmpPrintData.intKOJICD Then
                            intOldKojiCd = tmpPrintData.intKOJICD

                            clsVbr.SetCellValue(String.Format("**{0}", "KOJICD"), tmpPrintData.KOJICD, 0, intMeisaiCnt)
                            clsVbr.SetCellValue(String.Format("**{0}", "KOJINM"), tmpPrintData.KOJINM, 0, intMeisaiCnt)
                        End If

                        clsVbr.SetCellValue(String.Format("**{0}", "SHAINCD"), tmpPrintData.SHAINCD, 0, intMeisaiCnt)
                        clsVbr.SetCellValue(String.Format("**{0}", "SHAINNM"), tmpPrintData.SHAINNM, 0, intMeisaiCnt)

                    Case ENM_PRT_ORDER.PrtKoji
                        '工事コード順
                        If intOldKojiCd <> tmpPrintData.intKOJICD Then
                            intOldKojiCd = tmpPrintData.intKOJICD
                            intOldSagyoday = 0

                            clsVbr.SetCellValue(String.Format("**{0}", "KOJICD"), tmpPrintData.KOJICD, 0, intMeisaiCnt)
                            clsVbr.SetCellValue(String.Format("**{0}", "KOJINM"), tmpPrintData.KOJINM, 0, intMeisaiCnt)
                        End If

                        If intOldSagyoday <> tmpPrintData.intSAGYODAY Then
                            intOldSagyoday = tmpPrintData.intSAGYODAY

                            clsVbr.SetCellValue(String.Format("**{0}", "SAGYODAY"), tmpPrintData.SAGYODAY, 0, intMeisaiCnt)
                        End If

                        ' In construction order, the employee code and name appear on every row.
                        clsVbr.SetCellValue(String.Format("**{0}", "SHAINCD"), tmpPrintData.SHAINCD, 0, intMeisaiCnt)
                        clsVbr.SetCellValue(String.Format("**{0}", "SHAINNM"), tmpPrintData.SHAINNM, 0, intMeisaiCnt)
                End Select

                ' The columns from here on are written on every detail row, whatever the sort
                ' order.
                clsVbr.SetCellValue(String.Format("**{0}", "KOSHUCD"), tmpPrintData.KOSHUCD, 0, intMeisaiCnt)
                clsVbr.SetCellValue(String.Format("**{0}", "KOSHUNM"), tmpPrintData.KOSHUNM, 0, intMeisaiCnt)

                clsVbr.SetCellValue(String.Format("**{0}", "KIJYUN"), tmpPrintData.KIJYUN, 0, intMeisaiCnt)
                clsVbr.SetCellValue(String.Format("**{0}", "ZANGYO"), tmpPrintData.ZANGYO, 0, intMeisaiCnt)
                clsVbr.SetCellValue(String.Format("**{0}", "SHINYA"), tmpPrintData.SHINYA, 0, intMeisaiCnt)

                clsVbr.SetCellValue(String.Format("**{0}", "SHOKUSHUCD"), tmpPrintData.SHOKUSHUCD, 0, intMeisaiCnt)
                clsVbr.SetCellValue(String.Format("**{0}", "SHOKUSHUNM"), tmpPrintData.SHOKUSHUNM, 0, intMeisaiCnt)

                clsVbr.SetCellValue(String.Format("**{0}", "BIKO"), tmpPrintData.BIKO, 0, intMeisaiCnt)

                clsVbr.SetCellValue(String.Format("**{0}", "DENNO"), tmpPrintData.DENNO, 0, intMeisaiCnt)
                clsVbr.SetCellValue(String.Format("**{0}", "KBN"), tmpPrintData.KBN, 0, intMeisaiCnt)


                ' Moves to the next detail slot; the page-full test above compares against this
                ' offset.
                intMeisaiCnt = intMeisaiCnt + m_objVbrControl.MeisaiRowCount

            Next

            ' The page and report are closed only after all records are written. An exception
            ' instead returns False, which stops the AndAlso chain in XlsPrintMain.
            clsVbr.PageEnd()
            clsVbr.ReportEnd()

            Return True

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ＸＬＳ印刷ヘッド部
    ''' </summary>
    Private Sub XlsPrintHead(ByVal intPageCnt As Integer)
        ' Fills the named header cells of the current page: company name, "n 頁", the era
        ' processing month and today's date as yyyy/MM/dd.
        Dim strHead As String
        Dim strYMD As String

        strHead = String.Format("{0} 頁", intPageCnt)
        strYMD = Date.Now.ToString("yyyy/MM/dd")
        ' 会社名
        m_clsVbRepCtrl.SetCellValue("**COMPNM", f_strCompNm)
        ' ページ
        m_clsVbRepCtrl.SetCellValue("**PAGE", strHead)
        ' 処理年月
        m_clsVbRepCtrl.SetCellValue("**SHORIYM", f_strSyoriYm2)
        ' 処理年月日
        m_clsVbRepCtrl.SetCellValue("**SHORIYMD", strYMD)

    End Sub

#End Region

#End Region

#Region "【CSV処理】"

    ''' <summary>
    ''' CSVメイン処理
    ''' </summary>
    Public Function CsvOutputMain() As Boolean

        Dim strCsvFileName As String

        Try
            Me.Cursor = System.Windows.Input.Cursors.Wait

            ' The CSV file name is the work report stem followed by the era processing month.
            strCsvFileName = STR_SAVE_NAME3 & f_strSyoriYm2

            If GetJikanKbn() <> KYS_RTN_NORMAL Then
                Return False
            End If

            ' MakeCsvHeader fails only on an exception; that case returns True without a message
            ' or a file.
            If MakeCsvHeader() = False Then
                Return True
            End If

            ' MakePrintdata must follow GetJikanKbn and MakeCsvHeader, because it builds
            ' m_dtbCsvData using the loaded time mode.
            If MakePrintdata() = False Then
                Return True
            End If

            '[CSV出力開始]
            Dim clsCsvOutput As CkrCSVOutput
            clsCsvOutput = New CkrCSVOutput
            With clsCsvOutput
                .IsCsvFileName = strCsvFileName
            End With

            ' CsvOut receives both the data table and the condition text built by MakeCsvHeader;
            ' its result becomes this function's result.
            Return clsCsvOutput.CsvOut(m_dtbCsvData, m_stbCsvFilterText)

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
            Return False
        Finally
            Me.Cursor = Nothing
        End Try

    End Function

    ''' <summary>
    ''' CSVヘッダを作成する
    ''' </summary>
    Private Function MakeCsvHeader() As Boolean

        Try

            'CSV抽出条件作成　START======================================================================================
            m_stbCsvFilterText = New StringBuilder

            ' Builds six condition lines describing the filters used. CsvOut receives them
            ' together with the data.
            With m_stbCsvFilterText
                Dim strPrtOrder As String = String.Empty
                Dim strNippoStartYmd As String = String.Empty
                Dim strNippoEndYmd As String = String.Empty

                '印刷種別の文字列変換
                Select Case f_intPrtOrder
                    Case ENM_PRT_ORDER.PrtShain : strPrtOrder = "コード・作業日付・工事コード順"
                    Case ENM_PRT_ORDER.PrtSagyo : strPrtOrder = "作業日付・工事コード・社員コード順"
                    Case ENM_PRT_ORDER.PrtKoji : strPrtOrder = "工事コード・作業日付・社員コード順"
                End Select

                strNippoStartYmd = CkrCmnFunc.MakeShoriYmdStringKy(f_clsPrintFil.NippoStartYmd)
                strNippoEndYmd = CkrCmnFunc.MakeShoriYmdStringKy(f_clsPrintFil.NippoEndYmd)

                '抽出条件作成
                Call .AppendLine(String.Format("【選択条件】印刷種別：{0}", strPrtOrder))
                Call .AppendLine(String.Format("【選択条件】社員範囲：{0}～{1}", f_clsPrintFil.ShainStart, f_clsPrintFil.ShainEnd))
                Call .AppendLine(String.Format("【選択条件】作業日範囲：{0}～{1}", strNippoStartYmd, strNippoEndYmd))
                Call .AppendLine(String.Format("【選択条件】工事範囲：{0}～{1}", f_clsPrintFil.KojiStart, f_clsPrintFil.KojiEnd))
                ' Only TaishokNo prints しない; any other value prints する.
                Call .AppendLine(String.Format("【選択条件】退職者印刷：{0}", If(f_intTaishokKbn = ENM_TAISHOK_KBN.TaishokNo, "しない", "する")))
                Call .AppendLine(String.Format("【選択条件】伝票番号範囲：{0}～{1}", f_clsPrintFil.FromDenNo, f_clsPrintFil.ToDenNo))

            End With
            'CSV抽出条件作成　END  ======================================================================================
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' CSV出力データの生成
    ''' </summary>
    ''' <param name="item">出力対象データ</param>
    Private Sub AddCsvData(ByVal item As ClsPrintData)

        ' Column names must match those created by MakeCSVLayouts1, 2 and 3. All three tables hold
        ' the same 17 columns in different orders, so this method fills any of them.
        Dim drwNew As DataRow

        drwNew = m_dtbCsvData.NewRow

        drwNew("社員コード") = item.SHAINCD
        ' Names, dates, hours, kind fields, remarks and the status are prefixed with one space,
        ' while the employee, construction and work kind codes, weekday, holiday flag and slip
        ' number are written unchanged.
        drwNew("社員名") = String.Format(" {0}", item.SHAINNM)
        drwNew("作業日付") = String.Format(" {0}", item.SAGYODAY)
        drwNew("曜日") = item.SAGYOYOBI
        drwNew("休日") = item.KYUKBN
        drwNew("工事コード") = item.KOJICD
        drwNew("工事名") = String.Format(" {0}", item.KOJINM)
        drwNew("工種コード") = item.KOSHUCD
        drwNew("工種名") = String.Format(" {0}", item.KOSHUNM)
        drwNew("基準内") = String.Format(" {0}", item.KIJYUN)
        drwNew("時間外") = String.Format(" {0}", item.ZANGYO)
        drwNew("内深夜") = String.Format(" {0}", item.SHINYA)
        drwNew("職種コード") = String.Format(" {0}", item.SHOKUSHUCD)
        drwNew("職種名") = String.Format(" {0}", item.SHOKUSHUNM)
        drwNew("備考") = String.Format(" {0}", item.BIKO)
        drwNew("伝票番号") = item.DENNO
        drwNew("区分") = String.Format(" {0}", item.KBN)

        Call m_dtbCsvData.Rows.Add(drwNew)
    End Sub

    ''' <summary>
    ''' CSV帳票レイアウトデータテーブル作成
    ''' </summary>
    Private Function MakeCSVLayouts1() As DataTable

        ' The local lambda adds a String column with an empty default and MaxLength 1000. The call
        ' order below sets the table's column order, which here begins with employee and then
        ' date.
        Dim LayoutTable As New DataTable("csv_outpu")

        Dim AddStringColumn = Sub(p_ColumnName As String)
                                  Dim dc As New DataColumn
                                  dc.DataType = GetType(String)
                                  dc.Caption = p_ColumnName
                                  dc.ColumnName = p_ColumnName
                                  dc.DefaultValue = String.Empty
                                  dc.MaxLength = 1000
                                  LayoutTable.Columns.Add(dc)
                              End Sub

        'ここにレイアウトを作る(社員コード順)
        AddStringColumn("社員コード")
        AddStringColumn("社員名")
        AddStringColumn("作業日付")
        AddStringColumn("曜日")
        AddStringColumn("休日")
        AddStringColumn("工事コード")
        AddStringColumn("工事名")
        AddStringColumn("工種コード")
        AddStringColumn("工種名")
        AddStringColumn("基準内")
        AddStringColumn("時間外")
        AddStringColumn("内深夜")
        AddStringColumn("職種コード")
        AddStringColumn("職種名")
        AddStringColumn("備考")
        AddStringColumn("伝票番号")
        AddStringColumn("区分")

        Return LayoutTable

    End Function

    ''' <summary>
    ''' CSV帳票レイアウトデータテーブル作成
    ''' </summary>
    Private Function MakeCSVLayouts2() As DataTable

        ' Same columns as MakeCSVLayouts1, reordered to start with date, then construction code,
        ' then employee.
        Dim LayoutTable As New DataTable("csv_outpu")

        Dim AddStringColumn = Sub(p_ColumnName As String)
                                  Dim dc As New DataColumn
                                  dc.DataType = GetType(String)
                                  dc.Caption = p_ColumnName
                                  dc.ColumnName = p_ColumnName
                                  dc.DefaultValue = String.Empty
                                  dc.MaxLength = 1000
                                  LayoutTable.Columns.Add(dc)
                              End Sub

        'ここにレイアウトを作る(作業日付順)
        AddStringColumn("作業日付")
        AddStringColumn("曜日")
        AddStringColumn("休日")
        AddStringColumn("工事コード")
        AddStringColumn("工事名")
        AddStringColumn("社員コード")
        AddStringColumn("社員名")
        AddStringColumn("工種コード")
        AddStringColumn("工種名")
        AddStringColumn("基準内")
        AddStringColumn("時間外")
        AddStringColumn("内深夜")
        AddStringColumn("職種コード")
        AddStringColumn("職種名")
        AddStringColumn("備考")
        AddStringColumn("伝票番号")
        AddStringColumn("区分")

        Return LayoutTable

    End Function

    ''' <summary>
    ''' CSV帳票レイアウトデータテーブル作成
    ''' </summary>
    Private Function MakeCSVLayouts3() As DataTable

        ' Same columns, reordered to start with construction code and work kind, then date and
        ' employee.
        Dim LayoutTable As New DataTable("csv_outpu")

        Dim AddStringColumn = Sub(p_ColumnName As String)
                                  Dim dc As New DataColumn
                                  dc.DataType = GetType(String)
                                  dc.Caption = p_ColumnName
                                  dc.ColumnName = p_ColumnName
                                  dc.DefaultValue = String.Empty
                                  dc.MaxLength = 1000
                                  LayoutTable.Columns.Add(dc)
                              End Sub

        'ここにレイアウトを作る(工事コード順)
        AddStringColumn("工事コード")
        AddStringColumn("工事名")
        AddStringColumn("工種コード")
        AddStringColumn("工種名")
        AddStringColumn("作業日付")
        AddStringColumn("曜日")
        AddStringColumn("休日")
        AddStringColumn("社員コード")
        AddStringColumn("社員名")
        AddStringColumn("基準内")
        AddStringColumn("時間外")
        AddStringColumn("内深夜")
        AddStringColumn("職種コード")
        AddStringColumn("職種名")
        AddStringColumn("備考")
        AddStringColumn("伝票番号")
        AddStringColumn("区分")

        Return LayoutTable

    End Function

#End Region

    ''' <summary>
    ''' 印刷対象のデータを一覧表示データに変換
    ''' </summary>
    Private Function MakePrintdata() As Boolean
        Dim dtbNippo As DataTable
        Dim strSQL As New StringBuilder

        ' SF600 inner-joins SF200 on employee, month and company, so rows without a matching SF200
        ' record are dropped. The KF tables are left-joined, so missing names arrive as nulls and
        ' are converted to empty strings below.
        With strSQL
            .AppendLine("SELECT ")
            .AppendLine("SF600.* ")
            .AppendLine(", SF200.社員名 ")
            ' KF tables are qualified with the common database name, so a single query over the
            ' payroll connection reads both databases.
            .AppendLine(String.Format(", {0}.dbo.KF22.工事名 ", CkrConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(", {0}.dbo.KF15.品名摘要 ", CkrConnectionInfo.InitialDatabaseCom))
            .AppendLine(", A.工種名 ")
            .AppendLine("FROM (((SF600 INNER JOIN SF200 ON ")
            .AppendLine("(SF600.社員NO = SF200.社員コード ")
            .AppendLine("AND SF600.処理月数 = SF200.処理月数 ")
            .AppendLine("AND SF600.会社コード = SF200.会社コード)) ")
            .AppendLine(String.Format(" LEFT JOIN {0}.dbo.KF22 ON ", CkrConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(" ({0}.dbo.KF22.工事コード = SF600.工事コード)) ", CkrConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(" LEFT JOIN {0}.dbo.KF15 ON ", CkrConnectionInfo.InitialDatabaseCom))
            ' Only KF15 rows with データ区分 10 are matched to 品名コード.
            .AppendLine(String.Format(" ({0}.dbo.KF15.データ区分 = 10 AND  ", CkrConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(" {0}.dbo.KF15.品名摘要コード = SF600.品名コード)) ", CkrConnectionInfo.InitialDatabaseCom))
            .AppendLine(" LEFT JOIN (")
            ' Subquery A groups KF23 by construction, work kind and 品名コード and takes MIN(略名称). The
            ' join keeps only 品名コード ' ' with a nonzero work kind, so each SF600 row matches at
            ' most one A row and is not duplicated.
            .AppendLine(" SELECT 工事コード, 工種コード, 品名コード, MIN(略名称) AS 工種名 ")
            .AppendLine(String.Format(" FROM {0}.dbo.KF23 ", CkrConnectionInfo.InitialDatabaseCom))
            .AppendLine(" GROUP BY 工事コード, 工種コード, 品名コード) AS A ON (")
            .AppendLine(" A.工事コード = SF600.工事コード AND ")
            .AppendLine(" A.工種コード = SF600.工種コード AND ")
            .AppendLine(" A.工種コード <> 0 AND A.品名コード = ' ') ")
            .AppendLine(String.Format("WHERE SF600.会社コード = {0} ", f_intCompCd))
            .AppendLine(String.Format("AND SF600.処理月数 = {0} ", f_intShoriMonth))
            If f_intTaishokKbn = ENM_TAISHOK_KBN.TaishokNo Then
                ' With 退職者を印刷しない chosen, employees whose 就労状況 is 2 are excluded.
                .AppendLine(String.Format("AND SF200.就労状況 <> {0} ", 2))
            End If
            ' AppendFormat adds no line break, so these four range conditions share one line;
            ' their trailing spaces keep the clauses apart.
            .AppendFormat(String.Format("AND SF600.社員NO BETWEEN {0} AND {1} ", f_clsPrintFil.ShainStart, f_clsPrintFil.ShainEnd))
            .AppendFormat(String.Format("AND SF600.作業日付 BETWEEN {0} AND {1} ", f_clsPrintFil.NippoStartYmd, f_clsPrintFil.NippoEndYmd))
            .AppendFormat(String.Format("AND SF600.工事コード BETWEEN {0} AND {1} ", f_clsPrintFil.KojiStart, f_clsPrintFil.KojiEnd))
            .AppendFormat(String.Format("AND SF600.データNo BETWEEN {0} AND {1} ", f_clsPrintFil.FromDenNo, f_clsPrintFil.ToDenNo))
            '印刷順に作業日報ＤＢを読み込む必要がある。　
            Select Case f_intPrtOrder
                Case ENM_PRT_ORDER.PrtShain
                    .AppendLine("ORDER BY SF600.社員NO, SF600.作業日付, SF600.工事コード ")
                Case ENM_PRT_ORDER.PrtSagyo
                    .AppendLine("ORDER BY SF600.作業日付, SF600.工事コード, SF600.社員NO ")
                Case ENM_PRT_ORDER.PrtKoji
                    .AppendLine("ORDER BY SF600.工事コード, SF600.作業日付, SF600.社員NO ")
            End Select
        End With

        Try
            dtbNippo = f_clsConKyu.GetDataTable(strSQL.ToString)

            ' No matching rows shows a message and returns False, and both callers then stop
            ' quietly.
            If dtbNippo.Rows.Count = 0 Then
                CkrMessage.ShowInfomation("作成対象のデータがありません。")
                Return False
            End If

            ' In Excel mode, each run starts a new list, so records from an earlier run are not
            ' printed again.
            If Me.IsShoriKbn = 0 Then
                ' Excel出力であれば、初期化
                If m_PrintData IsNot Nothing Then
                    m_PrintData = Nothing
                End If

                m_PrintData = New List(Of ClsPrintData)
            Else
                '印刷順毎に帳票レイアウト格納dataTableを生成する
                Select Case f_intPrtOrder
                    ' In CSV mode, the layout table is chosen by sort order; an order that matches
                    ' no member ends the run with the no-data message.
                    Case ENM_PRT_ORDER.PrtShain : m_dtbCsvData = MakeCSVLayouts1()
                    Case ENM_PRT_ORDER.PrtSagyo : m_dtbCsvData = MakeCSVLayouts2()
                    Case ENM_PRT_ORDER.PrtKoji : m_dtbCsvData = MakeCSVLayouts3()
                    Case Else
                        'データが無いときの処理
                        CkrMessage.ShowInfomation("作成対象のデータがありません。")
                        Return False
                End Select
            End If

            For Each drwTemp As DataRow In dtbNippo.Rows

                Dim clsPrintData As New ClsPrintData

                clsPrintData.intSHAINCD = CkrFunc.CnvCInt(drwTemp("社員NO"), 0)
                clsPrintData.intKOJICD = CkrFunc.CnvCInt(drwTemp("工事コード"), 0)
                clsPrintData.intSAGYODAY = CkrFunc.CnvCInt(drwTemp("作業日付"), 0)
                clsPrintData.SHAINCD = CkrFunc.CnvCStr(drwTemp("社員NO"), "")
                clsPrintData.SHAINNM = CkrFunc.CnvCStr(drwTemp("社員名"), "")
                clsPrintData.KOJICD = CkrFunc.CnvCStr(drwTemp("工事コード"), "")
                ' Construction code 0 is labelled 工事外作業 instead of being looked up in KF22.
                If CkrFunc.CnvCInt(drwTemp("工事コード"), 0) = 0 Then
                    clsPrintData.KOJINM = "工事外作業"
                Else
                    clsPrintData.KOJINM = CkrFunc.CnvCStr(drwTemp("工事名"), "")
                End If
                ' 作業日付 is a yyyymmdd integer split by arithmetic: value \ 10000 is the year,
                ' (value Mod 10000) \ 100 the month, and value Mod 100 the day. A value of 0 gives
                ' "0/0/0", which DateTime.Parse rejects; the Catch below reports that and returns
                ' False.
                Dim iYear As Integer = CkrFunc.CnvCInt(drwTemp("作業日付"), 0) \ 10000
                Dim iMonth As Integer = (CkrFunc.CnvCInt(drwTemp("作業日付"), 0) Mod 10000) \ 100
                Dim iDay As Integer = CkrFunc.CnvCInt(drwTemp("作業日付"), 0) Mod 100
                Dim yobi As DateTime = DateTime.Parse(String.Format("{0}/{1}/{2}", iYear, iMonth, iDay))
                ' "ddd" gives the abbreviated day name in the current culture, wrapped in
                ' full-width brackets.
                clsPrintData.SAGYOYOBI = String.Format("（{0}）", yobi.ToString("ddd"))
                ' The Excel output appends the weekday to the date, while the CSV output keeps it
                ' in its own 曜日 column.
                If Me.IsShoriKbn = 0 Then
                    clsPrintData.SAGYODAY = CkrCmnFunc.MakeShoriYmdStringKy(CkrFunc.CnvCInt(drwTemp("作業日付"), 0)) & clsPrintData.SAGYOYOBI
                Else
                    clsPrintData.SAGYODAY = CkrCmnFunc.MakeShoriYmdStringKy(CkrFunc.CnvCInt(drwTemp("作業日付"), 0))
                End If
                clsPrintData.KYUKBN = ""
                ' Work kind 0 leaves both the code and the name blank, whatever A returned.
                If CkrFunc.CnvCInt(drwTemp("工種コード"), 0) = 0 Then
                    clsPrintData.KOSHUCD = ""
                    clsPrintData.KOSHUNM = ""
                Else
                    clsPrintData.KOSHUCD = CkrFunc.CnvCStr(drwTemp("工種コード"), "")
                    clsPrintData.KOSHUNM = CkrFunc.CnvCStr(drwTemp("工種名"), "")
                End If

                clsPrintData.SHOKUSHUCD = CkrFunc.CnvCStr(drwTemp("品名コード"), "")
                clsPrintData.SHOKUSHUNM = CkrFunc.CnvCStr(drwTemp("品名摘要"), "")
                clsPrintData.BIKO = CkrFunc.CnvCStr(drwTemp("備考"), "")
                clsPrintData.DENNO = CkrFunc.CnvCInt(drwTemp("データNo"), 0)
                ' Zero hours print as blank; other values are formatted by ConvLongTime according
                ' to the time mode loaded by GetJikanKbn.
                If CkrFunc.CnvCInt(drwTemp("基準内"), 0) <> 0 Then
                    clsPrintData.KIJYUN = CkrCmnFunc.ConvLongTime(CkrFunc.CnvCInt(drwTemp("基準内"), 0), Me.JikanKbn)
                Else
                    clsPrintData.KIJYUN = ""
                End If
                If CkrFunc.CnvCInt(drwTemp("時間外時間"), 0) <> 0 Then
                    clsPrintData.ZANGYO = CkrCmnFunc.ConvLongTime(CkrFunc.CnvCInt(drwTemp("時間外時間"), 0), Me.JikanKbn)
                Else
                    clsPrintData.ZANGYO = ""
                End If
                If CkrFunc.CnvCInt(drwTemp("内深夜時間"), 0) <> 0 Then
                    clsPrintData.SHINYA = CkrCmnFunc.ConvLongTime(CkrFunc.CnvCInt(drwTemp("内深夜時間"), 0), Me.JikanKbn)
                Else
                    clsPrintData.SHINYA = ""
                End If
                ' 入力区分 1 takes precedence over 削除ＦＬＧ: such rows always show 予定. Otherwise flag 2
                ' shows 修正, 3 shows 削除, and any other value shows nothing.
                If CkrFunc.CnvCInt(drwTemp("入力区分"), 0) = 1 Then
                    clsPrintData.KBN = "予定"
                Else
                    Select Case CkrFunc.CnvCInt(drwTemp("削除ＦＬＧ"), 0)
                        Case 2 : clsPrintData.KBN = "修正"
                        Case 3 : clsPrintData.KBN = "削除"
                        Case Else : clsPrintData.KBN = ""
                    End Select
                End If
                '値が1の時、通常なので出力しない。
                Select Case CkrFunc.CnvCInt(drwTemp("休日区分"), 0)
                    ' 2 and 3 are labelled; any other value, including 0 from a null, leaves the
                    ' cell blank.
                    Case 2 : clsPrintData.KYUKBN = "休日"
                    Case 3 : clsPrintData.KYUKBN = "公休"
                    Case Else : clsPrintData.KYUKBN = ""
                End Select

                ' The same record object goes to the Excel list or straight into the CSV table,
                ' depending on IsShoriKbn.
                If Me.IsShoriKbn = 0 Then
                    'EXCELへは行単位で出力する
                    m_PrintData.Add(clsPrintData)
                Else
                    'CSVへ出力する
                    AddCsvData(clsPrintData)
                End If
            Next

            Return True

        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' 時間換算区分を求める
    ''' </summary>
    Private Function GetJikanKbn() As Integer

        ' Reads the time conversion mode for the company and month from SF010 into JikanKbn, which
        ' MakePrintdata uses when formatting hours.
        Dim sbSql As New StringBuilder

        With sbSql

            .AppendLine("SELECT ")
            .AppendLine("時間換算区分 ")
            .AppendLine("FROM SF010 ")
            .AppendLine("WHERE ")
            .AppendFormat("会社コード = {0} AND ", f_intCompCd)
            .AppendFormat("処理月数 = {0} ", f_intShoriMonth)
        End With

        Try
            ' A null or missing scalar becomes 0 through the CnvCInt fallback. Only an exception
            ' makes this function return KYS_RTN_ERROR.
            JikanKbn = CkrFunc.CnvCInt(f_clsConKyu.ExecuteScaler(sbSql.ToString), 0)
        Catch ex As Exception
            Call CkrMessage.ShowErrorMessage(ex, "")
            Return KYS_RTN_ERROR
        End Try

        Return KYS_RTN_NORMAL
    End Function

End Class
