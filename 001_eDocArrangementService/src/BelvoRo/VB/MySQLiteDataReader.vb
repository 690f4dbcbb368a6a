Namespace BelvoRo.VB

    ''' <summary>
    ''' [[SQLite]] - データリーダーラッパークラス
    ''' </summary>
    Public Class MySQLiteDataReader
        Inherits BaseDataReader

        ''' <summary>データーリーダー</summary>
        Private mSQLiteDataReader As System.Data.SQLite.SQLiteDataReader

        ''' <summary>
        ''' [コンストラクタ]
        ''' </summary>
        ''' <param name="aReader">SQLiteDataReader</param>
        Public Sub New(ByRef aReader As System.Data.SQLite.SQLiteDataReader)
            mSQLiteDataReader = aReader
        End Sub

        ''' <summary>
        '''  基礎となるデーターリーダーを返します
        ''' </summary>
        ''' <returns>データーリーダー</returns>
        Public ReadOnly Property BaseSQLiteDataReader() As System.Data.SQLite.SQLiteDataReader
            Get
                Return mSQLiteDataReader
            End Get
        End Property

        ''' <summary>
        ''' [[BaseDataReader]] - 読み込みます
        ''' </summary>
        ''' <returns>成否</returns>
        Public Overrides Function Read() As Boolean
            Return mSQLiteDataReader.Read()

        End Function

        ''' <summary>
        ''' [[BaseDataReader]] - データーリーダーを閉じます
        ''' </summary>
        Public Overrides Sub Close()
            mSQLiteDataReader.Close()
        End Sub

        ''' <summary>
        ''' [[BaseDataReader]] - 結果セットでの列の値が ([sqllink Null Values]) であるかどうかを示す値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        Public Overrides Function IsDBNull(ByVal aName As String) As Boolean
            With mSQLiteDataReader
                Return .IsDBNull(.GetOrdinal(aName))
            End With
        End Function


#Region "読み出し用関数"

        ' ↓このコーディングがかっこわるい

        ''' <summary>
        ''' [[BaseDataReader]] - System.String としてフィールドを取得します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>値</returns>
        Public Overrides Function GetString(ByVal aName As String) As String
            With mSQLiteDataReader
                Return .GetString(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Int16 としてフィールドを取得します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetInt16(ByVal aName As String) As Int16
            With mSQLiteDataReader
                Return .GetInt16(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Int32 としてフィールドを取得します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetInt32(ByVal aName As String) As Int32
            With mSQLiteDataReader
                Return .GetInt32(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Int64 としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetInt64(ByVal aName As String) As Int64
            With mSQLiteDataReader
                Return .GetInt64(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Boolean としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetBoolean(ByVal aName As String) As Boolean
            With mSQLiteDataReader
                Return .GetBoolean(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Byte としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        Public Overrides Function GetByte(ByVal aName As String) As Byte
            With mSQLiteDataReader
                Return .GetByte(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Char としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetChar(ByVal aName As String) As Char
            With mSQLiteDataReader
                Return .GetChar(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - フィールドのデータ型の名前を表す文字列を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>データ型</returns>
        Public Overrides Function GetDataTypeName(ByVal aName As String) As String
            With mSQLiteDataReader
                Return .GetDataTypeName(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.DateTime としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetDateTime(ByVal aName As String) As Date
            With mSQLiteDataReader
                Return .GetDateTime(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Decimal としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetDecimal(ByVal aName As String) As Decimal
            With mSQLiteDataReader
                Return .GetDecimal(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Double としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetDouble(ByVal aName As String) As Double
            With mSQLiteDataReader
                Return .GetDouble(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - 実行時のデータ型を表す System.Type としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetFieldType(ByVal aName As String) As Type
            With mSQLiteDataReader
                Return .GetFieldType(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Single としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetFloat(ByVal aName As String) As Single
            With mSQLiteDataReader
                Return .GetFloat(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Guid としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetGuid(ByVal aName As String) As System.Guid
            With mSQLiteDataReader
                Return .GetGuid(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - 指定した序数のフィールド名を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetName(ByVal aName As String) As String
            With mSQLiteDataReader
                Return .GetName(.GetOrdinal(aName))
            End With
        End Function
        ''' <summary>
        ''' [[BaseDataReader]] - System.Object としてフィールドの値を返します
        ''' </summary>
        ''' <param name="aName">列名</param>
        ''' <returns>フィールドの値</returns>
        Public Overrides Function GetValue(ByVal aName As String) As Object
            With mSQLiteDataReader
                Return .GetValue(.GetOrdinal(aName))
            End With
        End Function

#End Region

        ''' <summary>
        ''' [SQLite] - 表示されているカラム数を返します
        ''' </summary>
        ''' <returns>カラム数</returns>
        ''' <remarks>
        ''' [[SQLiteDataReader.VisibleFieldCount]]
        ''' </remarks>
        Public Function VisibleFieldCount() As Integer
            With mSQLiteDataReader
                Return .VisibleFieldCount
            End With
        End Function

    End Class

End Namespace
