' Holds Start/End code ranges, date bounds and DenNo bounds for a CompCd and SyoriTuki, and
' notifies bound views through INotifyPropertyChanged. Every setter goes through SetValue, which
' stores the value and raises PropertyChanged only when it differs from the stored one. Changing
' KojiStart/KojiEnd or ShainStart/ShainEnd runs a database lookup and writes the result into the
' matching Name property, which raises its own notification. GetShainName reads CompCd and
' SyoriTuki, so those must be set before any Shain code, as the constructor does.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports CKRBASELIBRARY
Imports COMLIBRARY
Imports System.Data.SqlClient

Public Class ClsPrintFil
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property CompCd As Integer
        Get
            Return _CompCd
        End Get
        Set(value As Integer)
            SetValue(_CompCd, value, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _CompCd As Integer

    Public Property SyoriTuki As Integer
        Get
            Return _SyoriTuki
        End Get
        Set(value As Integer)
            SetValue(_SyoriTuki, value, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _SyoriTuki As Integer

    Public Property KojiStart As Integer
        Get
            Return _KojiStart
        End Get
        Set(value As Integer)
            ' The name query runs only when the code actually changes, so reassigning the same
            ' code costs no database call.
            If (SetValue(_KojiStart, value, EqualityComparer(Of Integer).Default)) Then
                KojiStartName = GetKojiName(value)
            End If
        End Set
    End Property
    Private _KojiStart As Integer

    Public Property KojiEnd As Integer
        Get
            Return _KojiEnd
        End Get
        Set(value As Integer)
            If (SetValue(_KojiEnd, value, EqualityComparer(Of Integer).Default)) Then
                KojiEndName = GetKojiName(value)
            End If
        End Set
    End Property
    Private _KojiEnd As Integer

    Public Property KojiStartName As String
        Get
            Return _KojiStartName
        End Get
        Set(value As String)
            SetValue(_KojiStartName, value, StringComparer.Ordinal)
        End Set
    End Property
    Private _KojiStartName As String

    Public Property KojiEndName As String
        Get
            Return _KojiEndName
        End Get
        Set(value As String)
            SetValue(_KojiEndName, value, StringComparer.Ordinal)
        End Set
    End Property
    Private _KojiEndName As String

    Public Property ShainStart As Integer
        Get
            Return _ShainStart
        End Get
        Set(value As Integer)
            If (SetValue(_ShainStart, value, EqualityComparer(Of Integer).Default)) Then
                ShainStartName = GetShainName(value)
            End If
        End Set
    End Property
    Private _ShainStart As Integer

    Public Property ShainEnd As Integer
        Get
            Return _ShainEnd
        End Get
        Set(value As Integer)
            If (SetValue(_ShainEnd, value, EqualityComparer(Of Integer).Default)) Then
                ShainEndName = GetShainName(value)
            End If
        End Set
    End Property
    Private _ShainEnd As Integer

    Public Property ShainStartName As String
        Get
            Return _ShainStartName
        End Get
        Set(value As String)
            SetValue(_ShainStartName, value, StringComparer.Ordinal)
        End Set
    End Property
    Private _ShainStartName As String

    Public Property ShainEndName As String
        Get
            Return _ShainEndName
        End Get
        Set(value As String)
            SetValue(_ShainEndName, value, StringComparer.Ordinal)
        End Set
    End Property
    Private _ShainEndName As String


    Public Property NippoStartYmd As Integer
        Get
            Return _NippoStartYmd
        End Get
        Set(value As Integer)
            SetValue(_NippoStartYmd, value, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _NippoStartYmd As Integer

    Public Property NippoEndYmd As Integer
        Get
            Return _NippoEndYmd
        End Get
        Set(value As Integer)
            SetValue(_NippoEndYmd, value, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _NippoEndYmd As Integer

    Public Property FromDenNo As Integer
        Get
            Return _FromDenNo
        End Get
        Set(value As Integer)
            SetValue(_FromDenNo, value, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _FromDenNo As Integer

    Public Property ToDenNo As Integer
        Get
            Return _ToDenNo
        End Get
        Set(value As Integer)
            SetValue(_ToDenNo, value, EqualityComparer(Of Integer).Default)
        End Set
    End Property
    Private _ToDenNo As Integer

    Public Sub New(ByVal intCompCd As Integer, ByVal intSyoriTuki As Integer, ByVal intNippoStartYmd As Integer, ByVal intNippoEndYmd As Integer)
        ' Set before the Shain codes because GetShainName builds its query from CompCd and
        ' SyoriTuki; reversing the order would look names up with zeros.
        Me.CompCd = intCompCd
        Me.SyoriTuki = intSyoriTuki
        ' 0 equals the field's default, so SetValue returns False here and no lookup runs:
        ' KojiStartName stays Nothing after construction, while KojiEnd, ShainStart and ShainEnd
        ' differ from 0 and get their names queried.
        Me.KojiStart = 0
        Me.KojiEnd = 9999999
        Me.ShainStart = 1
        Me.ShainEnd = 9999
        ' The start date is a yyyymmdd integer moved back one month: (x Mod 10000) \ 100 extracts
        ' the month; for January, 20240115 - 8900 gives 20231215 (year -1, month +11), otherwise
        ' 20240315 - 100 gives 20240215. The day part is kept as is.
        If ((intNippoStartYmd Mod 10000) \ 100) = 1 Then
            Me.NippoStartYmd = intNippoStartYmd - 8900
        Else
            Me.NippoStartYmd = intNippoStartYmd - 100
        End If
        Me.NippoEndYmd = intNippoEndYmd
        Me.FromDenNo = -99999
        Me.ToDenNo = 999999
    End Sub

    ''' <summary>
    ''' Compares with the given comparer (Ordinal for strings, so any difference in characters
    ''' counts), stores and notifies on change, and returns whether it changed so setters can chain
    ''' a name lookup. CallerMemberName fills propertyName with the calling property, e.g.
    ''' "KojiEnd"; every call here leaves raiseeventtrigger at True.
    ''' </summary>
    Private Function SetValue(Of T)(ByRef storage As T, newValue As T, comparer As IEqualityComparer(Of T), Optional ByVal raiseeventtrigger As Boolean = True, <CallerMemberName> Optional ByVal propertyName As String = Nothing) As Boolean
        If (Not comparer.Equals(storage, newValue)) Then
            storage = newValue
            If (raiseeventtrigger) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>社員名称の取得（給与）　　  
    '''  </summary>
    '''  <param name="ShainCode">社員コード</param>  
    ''' <returns>社員名称</returns>
    Private Function GetShainName(ShainCode As Integer) As String

        ' Any failure, such as a connection or SQL error, is shown to the user and yields "", so
        ' the code stays set with a blank name; because setters call this, a dialog can appear
        ' from inside the constructor.
        Try
            Dim conn As New DataConnection(CkrConnectionInfo.ConnectionStringKyu)
            ' The row is keyed by CompCd, SyoriTuki and the code, all Integers formatted straight
            ' into the SQL text.
            Dim sqlstr = "select 社員名 from SF200 where 会社コード = {0} AND 処理月数 = {1} AND 社員コード={2}"
            Dim sql As String = String.Format(sqlstr, Me.CompCd, Me.SyoriTuki, ShainCode)
            Return CkrFunc.CnvCStr(conn.ExecuteScaler(sql), "")
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
            Return ""
        End Try

    End Function

    ''' <summary>工事名称の取得（COM)　　  
    '''  </summary>
    '''  <param name="KojiCode">工事コード</param>  
    ''' <returns>工事名称</returns>
    Private Function GetKojiName(KojiCode As Integer) As String

        Try
            Dim conn As New DataConnection(CkrConnectionInfo.ConnectionStringCom)
            ' Unlike the Shain lookup, this query filters by the code alone and reads through the
            ' Com connection rather than the Kyu one.
            Dim sqlstr = "select 工事名 from KF22 where 工事コード = {0}"
            Dim sql As String = String.Format(sqlstr, KojiCode)
            Return CkrFunc.CnvCStr(conn.ExecuteScaler(sql), "")
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
            Return ""
        End Try

    End Function

End Class
