' Builds a parenthesised SQL condition from simple expressions and nested blocks. AddOperator and
' Add each append one item to mData and, at the same step, record the current LogicalOperator in
' mOpeData, so the operator set when an item is added is the one placed before it; changing
' LogicalOperator affects only later items. CreateWhere renders nested blocks recursively, joins
' all items in key order and wraps the result according to LogicalOperator and OptionValue. Value
' escaping and optional item-name checks are handed to the SqlCreateClass given to the
' constructor.
Imports System.Text.RegularExpressions

Namespace BelvoRo.VB
''' <summary>
''' Where文などに生成するブロッククラスです
''' </summary>
''' <remarks>複数の行を保持し、複合条件の生成をサポートします</remarks>
Public Class SqlBlockClass
    Private mData As New DataClass
    Private mOpeData As New DataClass
    ''' <summary>
    ''' Stored alongside every item added while it holds this value, and also decides whether
    ''' CreateWhere puts parentheses around the block.
    ''' </summary>
    Private mLogicalOperator As String
    ''' <summary>
    ''' Text put before the whole condition, such as a WHERE keyword; when set, the joined items are
    ''' always parenthesised after it.
    ''' </summary>
    Private mOptionValue As String
    Private mBlockName As String
    Private mRefSqlCreate As SqlCreateClass
    '''<summary>
    '''ブロック間の論理和を設定（取得）します。
    '''Setの設定直後から効果があります
    '''</summary>
    Public Property LogicalOperator() As String
        Set(ByVal Value As String)
            mLogicalOperator = Value
        End Set
        Get
            Return mLogicalOperator
        End Get
    End Property
    ''' <summary>
    ''' ブロック名を設定、取得します
    ''' </summary>
    ''' <value>文字列を設定します。</value>
    Public Property BlockName() As String
        Set(ByVal Value As String)
            mBlockName = Value
        End Set
        Get
            Return mBlockName
        End Get
    End Property
    ''' <summary>
    ''' ブロックのオプション値を設定、取得します
    ''' </summary>
    ''' <remarks>この設定はwhereなどの先頭に付加されます。設定して直後から反映されます。</remarks>
    ''' <value>文字列を設定します。</value>
    Public Property OptionValue() As String
        Set(ByVal Value As String)
            mOptionValue = Value
        End Set
        Get
            Return mOptionValue
        End Get
    End Property
    Public Sub New(ByVal vRefSqlCreate As SqlCreateClass)
        mRefSqlCreate = vRefSqlCreate
    End Sub
    ''' <summary>
    ''' 式を追加する
    ''' </summary>
    ''' <param name="vItemName">項目名を指定します</param>
    ''' <param name="vOperator">オペレータの文字列を指定します</param>
    ''' <param name="vValue">値を指定します</param>
    ''' <param name="vType">データーの種類を指定します</param>
    ''' <param name="vLikeFormat">Likeのパターンを指定します。</param>
    ''' <remarks></remarks>
    Public Sub AddOperator(ByVal vItemName As String, _
                           Optional ByVal vOperator As String = "", _
                           Optional ByVal vValue As String = "", _
                           Optional ByVal vType As SqlCreateClass.enumDataType = SqlCreateClass.enumDataType.T_STRING, _
                           Optional ByVal vLikeFormat As String = "")
        ' With no operator, the item name is used as a raw expression in parentheses, without an
        ' item check or escaping.
        If vOperator = "" Then
            mData.AddData("(" & vItemName & ")")
        Else
            ' When item checking is on, each name used with an operator must be present in the
            ' creator's item list, or an exception is thrown.
            If mRefSqlCreate.ItemCheck Then
                If mRefSqlCreate.ItemList.Exists(vItemName) = False Then
                    Throw New Exception("SqlBlockClass(AddOperator):存在しない項目をSQLに指定しました。" & "項目名=""" & vItemName & """")
                End If
            End If
            Dim mc As Match
            If vType = SqlCreateClass.enumDataType.T_STRING Then
                ' Matches "like" anywhere in the operator and ignores case, so "NOT LIKE" also
                ' gets LIKE escaping with the given pattern.
                Dim rex As New Regex("like", RegexOptions.IgnoreCase)
                mc = rex.Match(vOperator)
                If mc.Success Then
                    mData.AddData("(" & vItemName & " " & vOperator & " " & mRefSqlCreate.SqlModule.EscapeLike(vValue, vLikeFormat) & ")")
                Else
                    mData.AddData("(" & vItemName & " " & vOperator & " " & mRefSqlCreate.SqlModule.EscapeString(vValue) & ")")
                End If
            ElseIf vType = SqlCreateClass.enumDataType.T_NUMERIC Then
                mData.AddData("(" & vItemName & " " & vOperator & " " & mRefSqlCreate.SqlModule.EscapeNumeric(vValue) & ")")
            ElseIf vType = SqlCreateClass.enumDataType.T_DATE Then
                mData.AddData("(" & vItemName & " " & vOperator & " " & mRefSqlCreate.SqlModule.EscapeDateTime(vValue) & ")")
            End If
        End If
        ' The operator is recorded even for raw expressions, keeping mData and mOpeData at the
        ' same count.
        mOpeData.AddData(mLogicalOperator)
    End Sub
    ''' <summary>
    ''' ブロックを追加する
    ''' </summary>
    ''' <param name="vSqlBlockClass">ブロックを指定します</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal vSqlBlockClass As SqlBlockClass)
        ' Only a reference is stored, so the child block is rendered when CreateWhere runs, and
        ' changes made to it after Add still appear.
        mData.AddReference(vSqlBlockClass)
        mOpeData.AddData(mLogicalOperator)
    End Sub
    ''' <summary>
    ''' 条件文の生成を行う
    ''' </summary>
    ''' <returns>生成された条件文を返します</returns>
    ''' <remarks></remarks>
    Public Function CreateWhere() As String
        Dim work As String = ""
        Dim tKey As String
        Dim mItemData As New DataClass

        For Each tKey In mData.Key
            If mData.DataType(tKey) = DataClass.eDataType.StringData Then
                mItemData.AddData(mData.DataValue(tKey))
            ElseIf mData.DataType(tKey) = DataClass.eDataType.Reference Then
                ' The call on an Object is late-bound, and the child block's own CreateWhere
                ' output becomes one item.
                Dim rf As Object = mData.DataReference(tKey)
                mItemData.AddData(rf.CreateWhere)
            End If
        Next
        For Each tKey In mItemData.Key
            ' Items are joined in key order and the first item's operator is never used: "(a = 1)"
            ' and "(b = 2)" added with "AND" give "(a = 1) AND (b = 2)", while an empty operator
            ' joins them with a single space. Operators are looked up with the keys of mItemData,
            ' so this relies on both collections numbering their items the same way.
            If mOpeData.DataValue(tKey) = "" Then
                If tKey = "1" Then
                    work = mItemData.DataValue(tKey)
                Else
                    work &= " " & mItemData.DataValue(tKey)
                End If
            Else
                If tKey = "1" Then
                    work = mItemData.DataValue(tKey)
                Else
                    work &= " " & mOpeData.DataValue(tKey) & " " & mItemData.DataValue(tKey)
                End If
            End If
        Next
        ' With OptionValue "WHERE" the result is "WHERE ((a = 1) AND (b = 2))"; with no option, a
        ' block that has an operator is wrapped in parentheses so it groups when nested, and a
        ' block without one is returned bare.
        If mLogicalOperator = "" Then
            If mOptionValue <> "" Then
                Return mOptionValue & " (" & work & ")"
            Else
                Return work
            End If
        Else
            If mOptionValue <> "" Then
                Return mOptionValue & " (" & work & ")"
            Else
                Return "(" & work & ")"
            End If
        End If
    End Function
End Class
End Namespace
