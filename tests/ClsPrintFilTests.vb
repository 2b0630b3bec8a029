Imports CKRBASELIBRARY
Imports Npgsql

''' <summary>
''' Builds the schema of src/schema.sql afresh on the database that CkrConnectionInfo names, with
''' the rows the tests read.
''' </summary>
Public Class DatabaseFixture

    ''' <summary>
    ''' The schema is dropped with CASCADE and rebuilt from schema.sql in one command, so every run
    ''' of this class starts from the same tables holding only the rows inserted below.
    ''' </summary>
    Public Sub New()
        Using conn As New NpgsqlConnection(CkrConnectionInfo.ConnectionStringKyu)
            conn.Open()
            Using cmd As New NpgsqlCommand("DROP SCHEMA IF EXISTS dbo CASCADE; " & File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")), conn)
                cmd.ExecuteNonQuery()
            End Using
            ' Each tuple is company, month, employee code and name; 30 (month 5) and 40 (company
            ' 2) exist only so the tests can show that a lookup filters by both company and month.
            For Each row In {(1, 4, 10, "山田 太郎"), (1, 4, 20, "鈴木 花子"), (1, 5, 30, "佐藤 次郎"), (2, 4, 40, "田中 三郎")}
                Using cmd As New NpgsqlCommand("INSERT INTO dbo.SF200 (会社コード, 処理月数, 社員コード, 社員名) VALUES (@comp, @month, @code, @name)", conn)
                    cmd.Parameters.AddWithValue("comp", row.Item1)
                    cmd.Parameters.AddWithValue("month", row.Item2)
                    cmd.Parameters.AddWithValue("code", row.Item3)
                    cmd.Parameters.AddWithValue("name", row.Item4)
                    cmd.ExecuteNonQuery()
                End Using
            Next
            For Each row In {(100, "本社ビル新築工事"), (200, "駅前改修工事")}
                Using cmd As New NpgsqlCommand("INSERT INTO dbo.KF22 (工事コード, 工事名) VALUES (@code, @name)", conn)
                    cmd.Parameters.AddWithValue("code", row.Item1)
                    cmd.Parameters.AddWithValue("name", row.Item2)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

End Class

Public Class ClsPrintFilTests
    Implements IClassFixture(Of DatabaseFixture)

    <Fact>
    Public Sub StartDateMovesBackOneMonth()
        ' The third constructor argument moves back one month and keeps the day: 20240316 gives
        ' 20240216, and the January case crosses the year, 20240116 giving 20231216.
        Assert.Equal(20240216, New ClsPrintFil(1, 4, 20240316, 20240415).NippoStartYmd)
        Assert.Equal(20231216, New ClsPrintFil(1, 1, 20240116, 20240215).NippoStartYmd)
    End Sub

    <Fact>
    Public Sub EmployeeCodeGivesNameOfCompanyAndMonth()
        Dim clsFil As New ClsPrintFil(1, 4, 20240316, 20240415)
        clsFil.ShainStart = 10
        clsFil.ShainEnd = 20
        ' Names come from SF200 rows matching the company 1 and month 4 passed to the constructor.
        Assert.Equal("山田 太郎", clsFil.ShainStartName)
        Assert.Equal("鈴木 花子", clsFil.ShainEndName)

        ' 30 is an employee of month 5, 40 one of company 2, 999 no one
        clsFil.ShainStart = 30
        clsFil.ShainEnd = 40
        ' A code with no matching row for that company and month gives an empty string, not
        ' Nothing.
        Assert.Equal("", clsFil.ShainStartName)
        Assert.Equal("", clsFil.ShainEndName)
        clsFil.ShainEnd = 999
        Assert.Equal("", clsFil.ShainEndName)
    End Sub

    <Fact>
    Public Sub ConstructionCodeGivesName()
        Dim clsFil As New ClsPrintFil(1, 4, 20240316, 20240415)
        clsFil.KojiStart = 100
        clsFil.KojiEnd = 200
        Assert.Equal("本社ビル新築工事", clsFil.KojiStartName)
        Assert.Equal("駅前改修工事", clsFil.KojiEndName)

        clsFil.KojiEnd = 555
        Assert.Equal("", clsFil.KojiEndName)
    End Sub

    <Fact>
    Public Sub SameCodeAgainRaisesNoPropertyChanged()
        Dim clsFil As New ClsPrintFil(1, 4, 20240316, 20240415)
        clsFil.ShainStart = 10
        clsFil.KojiStart = 100
        Dim lstChanged As New List(Of String)
        ' The handler is attached only after the first assignments, so only the repeated and
        ' changed sets below are recorded.
        AddHandler clsFil.PropertyChanged, Sub(sender, e) lstChanged.Add(e.PropertyName)

        clsFil.ShainStart = 10
        clsFil.KojiStart = 100
        Assert.Empty(lstChanged)

        clsFil.KojiStart = 200
        ' Assert.Equal compares the sequences in order, so the name's notification must come after
        ' the code's.
        Assert.Equal({"KojiStart", "KojiStartName"}, lstChanged)
    End Sub

End Class
