' Builds insert, update, delete, select and rank SQL text from pieces supplied one call at a time.
' A caller first sets the table with AddTable, which with checking on loads the table list and the
' table's column list so that later PushItem, PushItemAndValue and AddOrder reject unknown names.
' Items and values are kept in parallel 1-based lists, values converted to literals by the
' SqlModuleInterface dialect. Where text is set through the Where property, often from a named
' SqlBlockClass returned by Block. Each Create method stores its result in the SQL property, and
' AllClear resets all state so the object can build another statement.
Namespace BelvoRo.VB

Public Class SqlCreateClass

#Region "列挙体定義"
    ''項目のデータ型を表す列挙体
    Public Enum enumDataType As Integer
        ''入力値は文字列
        T_STRING
        ''入力値は数値
        T_NUMERIC
        ''入力値は日付値
        T_DATE
    End Enum


    ''Order by 句の出力順を表す列挙体 [昇順 / 降順] を表す
    Public Enum enumOrder
        ''昇順
        ASC
        ''降順
        DESC
    End Enum
#End Region

#Region "メンバー変数"

    ''' <summary>
    ''' Table name written into every generated statement; set only by AddTableSub.
    ''' </summary>
    Private mTableName As String
    ''' <summary>
    ''' Condition text without the where keyword; CreateSelect keeps only the part before the first
    ''' semicolon, while CreateUpdate and CreateDelete use it whole.
    ''' </summary>
    Private mWhere As String
    Private mOtherOption As String
    Private mSQL As String
    ''' <summary>
    ''' Text placed after From in CreateUpdate only; blank or whitespace leaves that clause out.
    ''' </summary>
    Private mUpdateFrom As String

    ' 条件式オブジェクトを保持するためのコンテナー
    Private mBlockData As DataClass
    ' Select 句の項目列リストを格納するためのコンテナー
    Private mItem As New ArrayList
    ' 値列リストを格納するためのコンテナー
    Private mValue As New ArrayList
    ' Select 句の項目列を効率的に管理するためのデータ構造
    Private mIndex As New Hashtable
    ' - 生成する Order By 句の項目名を指定するための ArrayList
    Private mOrderbyName As New ArrayList
    ' - 生成する Order By 句の出力順(昇順|降順)を指定するための ArrayList
    Private mOrderbyOrder As New ArrayList

    ' SQL モジュール ( 方言定義モジュール )
    Private mSqlModule As SqlModuleInterface
    '存在するテーブルのリスト
    Private mTableList As Dictionary(Of String, String)
    'テーブルの項目リスト
    Private mItemList As DataClass
    'データベース
    Private mDatabase As BaseDatabase
    'テーブル情報チェックを行うか
    Private mItemCheck As Boolean = True

#End Region

    ' SQL 文に使用する Where 署名をセットする ( 'Where' 区は含まない )
    Public Property Where() As String
        Get
            Where = mWhere
        End Get
        Set(ByVal Value As String)
            mWhere = Value
        End Set
    End Property

    ' SQL 文に使用する OtherOption 署名をセットする ( OtherOption 部は含まない )
    Public Property OtherOption() As String
        Get
            OtherOption = mOtherOption
        End Get
        Set(ByVal Value As String)
            mOtherOption = Value
        End Set
    End Property

    ' メソッドの呼び出しにより生成された最後の SQL 命令を返す
    Public Property SQL() As String
        Get
            SQL = mSQL
        End Get
        Set(ByVal Value As String)
            mSQL = Value
        End Set
    End Property

    Public Property UpdateFrom() As String
        Get
            UpdateFrom = mUpdateFrom
        End Get
        Set(ByVal value As String)
            mUpdateFrom = value
        End Set
    End Property

    ''' <summary>
    ''' 1-based: Item(1) is the first pushed item, and 0, negatives or indexes past the count return
    ''' an empty string instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vIndex As Integer) As String
        Get
            If vIndex > mItem.Count Or vIndex <= 0 Then
                Item = ""
            Else
                Item = mItem(vIndex - 1)
            End If
        End Get
    End Property

    Public ReadOnly Property ItemCount() As Short
        Get
            ItemCount = mItem.Count
        End Get
    End Property

    ''' <summary>
    ''' Same 1-based rule as Item; an out-of-range index gives an empty string.
    ''' </summary>
    Public ReadOnly Property Value(ByVal vIndex As Integer) As String
        Get
            If vIndex > mValue.Count Or vIndex <= 0 Then
                Value = ""
            Else
                Value = mValue(vIndex - 1)
            End If
        End Get
    End Property

    Public ReadOnly Property ValueCount() As Integer
        Get
            ValueCount = mValue.Count
        End Get
    End Property

    Public ReadOnly Property SqlModule() As SqlModuleInterface
        Get
            Return mSqlModule
        End Get
    End Property

    Public ReadOnly Property TableList() As Dictionary(Of String, String)
        Get
            Return mTableList
        End Get
    End Property

    Public ReadOnly Property ItemList() As DataClass
        Get
            Return mItemList
        End Get
    End Property

    Public ReadOnly Property ItemCheck() As Boolean
        Get
            Return mItemCheck
        End Get
    End Property

    ' コンストラクタ
    Public Sub New(ByVal aSqlModule As SqlModuleInterface, ByVal vDatabase As BaseDatabase)
        ' Blocks are kept here by name until AllClear; vDatabase is what AddTable and CreateRank
        ' ask for table and column lists.
        mBlockData = New DataClass
        ' SQL モジュールデータ (方言)をセットする
        mSqlModule = aSqlModule
        mDatabase = vDatabase

    End Sub

    '全てクリアする（すぐに再利用出来る状態にする）
    Public Sub AllClear()
        mTableName = ""
        mWhere = ""
        mOtherOption = ""
        mSQL = ""
        mUpdateFrom = ""
        mItem.Clear()
        mValue.Clear()
        mIndex.Clear()
        mBlockData.Clear()
        ClearOder()
        ' Checking returns to True and the loaded lists to Nothing, so AddTable has to run again
        ' before items are pushed.
        mTableList = Nothing
        mItemList = Nothing
        mItemCheck = True
    End Sub

    Public Sub ClearValue()
        ' Items stay; the next PushValue starts again at position 1 because it uses the current
        ' value count.
        mValue.Clear()
    End Sub

    Public Sub ClearItem()
        mItem.Clear()
        ' Clearing mIndex as well makes the next pushed item take position 1 again.
        mIndex.Clear()
    End Sub

    Public Sub ClearItemAndValue()
        mItem.Clear()
        mValue.Clear()
        mIndex.Clear()
    End Sub

    Public Sub ClearOder()
        mOrderbyName.Clear()
        mOrderbyOrder.Clear()
    End Sub

    '更新系テーブル名を設定
    Public Sub AddTable(ByVal vTable As String)

        AddTableSub(vTable, True)

    End Sub

    '更新系テーブル名を設定
    Public Sub AddTable(ByVal vTable As String, ByVal vCheck As Boolean)

        AddTableSub(vTable, vCheck)

    End Sub

    '更新系テーブル名を設定
    Public Sub AddTableSub(ByVal vTable As String, ByVal vCheck As Boolean)
        ' Must precede PushItem, PushItemAndValue and AddOrder: with checking on, the default,
        ' they test names against mItemList, which is loaded here. With vCheck False nothing is
        ' loaded and those checks are skipped.
        mTableName = vTable
        mItemCheck = vCheck

        If mItemCheck = True AndAlso mDatabase IsNot Nothing Then
            mTableList = mDatabase.GetTableList()
            If mTableList.ContainsKey(mTableName) = False Then
                Throw New Exception("SqlCreateClass:存在しないテーブルをSQLに指定しました。")
            End If
            mItemList = mDatabase.GetTableItemList(mTableName)

            With mItemList
                ' The pseudo-columns * and count(*) are registered so that pushing either one
                ' passes the column check.
                With .CreateThread("*")
                    .AddData("*", "name")
                    .AddData("", "type")
                End With
                With .CreateThread("count(*)")
                    .AddData("count(*)", "name")
                    .AddData("", "type")
                End With
            End With

        End If

    End Sub
    'ItemCheckのリストに項目を追加する
    Public Sub AddItemOfCheckItemList(ByVal vName As String, ByVal vType As String)
        ' Lets a name that is not a real column, such as an expression, pass later checks; it
        ' needs mItemList loaded by an AddTable call with checking on.
        With mItemList
            With .CreateThread(vName)
                .AddData(vName, "name")
                .AddData(vType, "type")
            End With
        End With
    End Sub

    ' Item に要素を追加する
    Public Sub PushItem(ByVal vItem As String)
        ' Throws for any name not among the table's columns, the two pseudo-columns or names added
        ' with AddItemOfCheckItemList.
        If mItemCheck = True AndAlso mItemList.Exists(vItem) = False Then
            Throw New Exception("SqlCreateClass(PushItem):存在しない項目をSQLに指定しました。項目名=""" & vItem & """")
        End If

        ' A name already pushed keeps its position and is overwritten in place, so pushing a, b, a
        ' leaves the items a, b. Positions are stored in the Hashtable as strings and converted
        ' back to Integer when passed to AddArrayList.
        If mIndex.Contains(vItem) Then
            Call AddHashString(mIndex, mIndex(vItem), vItem)
        Else
            Call AddHashString(mIndex, mIndex.Count + 1, vItem)
        End If

        Call AddArrayList(mItem, vItem, mIndex(vItem))
    End Sub

    ' Value に要素を追加する
    Public Sub PushValue(ByVal vValue As String, Optional ByVal vDataType As enumDataType = enumDataType.T_STRING)
        ' Values are always appended at the next position, independent of the items, so they must
        ' be pushed in the same order as the items for CreateInsert and CreateUpdate to pair them
        ' correctly.
        Call AddDataSub(vValue, mValue.Count + 1, vDataType)
    End Sub

    'Item と Value に要素を追加する
    Public Sub PushItemAndValue(ByVal vItem As String, ByVal vValue As String, Optional ByVal vDataType As enumDataType = enumDataType.T_STRING)
        If mItemCheck = True AndAlso mItemList.Exists(vItem) = False Then
            Throw New Exception("SqlCreateClass(PushItemAndValue):存在しない項目をSQLに指定しました。項目名=""" & vItem & """")
        End If

        If mIndex.Contains(vItem) Then
            Call AddHashString(mIndex, mIndex(vItem), vItem)
        Else
            Call AddHashString(mIndex, mIndex.Count + 1, vItem)
        End If

        Call AddArrayList(mItem, vItem, mIndex(vItem))
        ' The value takes the item's position, so pushing (a,1), (b,2), (a,3) leaves a=3, b=2.
        Call AddDataSub(vValue, mIndex(vItem), vDataType)
    End Sub

    Public Sub AddOrder(ByVal aName As String, ByVal aOrder As enumOrder)
        If mItemCheck = True AndAlso mItemList.Exists(aName) = False Then
            Throw New Exception("SqlCreateClass(AddOrder):存在しない項目をSQLに指定しました。項目名=""" & aName & """")
        End If

        ' Names and directions go into two lists of equal length, read together by index in
        ' CreateSelect.
        mOrderbyName.Add(aName)
        mOrderbyOrder.Add(aOrder)
    End Sub
    'Value に要素を追加する
    Private Sub AddDataSub(ByVal vValue As String, ByVal vIndex As Integer, ByVal vDataType As enumDataType)
        ' The dialect module turns the raw value into its literal form for the chosen type; vIndex
        ' follows the AddArrayList rule, replacing an existing position or appending.
        If vDataType = enumDataType.T_STRING Then
            Call AddArrayList(mValue, mSqlModule.EscapeString(vValue), vIndex)
        ElseIf vDataType = enumDataType.T_NUMERIC Then
            Call AddArrayList(mValue, mSqlModule.EscapeNumeric(vValue), vIndex)
        ElseIf vDataType = enumDataType.T_DATE Then
            Call AddArrayList(mValue, mSqlModule.EscapeDateTime(vValue), vIndex)
        End If
    End Sub


    ' insert SQL 文生成
    Public Function CreateInsert() As String
        Dim mI As Integer
        Dim mSBItem As New System.Text.StringBuilder

        mI = 0
        ' Check guarantees at least one item and as many values as items, so items a, b with
        ' values x, y give insert into T (a, b) values (x, y), the values in their escaped form.
        Call Check()

        mSBItem.Append("insert into ")
        mSBItem.Append(mTableName)
        mSBItem.Append(" (")
        Dim mArrayItem As String()
        ReDim mArrayItem(mItem.Count - 1)
        Dim mTmpValue As String
        Dim mTmpItem As String
        For Each mTmpItem In mItem
            mArrayItem(mI) = mTmpItem
            mI += 1
        Next
        ' Item 作成/追加
        mSBItem.Append(Join(mArrayItem, ", "))
        mSBItem.Append(") values (")

        ' Value 作成/追加
        Dim mArrayValue As String()
        ReDim mArrayValue(mValue.Count - 1)
        mI = 0

        For Each mTmpValue In mValue
            mArrayValue(mI) = mTmpValue
            mI += 1
        Next
        mSBItem.Append(Join(mArrayValue, ", "))
        mSBItem.Append(")")

        mSQL = mSBItem.ToString
        Return mSQL
    End Function

    Public Function CreateUpdate() As String
        Dim mI As Integer
        Dim mSBItem As New System.Text.StringBuilder

        mI = 0

        Call Check()
        ' Update 区作成 / 挿入
        mSBItem.Append("update ")
        mSBItem.Append(mTableName)
        mSBItem.Append(" set ")

        Dim mArraySet As String()
        ReDim mArraySet(mItem.Count - 1)

        Dim mTmpItem As String
        For Each mTmpItem In mItem
            ' Item and value are paired by list position, so items a, b and values x, y give set
            ' a=x, b=y.
            mArraySet(mI) = mTmpItem & "=" & mValue(mI)
            mI += 1
        Next
        mSBItem.Append(Join(mArraySet, ", "))

        ' Trim treats a whitespace-only UpdateFrom or Where as absent; the from part goes before
        ' the where, giving update T set a=x From F where W.
        If Trim(mUpdateFrom) <> "" Then
            mSBItem.Append(" From ")
            mSBItem.Append(mUpdateFrom)
        End If

        If Trim(mWhere) <> "" Then
            mSBItem.Append(" where ")
            mSBItem.Append(mWhere)
        End If

        mSQL = mSBItem.ToString
        Return mSQL
    End Function

    Public Function CreateDelete() As String
        Dim sbTmp As String = ""   ' Insert 区作成中の文字列を一時的に挿入するため
        Dim sbWhere As String = ""
        ' No item or value check runs here, and with a blank Where the statement has no condition
        ' and applies to every row of the table.
        sbTmp = "delete from " & mTableName

        If Trim(mWhere) <> "" Then
            sbWhere = " where " & mWhere
        End If

        mSQL = sbTmp & sbWhere
        Return mSQL
    End Function

    Public Function CreateSelect() As String
        Dim mI As Integer
        Dim mSBItem As New System.Text.StringBuilder

        mI = 0

        ' Item に要素が存在しない場合、例外発生
        If mItem.Count = 0 Then
            ' Only items are required for a select; pushed values play no part in it.
            Throw New Exception("SqlCreateClass:Itemに何も設定されていません")
        End If

        ' Select 句 作成開始
        mSBItem.Append("select ")

        ' Item 作成/追加
        Dim mArrayItem As String()
        ReDim mArrayItem(mItem.Count - 1)
        Dim mTmpItem As String
        For Each mTmpItem In mItem
            mArrayItem(mI) = mTmpItem
            mI += 1
        Next
        mSBItem.Append(Join(mArrayItem, ", "))

        ' Where 句作成 / 追加
        ' Select 句に対する Where 条件の where 署名を取得し、セットする
        mSBItem.Append(" from ")
        mSBItem.Append(mTableName)

        If Trim(mWhere) <> "" Then
            mSBItem.Append(" where ")

            ' Only the text before the first semicolon is used, so a Where of a=1;b is written as
            ' a=1; the same cut applies to the order list and OtherOption below.
            Dim mTmpWhere As String() = mWhere.Split(";")
            mSBItem.Append(mTmpWhere(0))
        End If

        ' Order By 句が指定されている場合、検索オプションを組み立てる
        If mOrderbyName.Count > 0 Then
            Dim mArrayOrder As String()
            ReDim mArrayOrder(mOrderbyName.Count - 1)

            Dim mTmpActorderType As String ' 昇順 or 降順 文字列を一時的に動的生成するため

            mI = 0

            For Each mTmpOrderName As String In mOrderbyName
                ' Any direction other than ASC is written as desc.
                If mOrderbyOrder(mI) = enumOrder.ASC Then
                    mTmpActorderType = " asc"
                Else
                    mTmpActorderType = " desc"
                End If

                ' 区切り付加
                mArrayOrder(mI) = mTmpOrderName & mTmpActorderType
                mI += 1
            Next

            ' AddOrder a ASC then b DESC gives order by a asc,b desc; splitting at the first
            ' semicolon drops everything from a semicolon in a name onward.
            Dim mTmpOrder As String() = Join(mArrayOrder, ",").Split(";")
            mSBItem.Append(" order by " + mTmpOrder(0))
        End If

        If Trim(mOtherOption) <> "" Then
            Dim mTmpOtheroption As String() = mOtherOption.Split(";")

            ' OtherOption comes last, after any order by, separated by one space.
            mSBItem.Append(" " & mTmpOtheroption(0))
        End If

        mSQL = mSBItem.ToString
        Return mSQL
    End Function

    ''' <summary>
    ''' 条件式オブジェクトを生成する
    ''' </summary>
    ''' <param name="vValue1">条件式の 論理演算子 ( vValue2 = "SqlBlockClassNullString" の場合は 
    '''　数式連結符 ( 制約: vValue3 = "" の時は空文字ないしは指定を省略した場合と同じ条件値になる)</param>
    ''' <param name="vValue2">数式連結符をカスタマイズしたい場合に設定する</param>
    ''' <param name="vValue3">カスタマイズしたい場合に連結対象を文字列として直接設定する</param>
    ''' <returns></returns>
    Public Function Block(ByVal vValue1 As String, Optional ByVal vValue2 As String = "SqlBlockClassNullString", Optional ByVal vValue3 As String = "") As SqlBlockClass
        ' With only vValue1 this is a lookup by name that returns Nothing for an unknown name.
        ' With a name in vValue2 it creates the block or reuses the existing one, sets its logical
        ' operator to vValue1 on every call, and replaces OptionValue only when vValue3 is
        ' non-empty, so Block("and", "条件", "") followed by Block("条件") yields the same block.
        If vValue2 = "SqlBlockClassNullString" Then
            If mBlockData.Exists(vValue1) Then
                Return mBlockData.DataReference(vValue1)
            End If
            Return Nothing
        Else
            Dim mBlock As SqlBlockClass

            If mBlockData.Exists(vValue2) Then
                mBlock = mBlockData.DataReference(vValue2)
            Else
                mBlock = New SqlBlockClass(Me)
                mBlockData.AddReference(mBlock, vValue2)
            End If
            mBlock.LogicalOperator = vValue1
            If vValue3 <> "" Then
                mBlock.OptionValue = vValue3
            End If
            Return mBlock
        End If
    End Function


    ''' <summary>
    ''' 順位を求めるSQL文を作成する
    ''' </summary>
    ''' <param name="vTable">対象となるテーブル又はビューの名前</param>
    ''' <param name="vUniqueKeyItem">キー項目</param>
    ''' <param name="vUniqueValue">取り出す順位のキー項目の値</param>
    ''' <param name="vSortItem">ソート項目</param>
    ''' <param name="vSortOrder">昇降順項目</param>
    ''' <param name="vTargetRecordSetSql">対象レコード集合SQL</param>
    ''' <returns>順位を求めるSQL文</returns>
    ''' <remarks>非常に複雑なので詳しくは要件を見て下さい</remarks>
    Public Function CreateRank(ByVal vTable As String, ByVal vUniqueKeyItem As String, ByVal vUniqueValue As String, ByVal vSortItem() As String, ByVal vSortOrder() As SqlCreateClass.enumOrder, ByVal vTargetRecordSetSql As String) As String
        '非常に複雑なのでStringBuilderを使用する
        Dim mSql As New System.Text.StringBuilder       '作成するSQL
        Dim mSqlWhereClause As New System.Text.StringBuilder    'Whereの更に後ろに付加するSQL
        Dim i As Integer                         '繰り返し回数（多重ループなのでローカルな値で）
        Dim mOrderItem As String                 'ソート項目を一時的に格納

        ' The lists are local, so those that AddTable loaded for the current table stay as they are.
        '存在するテーブル又はビューの名の一覧の取得
        Dim mTableList As Dictionary(Of String, String) = mDatabase.GetTableList()
        '取り得る項目名のリストを取得
        Dim mItemList As DataClass = mDatabase.GetTableItemList(vTable)
        '存在するテーブル一覧に無い場合はエラー
        If mTableList.ContainsKey(vTable) = False Then
            Throw New Exception("SqlCreateClass(CreateRank):存在しないテーブル又はビューをSQLに指定しました。")
        End If
        '項目チェック対象の場合、キー項目の妥当性を検査する
        If mItemCheck = True AndAlso mItemList.Exists(vUniqueKeyItem) = False Then
            Throw New Exception("SqlCreateClass(CreateRank):存在しない項目をSQLに指定しました。項目名=""" & vUniqueKeyItem & """")
        End If
        '項目チェック対象の場合、ソート項目の妥当性を検査する
        For Each mSortItem As String In vSortItem
            If mItemCheck = True AndAlso mItemList.Exists(mSortItem) = False Then
                Throw New Exception("SqlCreateClass(CreateRank):存在しない項目をSQLに指定しました。項目名=""" & mSortItem & """")
            End If
        Next
        'まずは決まった所を作ってしまう
        mSql.Append("select count(T1.").Append(vUniqueKeyItem).Append(") as 順位 from ").Append(vTable)
        mSql.Append(" as T1,").Append(vTable).Append(" as T2 where (")
        'Whereは特徴的なので後回し
        For i = 1 To vSortItem.Length
            If mSqlWhereClause.Length > 0 Then
                mSqlWhereClause.Append(" or ")
            End If
            ' vUniqueValue is inserted as given, so any quoting it needs must already be part of
            ' it.
            mSqlWhereClause.Append("(T1.").Append(vUniqueKeyItem).Append(" = ").Append(vUniqueValue)
            Dim j As Integer = 1        'i番目の繰り返しの中でのローカルカウンタ
            For Each mOrderItem In vSortItem
                mSqlWhereClause.Append(" and T1.").Append(mOrderItem)
                If vSortOrder(j - 1) = SqlCreateClass.enumOrder.ASC Then
                    mSqlWhereClause.Append(" >= T2.")   '昇順
                Else
                    mSqlWhereClause.Append(" <= T2.")   '降順
                End If
                mSqlWhereClause.Append(mOrderItem)
                If i = j Then
                    Exit For
                End If
                j += 1
            Next
            mSqlWhereClause.Append(")")
        Next
        ' The closing parenthesis ends the group opened after where, and T2 is limited to keys
        ' returned by vTargetRecordSetSql, embedded as a subquery; the count of matching pairs is
        ' returned as 順位.
        mSqlWhereClause.Append(") and T2.").Append(vUniqueKeyItem)
        mSqlWhereClause.Append(" in (").Append(vTargetRecordSetSql).Append(")")
        mSql.Append(mSqlWhereClause.ToString)

        CreateRank = mSql.ToString

    End Function

    ''' <summary>
    ''' Called before insert and update; the tests run in this order, so an empty item list is
    ''' reported before a missing or mismatched value list.
    ''' </summary>
    Private Sub Check()
        ' Item に要素が存在しない場合、例外発生
        If mItem.Count = 0 Then
            Throw New Exception("SqlCreateClass:Itemに何も設定されていません")
        End If

        ' Value に要素が存在しない場合、例外発生
        If mValue.Count = 0 Then
            Throw New Exception("SqlCreateClass:Valueに何も設定されていません")

        End If

        ' item と value の要素数が一致しない場合、例外発生
        If mItem.Count <> mValue.Count Then
            Throw New Exception("SqlCreateClass:ItemとValueの数が一致しません")
        End If
    End Sub

    Private Sub AddHashString(ByVal vHash As Hashtable, ByVal vValue As String, ByVal vName As String)
        ' Removing then re-adding replaces the stored value for an existing name, where
        ' Hashtable.Add alone would throw on the duplicate key.
        If Not vHash.Contains(vName) Then
            vHash.Add(vName, vValue)
        Else
            vHash.Remove(vName)
            vHash.Add(vName, vValue)
        End If
    End Sub

    Private Sub AddArrayList(ByVal vArray As ArrayList, ByVal vValue As String, ByVal vIndex As Integer)
        With vArray
            ' vIndex is 1-based: an index within the current count overwrites that slot, and any
            ' larger index appends, so index 3 on a two-element list adds a third element.
            If .Count >= vIndex Then
                .Item(vIndex - 1) = vValue
            Else
                .Add(vValue)
            End If
        End With
    End Sub
End Class
End Namespace
