Imports System.Data.SQLite

Namespace BelvoRo.VB

Public Class SQLiteClass
    Inherits BaseDatabase

    ''' <summary>
    ''' Opened by the constructor and shared by every command; Disconnect closes, disposes and
    ''' clears it.
    ''' </summary>
    Private mConnection As New SQLiteConnection
    ''' <summary>
    ''' Holds the transaction from BeginTransaction; Commit and Rollback end it, reset it to
    ''' Nothing, and do nothing while it is Nothing.
    ''' </summary>
    Private mTrans As SQLiteTransaction
    Private mSQL As String

    Public Overloads ReadOnly Property Connection() As SQLiteConnection
        Get
            Connection = mConnection
        End Get
    End Property

    Public Property SQL() As String
        Get
            Return mSQL
        End Get
        Set(ByVal value As String)
            mSQL = value
        End Set
    End Property

    '===============================================================
    '機能：コンストラクタ
    '
    '引数：vFilePath     I         データベースファイルのパス
    '
    '戻値：なし
    '
    '機能説明：
    '
    '備考：
    '===============================================================
    Public Sub New(ByVal vFilePath As String)

        With mConnection
            ' Version=3 selects the SQLite 3 format in the System.Data.SQLite connection string;
            ' the path is inserted as given.
            .ConnectionString = "Data Source=" & vFilePath & ";Version=3"

            ' Although the loop runs to 7, a failure with the counter above 4 rethrows, so at most
            ' five Open attempts are made: failures 1 to 4 call CommonLibClass.Sleep(100) and
            ' retry, and a fifth failure sleeps once more and rethrows the original exception.
            Dim mCount As Integer

            '接続出来ない場合はリトライ

            For mCount = 1 To 7

                Try
                    .Open()

                Catch ex As Exception
                    CommonLibClass.Sleep(100)
                    If mCount > 4 Then
                        Throw ex
                    End If
                    Continue For

                End Try

                ' Reached only when Open succeeds, ending the retries.
                Exit For

            Next

        End With

    End Sub

    Public Overrides Sub BeginTransaction()
        mTrans = mConnection.BeginTransaction
    End Sub

    Public Overrides Sub Commit()
        If mTrans Is Nothing Then
            Exit Sub
        End If
        mTrans.Commit()
        ' Disposing and clearing the field lets BeginTransaction start a fresh transaction and
        ' turns a second Commit or Rollback into a no-op.
        mTrans.Dispose()
        mTrans = Nothing
    End Sub

    Public Overrides Sub Rollback()
        If mTrans Is Nothing Then
            Exit Sub
        End If
        mTrans.Rollback()
        mTrans.Dispose()
        mTrans = Nothing
    End Sub
    Public Overrides Sub ExecuteNonQuery(ByVal vSql As String)
        Using mCmd As SQLiteCommand = mConnection.CreateCommand
            Try
                ' Recorded before running so the error message and the SQL property show the
                ' statement that failed.
                mSQL = vSql
                With mCmd
                    .CommandText = vSql
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
                ' Only the message of the original exception is carried over, followed by the SQL
                ' in quotes.
                Throw New Exception("SQLiteClass.ExecuteNonQuery:" & ex.Message & " SQL=""" & mSQL & """")
            End Try
        End Using
    End Sub

    Public Overrides Function GetReader(ByVal vSQL As String) As BaseDataReader
        mSQL = vSQL
        ' The command is disposed when the Using block ends, right after the reader is wrapped and
        ' returned; the caller holds the returned reader and closes it, as Read and GetTableList
        ' do.
        Using mCmd As New SQLiteCommand(vSQL, mConnection)
            Try
                Dim mReader As SQLiteDataReader = mCmd.ExecuteReader()
                Return New MySQLiteDataReader(mReader)
            Catch ex As Exception
                Throw New Exception("SQLiteClass.GetReader:" & ex.Message & " SQL=""" & mSQL & """")
            End Try
        End Using
    End Function

    Public Overrides Sub Read(ByVal aReadAfter As ReadAfter, ByVal aSql As String)
        Dim mReader As BaseDataReader = Nothing
        ' aReadAfter is called once per row with the reader on that row and a 1-based row number,
        ' so the first row gets 1.
        Dim mCount As Integer = 1

        Try
            mReader = GetReader(aSql)
            With mReader
                While .Read()
                    aReadAfter(mReader, mCount)
                    mCount += 1
                End While
            End With
        Catch ex As Exception
            ' Errors from GetReader or from the callback are wrapped again here, so a failing
            ' query carries both the GetReader and the Read prefix.
            Throw New Exception("SQLiteClass.Read:" & ex.Message & " SQL=""" & aSql & """")
        Finally
            If mReader IsNot Nothing Then
                mReader.Close()
            End If
        End Try

    End Sub

    Public Overrides Function ExistsTable(ByVal vTableName As String) As Boolean
        Return ExistsAny(vTableName, "table")
    End Function
    Public Function ExistsView(ByVal vViewName As String) As Boolean
        Return ExistsAny(vViewName, "view")
    End Function

    Public Function ExistsIndex(ByVal vIndexName As String) As Boolean
        Return ExistsAny(vIndexName, "index")
    End Function

    ''' <summary>
    ''' Builds select count(*) from sqlite_master with type and name conditions, passing False to
    ''' AddTable so SqlCreateClass skips its table and column checks, which would otherwise call
    ''' GetTableList on this same object.
    ''' </summary>
    Private Function ExistsAny(ByVal vName As String, ByVal vTypeName As String) As Boolean
        Dim mSqlCreate As New SqlCreateClass(New SqlModuleSQLite, Me)
        With mSqlCreate
            .AddTable("sqlite_master", False)
            .PushItem("count(*)")
            With .Block("and", "条件", "")
                .AddOperator("type", "=", vTypeName, SqlCreateClass.enumDataType.T_STRING, "")
                .AddOperator("name", "=", vName, SqlCreateClass.enumDataType.T_STRING, "")
            End With
            ' The one-argument Block call fetches the block created just above; its CreateWhere
            ' text becomes the where clause.
            .Where = .Block("条件").CreateWhere
        End With
        Dim mSql As String = mSqlCreate.CreateSelect

        Dim mCmd As New SQLiteCommand(mSql, mConnection)
        Dim mReader As SQLiteDataReader = mCmd.ExecuteReader()
        Try
            With mReader
                ' count(*) yields one row; zero means no object of that type and name, and if no
                ' row were read the function returns its default False.
                While .Read()
                    If mReader.GetInt16(0) = 0 Then
                        ExistsAny = False
                    Else
                        ExistsAny = True
                    End If
                End While
            End With
        Catch ex As Exception
            Throw New Exception("SQLiteClass.GetTableList:" & ex.Message & " SQL=""" & mSqlCreate.SQL & """")
        Finally
            If mReader IsNot Nothing Then
                mReader.Close()
            End If
            If mCmd IsNot Nothing Then
                mCmd.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns the names of all tables and views as dictionary keys with empty values, the form
    ''' AddTableSub in SqlCreateClass tests with ContainsKey.
    ''' </summary>
    Public Overrides Function GetTableList() As Dictionary(Of String, String)
        Dim mSqlCreate As New SqlCreateClass(New SqlModuleSQLite, Me)
        Dim mReader As MySQLiteDataReader
        Dim mHash As New Dictionary(Of String, String)
        With mSqlCreate
            .AddTable("sqlite_master", False)
            .PushItem("name")
            With .Block("or", "条件", "")
                .AddOperator("type", "=", "table", SqlCreateClass.enumDataType.T_STRING, "")
                .AddOperator("type", "=", "view", SqlCreateClass.enumDataType.T_STRING, "")
            End With
            .Where = .Block("条件").CreateWhere
        End With
        Dim mSql As String = mSqlCreate.CreateSelect()
        mReader = GetReader(mSql)

        Try
            With mReader
                While .Read()
                    ' Add throws on a repeated key, which the Catch wraps with the SQL.
                    mHash.Add(.GetString("name"), "")
                End While
            End With
        Catch ex As Exception
            Throw New Exception("SQLiteClass.GetTableList:" & ex.Message & " SQL=""" & mSqlCreate.SQL & """")
        Finally
            If mReader IsNot Nothing Then
                mReader.Close()
            End If
        End Try

        Return mHash
    End Function

    ''' <summary>
    ''' Expects a query whose first column is an integer, such as a count; the first row's value is
    ''' returned from inside the loop, Finally still closes the reader and command, and a query with
    ''' no rows gives 0.
    ''' </summary>
    Public Overrides Function GetRecordCount(ByVal vSql As String) As Integer
        Dim mCmd As New SQLiteCommand(vSql, mConnection)
        Dim mReader As SQLiteDataReader = Nothing
        Try
            mReader = mCmd.ExecuteReader()
            With mReader
                While .Read()
                    Return .GetInt32(0)
                End While
            End With
        Catch ex As Exception
            Throw New Exception("SQLiteClass.GetRecordCount:" & ex.Message & " SQL=""" & vSql & """")
        Finally
            If mReader IsNot Nothing Then
                mReader.Close()
            End If
            If mCmd IsNot Nothing Then
                mCmd.Dispose()
            End If
        End Try

        Return 0

    End Function

#Region "ItemList"

    Public Overloads Overrides Function GetTableItemList(ByVal vTableName As String) As DataClass
        Return GetTableItemListSub(vTableName, Nothing)
    End Function

    Public Overloads Overrides Function GetTableItemList(ByVal vTableName As String, ByVal vData As DataClass) As DataClass
        Return GetTableItemListSub(vTableName, vData)
    End Function

    Private Function GetTableItemListSub(ByVal vTableName As String, ByVal vData As DataClass) As DataClass

        Dim mSqlCreate As New SqlCreateClass(New SqlModuleSQLite, Me)

        Dim mReader As BaseDataReader = Nothing

        Dim mDC As DataClass

        If vData Is Nothing Then
            mDC = New DataClass
        Else
            mDC = vData
        End If

        mSqlCreate.SQL = "PRAGMA table_info(" & vTableName & ");"

        Try
            mReader = GetReader(mSqlCreate.SQL)
            With mReader
                Do While .Read()
                    With mDC.CreateThread(mReader.GetString("name"))
                        .AddData(mReader.GetString("name"), "name")
                        .AddData(mReader.GetString("type").ToLower(), "type")
                    End With
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("SQLiteClass.GetTableItemList:" & ex.Message & " SQL=""" & mSqlCreate.SQL & """")
        Finally
            If mReader IsNot Nothing Then
                mReader.Close()
            End If
        End Try

        Return mDC

    End Function

#End Region

    Public Overrides Sub Disconnect()
        ' The Nothing check makes a second Disconnect do nothing.
        If mConnection IsNot Nothing Then
            mConnection.Close()
            mConnection.Dispose()
            mConnection = Nothing
        End If
    End Sub


End Class
End Namespace
