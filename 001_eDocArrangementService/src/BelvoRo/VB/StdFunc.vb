' Declares abstract database access. BaseDatabase covers transactions, running statements, reading
' results and table metadata. BaseDataReader reads columns of the current row by name rather than
' by position.
Namespace BelvoRo.VB
#Region "データベースアクセス抽象クラス"
Public MustInherit Class BaseDatabase
    ''' <summary>
    ''' Read takes this callback together with a SQL string; the signature hands the callback the
    ''' reader and a Long line counter.
    ''' </summary>
    Public Delegate Sub ReadAfter(ByVal aReader As BaseDataReader, ByVal aLineCounter As Long)
    Public MustOverride Sub BeginTransaction() 'トランザクション開始
    Public MustOverride Sub Commit()
    Public MustOverride Sub Rollback()
    Public MustOverride Sub ExecuteNonQuery(ByVal vSql As String)
    ''' <summary>
    ''' GetProcNoSub closes the reader it gets here once it has read its row.
    ''' </summary>
    Public MustOverride Function GetReader(ByVal vSQL As String) As BaseDataReader
    Public MustOverride Sub Read(ByVal aReadAfter As ReadAfter, ByVal aSql As String)
    ''' <summary>
    ''' Lets callers create a table only when it is absent, as AppFileListClass does at start-up.
    ''' </summary>
    Public MustOverride Function ExistsTable(ByVal vTableName As String) As Boolean
    Public MustOverride Function GetTableList() As Dictionary(Of String, String)
    ''' <summary>
    ''' Takes a full SQL statement rather than a table name, so the count can follow any query.
    ''' </summary>
    Public MustOverride Function GetRecordCount(ByVal vSql As String) As Integer
    Public MustOverride Function GetTableItemList(ByVal vTableName As String) As DataClass
    Public MustOverride Function GetTableItemList(ByVal vTableName As String, ByVal vData As DataClass) As DataClass
    Public MustOverride Sub Disconnect()
End Class
''' <summary>
''' GetProcNoSub uses the Boolean from Read to tell whether a row exists and only then calls
''' GetInt32 with the column name.
''' </summary>
Public MustInherit Class BaseDataReader
    Public MustOverride Function Read() As Boolean
    Public MustOverride Sub Close()
    ''' <summary>
    ''' Lets a caller test a column for NULL before a typed getter such as GetInt32 is used on it.
    ''' </summary>
    Public MustOverride Function IsDBNull(ByVal aName As String) As Boolean
    Public MustOverride Function GetString(ByVal aName As String) As String
    Public MustOverride Function GetInt16(ByVal aName As String) As Int16
    Public MustOverride Function GetInt32(ByVal aName As String) As Int32
    Public MustOverride Function GetInt64(ByVal aName As String) As Int64
    Public MustOverride Function GetBoolean(ByVal aName As String) As Boolean
    Public MustOverride Function GetByte(ByVal aName As String) As Byte
    Public MustOverride Function GetChar(ByVal aName As String) As Char
    Public MustOverride Function GetDataTypeName(ByVal aName As String) As String
    Public MustOverride Function GetDateTime(ByVal aName As String) As Date
    Public MustOverride Function GetDecimal(ByVal aName As String) As Decimal
    Public MustOverride Function GetDouble(ByVal aName As String) As Double
    Public MustOverride Function GetFieldType(ByVal aName As String) As System.Type
    Public MustOverride Function GetFloat(ByVal aName As String) As Single
    Public MustOverride Function GetGuid(ByVal aName As String) As System.Guid
    Public MustOverride Function GetName(ByVal aName As String) As String
    Public MustOverride Function GetValue(ByVal aName As String) As Object
End Class
#End Region
End Namespace
