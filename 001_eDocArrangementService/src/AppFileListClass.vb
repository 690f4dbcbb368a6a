''' <summary>
''' Keeps a per-run SQLite list of files grouped under named processes. Construction opens the
''' database, creates the ProcNo, FileList and FileListAfterEdit tables if they are absent, and then
''' empties all three, so each instance starts with no rows. GetProcNo turns a process name into an
''' integer key and inserts a ProcNo row on first use. Each add and remove of files then filters
''' FileList or FileListAfterEdit by that key. Statements other than table creation are built with
''' SqlCreateClass and run on the one mSQL connection. BeginTransaction, Commit and Rollback forward
''' to that connection so callers can group several calls into one transaction.
''' </summary>
Public Class AppFileListClass
    Private Const TABLE_FILE_LIST As String = "FileList"
    Private Const TABLE_FILE_LIST_AFTER_EDIT As String = "FileListAfterEdit"
    Private Const TABLE_PROC_NO As String = "ProcNo"
    Private WithEvents mSQL As BelvoRo.VB.SQLiteClass
    ''' <summary>
    ''' Exposes the shared connection so other code can run its own statements on the same
    ''' connection as this class.
    ''' </summary>
    Public Property SQL() As BelvoRo.VB.SQLiteClass
        Get
            Return Me.mSQL
        End Get
        Set(ByVal value As BelvoRo.VB.SQLiteClass)
            Me.mSQL = value
        End Set
    End Property
    ''' <summary>
    ''' Set once in the constructor and used only by CreateDatabase to open the connection.
    ''' </summary>
    Private mDbFilePath As String
    Public Sub New(ByVal vDbFilePath As String)
        Me.mDbFilePath = vDbFilePath
        ' Construction is destructive: CreateDatabase ends with ClearAll, so rows already in an
        ' existing database file are deleted before the object is usable.
        Me.CreateDatabase()
    End Sub
    Private Sub CreateDatabase()
        Me.mSQL = New BelvoRo.VB.SQLiteClass(Me.mDbFilePath)
        ' Table creation and the wipe that follows run in one transaction and are committed
        ' together at the end.
        Me.BeginTransaction()
        If mSQL.ExistsTable(TABLE_PROC_NO) = False Then
            ' ProcName is UNIQUE, so each process name maps to exactly one ProcNo; GetProcNoSub
            ' relies on this when it stops after the first row.
            mSQL.ExecuteNonQuery("create table ProcNo (ProcNo integer primary key AUTOINCREMENT, ProcName TEXT NOT NULL UNIQUE)")
            mSQL.ExecuteNonQuery("create index ProcNoIdx on ProcNo(ProcNo)")
        End If
        If mSQL.ExistsTable(TABLE_FILE_LIST) = False Then
            ' The key (ProcNo, Path, FileName) lets a file appear once per process; the same file
            ' under two processes gives two rows.
            mSQL.ExecuteNonQuery("create table FileList (ProcNo integer,Path , FileName, No integer, primary key (ProcNo, Path, FileName))")
        End If
        If mSQL.ExistsTable(TABLE_FILE_LIST_AFTER_EDIT) = False Then
            ' Level is part of the key, so the same file may be stored once per Level for a
            ' process; Group1 and Group2 are indexed for lookups by group.
            mSQL.ExecuteNonQuery("create table FileListAfterEdit (Level integer, ProcNo integer, Path , FileName, No integer, Group1, Group2, primary key (Level, ProcNo, Path , FileName))")
            mSQL.ExecuteNonQuery("create index FileListAfterEditNo on FileListAfterEdit(No)")
            mSQL.ExecuteNonQuery("create index FileListAfterEditGroup1Index on FileListAfterEdit(Group1)")
            mSQL.ExecuteNonQuery("create index FileListAfterEditGroup2Index on FileListAfterEdit(Group2)")
        End If
        Me.ClearAll()
        Me.Commit()
    End Sub
    Public Sub DisConnect()
        Me.mSQL.Disconnect()
    End Sub
    Public Sub BeginTransaction()
        Me.mSQL.BeginTransaction()
    End Sub
    Public Sub Rollback()
        Me.mSQL.Rollback()
    End Sub
    Public Sub Commit()
        Me.mSQL.Commit()
    End Sub
    ''' <summary>
    ''' Deletes the rows of the three tables with a new SqlCreateClass for each table and leaves the
    ''' table definitions in place; ProcNo rows go too, so keys handed out earlier are no longer
    ''' found by name.
    ''' </summary>
    Public Sub ClearAll()
        Dim aSqlCreateClass As New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)

        With aSqlCreateClass
            .AddTable(TABLE_FILE_LIST)
            Me.mSQL.ExecuteNonQuery(.CreateDelete)
        End With

        aSqlCreateClass = New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)
        With aSqlCreateClass
            .AddTable(TABLE_FILE_LIST_AFTER_EDIT)
            Me.mSQL.ExecuteNonQuery(.CreateDelete)
        End With

        aSqlCreateClass = New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)
        With aSqlCreateClass
            .AddTable(TABLE_PROC_NO)
            Me.mSQL.ExecuteNonQuery(.CreateDelete)
        End With
    End Sub
    Public Sub RemoveFile(ByVal vProcName As String, ByVal vPath As String, ByVal vFile As String)
        Dim aSqlCreateClass As New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)
        ' Looks up the key without creating it; for an unknown name this is -1, which
        ' AUTOINCREMENT never assigns, so nothing is deleted and no ProcNo row is added.
        Dim aProcNo As Integer = Me.GetProcNoSub(vProcName)

        With aSqlCreateClass
            .AddTable(TABLE_FILE_LIST)
            ' The three equality tests are joined with and, so only the row with this exact
            ' process, path and file name is deleted.
            With .Block("and", "条件", "")
                .AddOperator(TABLE_PROC_NO, "=", CStr(aProcNo), BelvoRo.VB.SqlCreateClass.enumDataType.T_NUMERIC, "")
                .AddOperator("Path", "=", vPath, BelvoRo.VB.SqlCreateClass.enumDataType.T_STRING, "")
                .AddOperator("FileName", "=", vFile, BelvoRo.VB.SqlCreateClass.enumDataType.T_STRING, "")
            End With
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
            Me.mSQL.ExecuteNonQuery(.CreateDelete)
        End With
    End Sub
    Public Sub RemoveFileAll(ByVal vProcName As String)
        Dim aSqlCreateClass As New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)
        ' Clears every FileList row of the process but keeps its ProcNo row and its
        ' FileListAfterEdit rows.
        Dim aProcNo As Integer = Me.GetProcNoSub(vProcName)

        With aSqlCreateClass
            .AddTable(TABLE_FILE_LIST)
            With .Block("and", "条件", "")
                .AddOperator(TABLE_PROC_NO, "=", CStr(aProcNo), BelvoRo.VB.SqlCreateClass.enumDataType.T_NUMERIC, "")
            End With
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
            Me.mSQL.ExecuteNonQuery(.CreateDelete)
        End With
    End Sub
    Public Sub RemoveFileAfterEditAll(ByVal vProcName As String)
        Dim aSqlCreateClass As New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)
        ' Counterpart of RemoveFileAll for FileListAfterEdit: rows of every Level for this process
        ' are cleared, while FileList and ProcNo are left alone.
        Dim aProcNo As Integer = Me.GetProcNoSub(vProcName)

        With aSqlCreateClass
            .AddTable(TABLE_FILE_LIST_AFTER_EDIT)
            With .Block("and", "条件", "")
                .AddOperator(TABLE_PROC_NO, "=", CStr(aProcNo), BelvoRo.VB.SqlCreateClass.enumDataType.T_NUMERIC, "")
            End With
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
            Me.mSQL.ExecuteNonQuery(.CreateDelete)
        End With
    End Sub

    ''' <summary>
    ''' Get-or-create: for a name not yet stored, AddProcName inserts it and the lookup runs again
    ''' to read the key SQLite assigned; a later call with the same name returns that same number
    ''' without inserting.
    ''' </summary>
    Public Function GetProcNo(ByVal vProcName As String) As Integer
        Dim aProcNo As Integer = Me.GetProcNoSub(vProcName)

        If aProcNo = -1 Then
            Me.AddProcName(vProcName)
            aProcNo = Me.GetProcNoSub(vProcName)
        End If
        Return aProcNo
    End Function
    Private Function GetProcNoSub(ByVal vProcName As String) As Integer
        Dim aSqlCreateClass As New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)
        ' -1 is the not-found result that GetProcNo and the Remove methods receive for an unknown
        ' name.
        Dim aProcNo As Integer = -1
        Dim aReader As BelvoRo.VB.BaseDataReader

        With aSqlCreateClass
            .AddTable(TABLE_PROC_NO)
            .PushItem(TABLE_PROC_NO)
            With .Block("and", "条件", "")
                .AddOperator("ProcName", "=", vProcName, BelvoRo.VB.SqlCreateClass.enumDataType.T_STRING, "")
            End With
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
            aReader = Me.mSQL.GetReader(.CreateSelect)
            With aReader
                ' ProcName is unique, so at most one row comes back; the loop reads that row and
                ' leaves.
                Do While .Read
                    aProcNo = .GetInt32(TABLE_PROC_NO)
                    Exit Do
                Loop
                ' The reader is closed on both the found and the not-found paths.
                .Close()
            End With
        End With
        Return aProcNo
    End Function

    Private Sub AddProcName(ByVal vProcName As String)
        Dim aSqlCreateClass As New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)

        With aSqlCreateClass
            .AddTable(TABLE_PROC_NO)
            ' Only ProcName is supplied; ProcNo is filled in by AUTOINCREMENT.
            .PushItemAndValue("ProcName", vProcName, BelvoRo.VB.SqlCreateClass.enumDataType.T_STRING)
            Me.mSQL.ExecuteNonQuery(.CreateInsert)
        End With
    End Sub
    Public Sub AddFileList(ByVal vProcName As String, ByVal vPath As String, ByVal vFileName As String, ByVal vNo As String)
        ' GetProcNo registers the process name if needed, so files can be added under a new name
        ' without a separate setup call.
        Dim aProcNo As Integer = Me.GetProcNo(vProcName)
        Dim aSqlCreateClass As BelvoRo.VB.SqlCreateClass

        With Me.mSQL
            aSqlCreateClass = New BelvoRo.VB.SqlCreateClass(New BelvoRo.VB.SqlModuleSQLite, Me.mSQL)
            With aSqlCreateClass
                .AddTable(TABLE_FILE_LIST)
                .PushItemAndValue(TABLE_PROC_NO, CStr(aProcNo), BelvoRo.VB.SqlCreateClass.enumDataType.T_STRING)
                .PushItemAndValue("Path", vPath, BelvoRo.VB.SqlCreateClass.enumDataType.T_STRING)
                .PushItemAndValue("FileName", vFileName, BelvoRo.VB.SqlCreateClass.enumDataType.T_STRING)
                ' No arrives as text, but the column is declared integer, so SQLite's type
                ' affinity stores numeric text as an integer.
                .PushItemAndValue("No", vNo, BelvoRo.VB.SqlCreateClass.enumDataType.T_STRING)
            End With
            ' Adding the same path and file name twice under one process breaks the FileList
            ' primary key.
            .ExecuteNonQuery(aSqlCreateClass.CreateInsert)
        End With
    End Sub
End Class
