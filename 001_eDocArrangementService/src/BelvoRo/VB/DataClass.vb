' Stores a tree of named entries where each node keeps its values in a Hashtable and their order
' in a parallel ArrayList of keys, so lookups go by key while enumeration, numbering and sorting
' go by list position. Each entry is classified by its runtime type name: a String is data, a
' DataClass is a child thread, and any other object is a reference. Children created through
' CreateThread or InsertThread get Parent and LevelNo set from their container, and the path
' members walk the tree by splitting backslash-separated strings. Sorting, swapping and reversing
' reorder only the key list, through myCompareClass, and leave the Hashtable untouched. Option
' Strict Off lets the code assign integers to string keys and return -1 from enum-typed
' properties.
Option Strict Off

Imports System
Imports System.Collections
Imports System.ComponentModel

Namespace BelvoRo.VB
''' <summary>
''' One node of the tree. mData and mKey must hold the same set of keys; the add, insert and remove
''' methods keep the two in step, while order-only methods touch mKey alone.
''' </summary>
<Serializable()> _
Public Class DataClass

    'NDA-------------------------------------------
#Region " NDA "

    ''' <summary>
    ''' Classification returned by DataType: StringData for String values, Thread for DataClass
    ''' children, and Reference for any other object.
    ''' </summary>
    Public Enum eDataType
        StringData
        Reference
        Thread
    End Enum

    Public Enum eSortOrder
        Ascending
        Descending
    End Enum

    ''' <summary>
    ''' Selects what myCompareClass compares. Data compares the stored values and Key compares the
    ''' key strings themselves. Type has no branch in the comparer, so with it every pair compares
    ''' as equal.
    ''' </summary>
    Public Enum eItemType
        Data
        Key
        Type
    End Enum

    Private Enum eItemName
        Data
        Type
    End Enum

    ''' <summary>
    ''' Used by CreateThreadOfPath. Name keys each level by the bare path segment, and FullPath keys
    ''' it by the accumulated path ending in a backslash.
    ''' </summary>
    Public Enum eKeyType As Integer
        Name
        FullPath
    End Enum

    ''' <summary>
    ''' StringX compares values with VB string operators. Numeric converts them with CDbl and treats
    ''' a pair as equal when either side is not numeric.
    ''' </summary>
    Public Enum eValueType As Integer
        StringX
        Numeric
    End Enum

    ''' <summary>
    ''' Compares two elements of a key list for ArrayList.Sort. Here x and y are keys, and their
    ''' values are looked up in the Hashtable handed in by the owning node. Supplying vKey switches
    ''' to comparing child threads by their own value under that key.
    ''' </summary>
    Public Class myCompareClass
        Implements IComparer
        ''' <summary>
        ''' mKey here is the comparer's sub-key, not the owner's key list; an empty string selects
        ''' CompareSimple.
        ''' </summary>
        Dim mSortOrder As eSortOrder, mType As eItemType, mCompreType As eValueType, mKey As String
        Dim mData As Collections.Hashtable
        ''' <summary>
        ''' vData is the owner's Hashtable object itself, so the sort reads the values that are
        ''' current while it runs.
        ''' </summary>
        Sub New(ByVal vSortOrder As eSortOrder, ByVal vType As eItemType, ByVal vCompareType As eValueType, ByRef vData As Collections.Hashtable, Optional ByVal vKey As String = "")
            mSortOrder = vSortOrder
            mType = vType
            mCompreType = vCompareType
            mData = vData
            mKey = vKey
        End Sub
        ''' <summary>
        ''' Dispatches on the sub-key. CompareSimple returns Object, which Option Strict Off
        ''' converts to Integer here.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            If mKey.Length = 0 Then
                Return CompareSimple(x, y)
            Else
                Return CompareThreadBase(x, y)
            End If
        End Function

        ''' <summary>
        ''' Orders two keys by the String value that each child thread holds under mKey. Any pair
        ''' other than two threads that both hold a String there compares as 0, so the sort does not
        ''' separate such entries. Example, ascending: values "3" and "10" compare as 1 in StringX
        ''' mode because "3" &gt;= "10" as strings, but as -1 in Numeric mode because 3 &lt; 10.
        ''' </summary>
        Public Function CompareThreadBase(ByVal x As Object, ByVal y As Object) As Integer
            Dim X1 As String, Y1 As String, ThreadX As DataClass, ThreadY As DataClass
            X1 = x
            Y1 = y
            ' Both keys must be present in mData, because GetType is called on each value.
            If (mType = DataClass.eItemType.Data) And (mData(X1).GetType.Name = "DataClass") And (mData(Y1).GetType.Name = "DataClass") Then
                ThreadX = mData(X1)
                ThreadY = mData(Y1)
                If (ThreadX.DataType(mKey) = eDataType.StringData) And (ThreadY.DataType(mKey) = eDataType.StringData) Then


                    If (mCompreType = eValueType.StringX) Then
                        ' The >= test followed by the = test yields 0 for equal values and
                        ' otherwise the sign chosen by the sort order, so Descending simply
                        ' inverts the ascending result.
                        If (ThreadX.DataValue(mKey) >= ThreadY.DataValue(mKey)) Then
                            If (ThreadX.DataValue(mKey) = ThreadY.DataValue(mKey)) Then
                                Return 0
                            Else
                                If (mSortOrder = eSortOrder.Ascending) Then
                                    Return 1
                                Else
                                    Return -1
                                End If
                            End If
                        Else
                            If (mSortOrder = eSortOrder.Ascending) Then
                                Return -1
                            Else
                                Return 1
                            End If
                        End If
                    ElseIf (mCompreType = eValueType.Numeric) Then
                        ' When either value is not numeric, this branch falls through to the final
                        ' Return 0.
                        If (IsNumeric(ThreadX.DataValue(mKey))) And (IsNumeric(ThreadY.DataValue(mKey))) Then
                            If (CDbl(ThreadX.DataValue(mKey)) >= CDbl(ThreadY.DataValue(mKey))) Then
                                If (CDbl(ThreadX.DataValue(mKey)) = CDbl(ThreadY.DataValue(mKey))) Then
                                    Return 0
                                Else
                                    If (mSortOrder = eSortOrder.Ascending) Then
                                        Return 1
                                    Else
                                        Return -1
                                    End If
                                End If
                            Else
                                If (mSortOrder = eSortOrder.Ascending) Then
                                    Return -1
                                Else
                                    Return 1
                                End If
                            End If
                        End If
                    End If


                End If
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Handles the case with no sub-key. In Data mode it compares the stored values when both
        ''' are Strings, and in Key mode it compares the key strings. Non-String values, non-numeric
        ''' values in Numeric mode and the Type item kind all return 0. Example, Key mode, Numeric,
        ''' ascending: keys "2" and "10" give -1, so "2" sorts first, whereas StringX would give 1.
        ''' </summary>
        Public Function CompareSimple(ByVal x As Object, ByVal y As Object) As Object
            Dim X1 As String, Y1 As String
            X1 = x
            Y1 = y
            If (mType = DataClass.eItemType.Data) Then
                If (mData(X1).GetType.Name = "String") And (mData(Y1).GetType.Name = "String") Then

                    If (mCompreType = eValueType.StringX) Then
                        If (CStr(mData(X1)) >= CStr(mData(Y1))) Then
                            If (CStr(mData(X1)) = CStr(mData(Y1))) Then
                                Return 0
                            Else
                                If (mSortOrder = eSortOrder.Ascending) Then
                                    Return 1
                                Else
                                    Return -1
                                End If
                            End If
                        Else
                            If (mSortOrder = eSortOrder.Ascending) Then
                                Return -1
                            Else
                                Return 1
                            End If
                        End If
                    ElseIf (mCompreType = eValueType.Numeric) Then
                        If (IsNumeric(mData(X1))) And (IsNumeric(mData(Y1))) Then
                            If (CDbl(mData(X1)) >= CDbl(mData(Y1))) Then
                                If (CDbl(mData(X1)) = CDbl(mData(Y1))) Then
                                    Return 0
                                Else
                                    If (mSortOrder = eSortOrder.Ascending) Then
                                        Return 1
                                    Else
                                        Return -1
                                    End If
                                End If
                            Else
                                If (mSortOrder = eSortOrder.Ascending) Then
                                    Return -1
                                Else
                                    Return 1
                                End If
                            End If
                        Else
                            Return 0
                        End If
                    End If
                Else
                    Return 0
                End If
            ElseIf (mType = eItemType.Key) Then

                ' Key mode ignores the Hashtable entirely and compares x and y as given.
                If (mCompreType = eValueType.StringX) Then
                    If (X1 >= Y1) Then
                        If (X1 = Y1) Then
                            Return 0
                        Else
                            If (mSortOrder = eSortOrder.Ascending) Then
                                Return 1
                            Else
                                Return -1
                            End If
                        End If
                    Else
                        If (mSortOrder = eSortOrder.Ascending) Then
                            Return -1
                        Else
                            Return 1
                        End If
                    End If
                ElseIf (mCompreType = eValueType.Numeric) Then
                    If (IsNumeric(X1)) And (IsNumeric(Y1)) Then
                        If (CDbl(X1) >= CDbl(Y1)) Then
                            If (CDbl(X1) = CDbl(Y1)) Then
                                Return 0
                            Else
                                If (mSortOrder = eSortOrder.Ascending) Then
                                    Return 1
                                Else
                                    Return -1
                                End If
                            End If
                        Else
                            If (mSortOrder = eSortOrder.Ascending) Then
                                Return -1
                            Else
                                Return 1
                            End If
                        End If
                    Else
                        Return 0
                    End If
                End If

            End If
            Return 0
        End Function

    End Class

#End Region

    'プロパティ-------------------------------------------
#Region "プロパティ"

    ''' <summary>
    ''' CreateThread, InsertThread and SetThread set this to the entry key, and GetPath concatenates
    ''' it.
    ''' </summary>
    Private mName As String
    ''' <summary>
    ''' Also set to the entry key on creation; GetPathOfKey and the FullPath mode of
    ''' CreateThreadOfPath build on it.
    ''' </summary>
    Private mObjectKey As String

    ''' <summary>
    ''' Maps each key to its value. A value is a String, a DataClass child or any other object, told
    ''' apart by GetType.Name.
    ''' </summary>
    Private mData As Hashtable
    ''' <summary>
    ''' Ordered list of the same keys as mData. Positions here define the 1-based numbers used by
    ''' DataNo and the ...OfNumber members, and they set the enumeration order.
    ''' </summary>
    Private mKey As ArrayList

    ''' <summary>
    ''' The containing node, or Nothing for a root; GetPath recursion stops at the node whose Parent
    ''' is Nothing.
    ''' </summary>
    Private mParent As DataClass

    ''' <summary>
    ''' Depth in the tree: 1 for a node built by New, and one more than its container for a thread
    ''' created under it.
    ''' </summary>
    Private mLevelNo As Integer

#End Region

    'プロパティアクセス-------------------------------------------
#Region "プロパティアクセス"

    Public Property [Name]() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property [ObjectKey]() As String
        Get
            Return mObjectKey
        End Get
        Set(ByVal Value As String)
            mObjectKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Default property that gives the 1-based position of vKey in the key list by linear search,
    ''' or -1 when the key is absent. When no match is found, the For loop leaves i equal to
    ''' mKey.Count, which the following test detects. Example: with keys "a","b", "b" gives 2 and
    ''' "z" gives -1.
    ''' </summary>
    Default Public ReadOnly Property [DataNo](ByVal vKey As String) As Integer
        Get
            Dim i As Integer
            For i = 0 To mKey.Count - 1
                If (CStr(mKey(i)) = vKey) Then
                    Exit For
                End If
            Next
            If (i >= mKey.Count) Then
                Return -1
            End If
            Return (i + 1)
        End Get
    End Property

    ''' <summary>
    ''' A missing key leaves mData(vKey) as Nothing, so GetType throws and the catch returns -1.
    ''' That value matches none of the named members, so every equality test that callers make
    ''' fails.
    ''' </summary>
    Public ReadOnly Property [DataType](ByVal vKey As String) As eDataType
        Get
            Try
                Select Case mData(vKey).GetType.Name
                    Case "String"
                        Return eDataType.StringData
                    Case "DataClass"
                        Return eDataType.Thread
                    Case Else
                        Return eDataType.Reference
                End Select
            Catch except As Exception
                Return -1
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the value only when it is a String. Threads, references and missing keys all yield
    ''' an empty string, so an empty result does not prove that the key is absent.
    ''' </summary>
    Public ReadOnly Property [DataValue](ByVal vKey As String) As String
        Get
            Try
                If (mData(vKey).GetType.Name = "String") Then
                    Return mData(vKey)
                Else
                    Return ""
                End If
            Catch except As Exception
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Splits at the last backslash. The part up to and including it is resolved by ThreadOfPath,
    ''' and the rest is the data key. Example: "\A\B\x" reads key "x" from thread "\A\B\". With no
    ''' backslash, LastIndexOf gives -1, so the thread path is empty (meaning this node) and the
    ''' whole string is the key. Any failure along the path returns an empty string.
    ''' </summary>
    Public ReadOnly Property [DataValueOfPath](ByVal vKey As String) As String
        Get
            Try
                Return ThreadOfPath(vKey.Substring(0, vKey.LastIndexOf("\") + 1)).DataValue((vKey.Substring(vKey.LastIndexOf("\") + 1, vKey.Length - (vKey.LastIndexOf("\") + 1))))
            Catch except As Exception
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns only values that are neither String nor DataClass; the property declares no type, so
    ''' its result is Object.
    ''' </summary>
    Public ReadOnly Property [DataReference](ByVal vKey As String)
        Get
            Try
                With mData
                    Select Case .Item(vKey).GetType.Name
                        Case "String"
                            Return Nothing
                        Case "DataClass"
                            Return Nothing
                        Case Else
                            Return .Item(vKey)
                    End Select
                End With
            Catch except As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the child thread under vKey, or Nothing for a String or reference entry. A missing
    ''' key throws from GetType, and the catch rethrows a plain Exception that carries only the
    ''' message.
    ''' </summary>
    Public ReadOnly Property [Thread](ByVal vKey As String) As DataClass
        Get
            Try
                With mData
                    Select Case .Item(vKey).GetType.Name
                        Case "String"
                            Return Nothing
                        Case "DataClass"
                            Return .Item(vKey)
                        Case Else
                            Return Nothing
                    End Select
                End With
            Catch except As Exception
                Throw New Exception(except.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Replaces an existing thread entry in place, keeping its position, and adopts the new node by
    ''' setting its Parent, LevelNo and Name; ObjectKey stays as the incoming node had it. An entry
    ''' of another type raises an exception, and the key must already exist for the GetType check to
    ''' run.
    ''' </summary>
    Public Sub SetThread(ByVal vKey As String, ByVal Value As DataClass)
        If (mData(vKey).GetType.Name = "DataClass") Then
            mData(vKey) = Value
            Value.Parent = Me
            Value.LevelNo = Me.LevelNo + 1
            Value.Name = vKey
        Else
            Throw New Exception("スレッドタイプ以外は設定できません。(StructuredDataClass Thread)")
        End If
    End Sub

    ''' <summary>
    ''' Walks from this node one segment at a time through Thread. Empty segments are skipped, so
    ''' leading, trailing and doubled backslashes have no effect, and "" or "\" returns this node. A
    ''' segment that names a String or reference yields Nothing; if more segments follow, the next
    ''' Thread call runs on Nothing and the resulting exception is rethrown.
    ''' </summary>
    Public ReadOnly Property [ThreadOfPath](ByVal vPath As String) As DataClass
        Get
            Dim varr() As String = vPath.Split("\")
            Try
                Dim mCurrentThread As DataClass
                mCurrentThread = Me
                For Each step_ As String In varr
                    If (step_ <> "") Then
                        mCurrentThread = mCurrentThread.Thread(step_)
                    End If
                Next
                Return mCurrentThread
            Catch except As Exception
                Throw New Exception(except.Message)
            End Try
        End Get
    End Property

    'vKeyはData配列番号
    Public ReadOnly Property [DataTypeOfNumber](ByVal vKey As Integer) As eDataType
        Get
            ' vKey is 1-based. An out-of-range number throws inside the Try and yields -1, just as
            ' a missing key does.
            Try
                Select Case mData(mKey.Item(vKey - 1)).GetType.Name
                    Case "String"
                        Return eDataType.StringData
                    Case "DataClass"
                        Return eDataType.Thread
                    Case Else
                        Return eDataType.Reference
                End Select
            Catch except As Exception
                Return -1
            End Try
        End Get
    End Property

    'vKeyはData配列番号
    Public ReadOnly Property [DataKeyOfNumber](ByVal vKey As Integer) As String
        Get
            ' Out-of-range numbers return an empty string rather than throwing.
            Try
                Return mKey.Item(vKey - 1)
            Catch except As Exception
                Return ""
            End Try
        End Get
    End Property

    'vKeyはData配列番号
    Public ReadOnly Property [DataValueOfNumber](ByVal vKey As Integer) As String
        Get
            ' Applies the same String-only rule as DataValue to the entry at 1-based position
            ' vKey.
            Try
                With mData
                    If (.Item(mKey.Item(vKey - 1)).GetType.Name = "String") Then
                        Return .Item(mKey.Item(vKey - 1))
                    Else
                        Return ""
                    End If
                End With
            Catch except As Exception
                Return ""
            End Try
        End Get
    End Property

    'vKeyはData配列番号
    Public ReadOnly Property [DataReferenceOfNumber](ByVal vKey As Integer)
        Get
            Try
                With mData
                    Select Case .Item(mKey.Item(vKey - 1)).GetType.Name
                        Case "String"
                            Return Nothing
                        Case "DataClass"
                            Return Nothing
                        Case Else
                            Return .Item(mKey.Item(vKey - 1))
                    End Select
                End With
            Catch except As Exception
                Return Nothing
            End Try
        End Get
    End Property

    'vKeyはData配列番号
    Public ReadOnly Property [ThreadOfNumber](ByVal vKey As Integer) As DataClass
        Get
            ' Unlike the other ...OfNumber members, this one rethrows an out-of-range number or
            ' any other failure instead of mapping it to a default.
            Try
                With mData
                    Select Case .Item(mKey.Item(vKey - 1)).GetType.Name
                        Case "String"
                            Return Nothing
                        Case "DataClass"
                            Return .Item(mKey.Item(vKey - 1))
                        Case Else
                            Return Nothing
                    End Select
                End With
            Catch except As Exception
                Throw New Exception(except.Message)
            End Try
        End Get
    End Property

#End Region

    'プロパティ-------------------------------------------
#Region "プロパティ"
    '新規追加　2004/12/02

    Public ReadOnly Property Count() As Integer
        Get
            ' Counts every entry, including threads and references; DataCount counts only String
            ' values.
            Return mData.Count
        End Get
    End Property

    '薄い階層のノード下のデータ数を取得
    Public ReadOnly Property DataCount() As Integer
        Get
            ' Walks the key list and counts the entries whose value is a String.
            Dim cnt As Integer
            For i As Integer = 0 To mKey.Count - 1
                If mData.Item(mKey.Item(i)).GetType.Name = "String" Then
                    cnt = cnt + 1
                End If
            Next
            Return cnt
        End Get
    End Property

    ''' <summary>
    ''' The creation methods set this, and Clear resets it to Nothing on the children it detaches.
    ''' </summary>
    Public Property Parent() As DataClass
        Get
            Return mParent
        End Get
        Set(ByVal Value As DataClass)
            mParent = Value
        End Set
    End Property

    Public Property LevelNo() As Integer
        Get
            Return mLevelNo
        End Get
        Set(ByVal Value As Integer)
            mLevelNo = Value
        End Set
    End Property

    '// 追加　200415/11/06
    Public ReadOnly Property Key() As ArrayList
        Get
            ' Exposes the live key list, not a copy. Reordering it changes the enumeration order,
            ' while adding or removing through it leaves mData unchanged.
            Return mKey
        End Get
    End Property
#End Region

    'メソッド---------------------------------------------
#Region "メソッド"

    '以下、薄いノード下のデータを扱う便利メソッド群。
    '先頭に文字列が付いていないメソッドは薄い階層のノード下でのみの利用を想定しています。
    '
    '2006/06/12　薄い階層でも利用可能なように、先頭に文字列が付いているメソッドを追加しました。
    '            拡張キーの依頼を受け奮発しました：)
    '

#Region "DataValue"
    '＄仕様書 AllDataValue
    '薄い階層のノード下のデータ（文字列型）を取得
    Public ReadOnly Property GetAllDataValue(Optional ByVal vDelimiter As String = "") As String
        Get
            ' Joins the String values in key-list order, skipping threads and references, then
            ' trims the single trailing delimiter. An empty delimiter is replaced by a comma.
            ' Example: values "a","b" with "|" give "a|b"; a node with no String values gives an
            ' empty string.
            Dim varr As String = ""

            If vDelimiter = "" Then vDelimiter = ","

            For Each skey As String In mKey
                If mData.Item(skey).GetType.Name = "String" Then
                    varr &= mData.Item(skey) & vDelimiter
                End If
            Next

            If varr.Length > 0 Then varr = Left(varr, Len(varr) - Len(vDelimiter))

            Return varr

        End Get
    End Property

    '＄仕様書 GetAllDataKey
    '配下のデータをデリミタ付キー一覧にして返却(例)"SubKey1,SubKey2,,,"
    Public ReadOnly Property GetAllDataKey(Optional ByVal vDelimiter As String = "") As String
        Get
            ' Same join as GetAllDataValue, but over every key whatever its value type.
            Dim varr As String = ""

            If vDelimiter = "" Then vDelimiter = ","

            For Each skey As String In mKey
                varr = varr & skey & vDelimiter
            Next

            If varr.Length > 0 Then varr = Left(varr, Len(varr) - Len(vDelimiter))

            Return varr

        End Get
    End Property

    '＄仕様書 ＡｄｄＤａｔａ
    Public Sub AddData(ByVal vData As String, Optional ByVal vKey As String = "")
        ' With no key given, generates the first free number starting at Count+1. Example: keys
        ' "1" and "3" make Count 2; the candidate "3" is taken, so "4" is used. Option Strict Off
        ' converts the integer to a string key. vKey is ByVal, so the generated key is not
        ' returned to the caller.
        Dim i As Integer = 1
        If vKey = "" Then
            Do Until mData.Contains(CStr(mKey.Count + i)) = False
                i = i + 1
            Loop
            vKey = mKey.Count + i
        End If
        ' An existing key keeps its list position and only has its value overwritten, which can
        ' turn a thread or reference entry into a String.
        If mData.Contains(vKey) Then
            mData(vKey) = vData
        Else
            mData.Add(vKey, vData)
            mKey.Add(vKey)
        End If
    End Sub

    '＄仕様書 InsertData
    'Private mKey As Collections.ArrayListのインデックスを利用したInsert処理
    'vIndexはmKey配列でのインデックスとする。
    Public Sub InsertData(ByVal vIndex As Integer, ByVal vData As String, Optional ByVal vKey As String = "")
        ' vIndex is 1-based: a new key goes to mKey position vIndex-1, so 1 puts it first and
        ' Count+1 appends it. An existing key is overwritten in place, and vIndex is then ignored.
        Dim i As Integer = 1
        If vKey = "" Then
            Do Until mData.Contains(CStr(mKey.Count + i)) = False
                i = i + 1
            Loop
            vKey = mKey.Count + i
        End If
        If mData.Contains(vKey) Then
            mData(vKey) = vData
        Else
            mData.Add(vKey, vData)
            'vIndexはmKey配列でのインデックスとする。
            mKey.Insert((vIndex - 1), vKey)
        End If
    End Sub

#End Region

    '＄仕様書 AddReference
    Public Sub AddReference(ByRef vData As Object, Optional ByRef vKey As String = "")
        ' Works like AddData but stores any object as passed. Because vKey is ByRef, a generated
        ' key is written back to the caller's variable.
        Dim i As Integer = 1
        If vKey = "" Then
            Do Until mData.Contains(CStr(mKey.Count + i)) = False
                i = i + 1
            Loop
            vKey = mKey.Count + i
        End If
        If mData.Contains(vKey) Then
            mData(vKey) = vData
        Else
            mData.Add(vKey, vData)
            mKey.Add(vKey)
        End If
    End Sub

    '＄仕様書 CreateThread
    Public Function CreateThread(Optional ByRef vKey As String = "") As DataClass
        ' Returns an existing thread under vKey unchanged. An existing non-thread entry is
        ' replaced by a new thread at the same position, and a new key is appended. The new node
        ' gets Name and ObjectKey equal to the key, this node as Parent and a LevelNo one deeper.
        ' A generated key is written back through the ByRef vKey.
        Dim cThread As DataClass
        Dim i As Integer = 1
        If vKey = "" Then
            Do Until mData.Contains(CStr(mKey.Count + i)) = False
                i = i + 1
            Loop
            vKey = mKey.Count + i
        End If
        If mData.Contains(vKey) Then
            If (mData(vKey).GetType.Name = "DataClass") Then
                Return mData(vKey)
            Else
                cThread = New DataClass
            End If
        Else
            cThread = New DataClass
        End If
        With cThread
            .Name = vKey
            .ObjectKey = vKey
            .Parent = Me
            .LevelNo = mLevelNo + 1
        End With
        If mData.Contains(vKey) Then
            mData(vKey) = cThread
        Else
            mData.Add(vKey, cThread)
            mKey.Add(vKey)
        End If
        Return cThread

    End Function

    '＄仕様書 InsertReference
    'Private mKey As Collections.ArrayListのインデックスを利用したInsert処理
    'vIndexはmKey配列でのインデックスとする。
    Public Sub InsertReference(ByVal vIndex As Integer, ByRef vData As Object, Optional ByRef vKey As String = "")
        Dim i As Integer = 1
        If vKey = "" Then
            Do Until mData.Contains(CStr(mKey.Count + i)) = False
                i = i + 1
            Loop
            vKey = mKey.Count + i
        End If
        If mData.Contains(vKey) Then
            mData(vKey) = vData
        Else
            mData.Add(vKey, vData)
            'vIndexはmKey配列でのインデックスとする。
            mKey.Insert((vIndex - 1), vKey)
        End If
    End Sub

    '＄仕様書 InsertThread
    Public Function InsertThread(ByVal vIndex As Integer, Optional ByRef vKey As String = "") As DataClass
        ' Same as CreateThread, except that a new key is inserted at 1-based position vIndex;
        ' existing keys keep their position.
        Dim cThread As DataClass
        Dim i As Integer = 1
        If vKey = "" Then
            Do Until mData.Contains(CStr(mKey.Count + i)) = False
                i = i + 1
            Loop
            vKey = mKey.Count + i
        End If
        If mData.Contains(vKey) Then
            If (mData(vKey).GetType.Name = "DataClass") Then
                Return mData(vKey)
            Else
                cThread = New DataClass
            End If
        Else
            cThread = New DataClass
        End If
        With cThread
            .Name = vKey
            .ObjectKey = vKey
            .Parent = Me
            .LevelNo = mLevelNo + 1
        End With
        If mData.Contains(vKey) Then
            mData(vKey) = cThread
        Else
            mData.Add(vKey, cThread)
            'vIndexはmKey配列でのインデックスとする。
            mKey.Insert((vIndex - 1), vKey)
        End If
        Return cThread
    End Function

    '＄仕様書 Exists
    Public Function Exists(ByRef vKey As String) As Boolean
        ' Tests the Hashtable only, so an entry of any value type counts.
        Return mData.Contains(vKey)
    End Function
    Public Function ExistsOfNo(ByRef vKey As Integer) As Boolean
        ' True for 1-based numbers from 1 to Count.
        Return vKey >= 1 And vKey <= mKey.Count
    End Function

#Region "パス指定メソッド群"
    '＄仕様書 ExistsOfPath
    Public Function ExistsOfPath(ByVal vPath As String) As Boolean
        ' Checks only the intermediate segments: indexes 1 to Length-2 of the split path. This
        ' skips the empty piece before a leading backslash and the last piece, which is treated as
        ' the leaf and never looked up. Example: "\A\B\x" splits into "", "A", "B", "x" and
        ' requires A and B to be threads; "\A\B\" requires the same. A path without a leading
        ' backslash loses its first segment, so "A\x" returns True without any lookup.
        Try
            Dim cThread As DataClass = Me
            For i As Integer = 1 To vPath.Split("\").GetLength(0) - 2
                If cThread.Exists(vPath.Split("\")(i)) Then
                    If cThread.DataType(vPath.Split("\")(i)) = DataClass.eDataType.Thread Then
                        cThread = cThread.Thread(vPath.Split("\")(i))
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Next
            Return True
        Catch except As Exception
            Throw New Exception(except.Message)
        End Try
    End Function

    '＄仕様書 CreateThreadOfPath
    Public Function CreateThreadOfPath(ByVal vPath As String, Optional ByVal vKeyMode As DataClass.eKeyType = DataClass.eKeyType.Name) As DataClass

        ' Descends the path, creating missing threads and reusing existing ones, and returns the
        ' last node reached. In Name mode each segment is the key, and empty segments are skipped.
        ' In FullPath mode the key is the current node's ObjectKey plus the segment plus a
        ' backslash, or "\" + segment + "\" at a root, so keys are never empty and a leading
        ' backslash adds a level keyed "\\". Example from a root with "A\B": the keys are "\A\"
        ' and then "\A\B\".
        Dim step_ As String = ""

        Dim varray() As String = vPath.Split("\")

        Dim NowNode As DataClass

        Dim mStep As String

        NowNode = Me

        For Each mStep In varray

            If vKeyMode = DataClass.eKeyType.Name Then
                step_ = mStep
            ElseIf vKeyMode = DataClass.eKeyType.FullPath Then
                If NowNode.Parent Is Nothing Then
                    step_ = "\" & mStep & "\" 'ルートの場合は"\"を付けます
                Else
                    step_ = NowNode.ObjectKey & mStep & "\"
                End If
            End If


            If step_.Length > 0 Then
                If NowNode.Exists(step_) = False Then
                    NowNode = NowNode.CreateThread(step_)
                Else
                    ' An existing entry that is not a thread sets NowNode to Nothing; when that
                    ' happens at the last segment, the method returns Nothing.
                    If NowNode.DataType(step_) = DataClass.eDataType.Thread Then
                        NowNode = NowNode.Thread(step_)
                    Else
                        NowNode = Nothing
                    End If
                End If
            End If

        Next

        Return NowNode

    End Function

#End Region

    '＄仕様書 SwapData
    'DataValueを入れ替える
    Public Sub SwapData(ByVal vKey1 As String, ByVal vKey2 As String, Optional ByVal vType As eValueType = eValueType.StringX)
        ' Exchanges the positions of two entries in the key list; values stay bound to their keys.
        ' In Numeric mode, vKey1 and vKey2 are 0-based positions that must lie between 0 and
        ' Count-1. In StringX mode they are keys mapped through DataNo minus one, where an absent
        ' key gives -2 and the call does nothing.
        Dim lKey1 As Long : Dim lKey2 As Long
        If vType = eValueType.Numeric Then
            If Not (IsNumeric(vKey1)) Then
                Exit Sub
            End If
            If Not (IsNumeric(vKey2)) Then
                Exit Sub
            End If
            lKey1 = CLng(vKey1) : lKey2 = CLng(vKey2)
            If (lKey1 < 0) Or (mKey.Count - 1 < lKey1) Then
                Exit Sub
            End If
            If (lKey2 < 0) Or (mKey.Count - 1 < lKey2) Then
                Exit Sub
            End If
        ElseIf (vType = eValueType.StringX) Then
            lKey1 = Me.DataNo(vKey1) - 1 : lKey2 = Me.DataNo(vKey2) - 1
        End If
        If (lKey1 < 0) Or (lKey2 < 0) Then
            Exit Sub
        End If
        Swap(lKey1, lKey2)
    End Sub

    '＄仕様書 Reverse
    '入力時の逆順にする
    Public Sub Reverse()
        ' Reverses only the order of the key list.
        mKey.Reverse()
    End Sub

    '＄仕様書 RemoveData
    Public Sub RemoveData(ByRef vKey As String)
        ' Removes the key from both collections; ArrayList.Remove drops the first equal string.
        ' Exceptions are swallowed, and a removed child thread keeps its Parent reference.
        Try
            If Me.Exists(vKey) = False Then
                Exit Sub
            End If
            mData.Remove(vKey)
            mKey.Remove(vKey)
        Catch except As Exception
            '必要なし
        End Try
    End Sub

    '＄仕様書 RemoveDataOfNumber
    Public Sub RemoveDataOfNumber(ByRef vNo As Integer)
        ' vNo is 1-based, and out-of-range numbers are ignored. The Hashtable entry is removed
        ' first, while the key can still be read from mKey.
        Try
            If (vNo < 1) Or (mKey.Count < vNo) Then
                Exit Sub
            End If
            mData.Remove(mKey(vNo - 1))
            mKey.RemoveAt(vNo - 1)
        Catch except As Exception
            '必要なし
        End Try
    End Sub

    '＄仕様書 Clear
    Public Sub Clear()
        ' Clears child threads recursively, depth first, after detaching their Parent, then
        ' empties both collections. Referenced objects are only dropped from this node, not
        ' altered.
        Dim skey As String
        If mData Is Nothing = False Then
            For Each skey In mKey
                If (mData.Item(skey).GetType.Name = "DataClass") Then
                    With CType(mData.Item(skey), DataClass)
                        .Parent = Nothing
                        .Clear()
                    End With
                End If
            Next skey
        End If
        If mData Is Nothing = False Then
            mData.Clear()
        End If
        If mKey Is Nothing = False Then
            mKey.Clear()
        End If
    End Sub

    '＄仕様書 Clone
    Public Function Clone(Optional ByRef vThisDC As DataClass = Nothing, Optional ByRef vDC As DataClass = Nothing) As DataClass
        ' Deep-copies the subtree. String values are copied, references are shared because the
        ' same object is added to the copy, and threads are copied by recursing into a child
        ' created with CreateThread. Only the outermost call builds vDC itself, so only that call
        ' returns the new root; recursive calls pass vDC in and return Nothing. Name, ObjectKey
        ' and LevelNo are assigned inside the loop, so they are copied only when the source has at
        ' least one entry.
        Dim skey As String
        Dim rCopy As DataClass = Nothing
        If vDC Is Nothing Then
            vDC = New DataClass
            rCopy = vDC
        End If
        If vThisDC Is Nothing Then
            vThisDC = Me
        End If
        With vThisDC
            ' The loop walks this instance's mKey, which matches vThisDC because each recursive
            ' call is made on the child that it passes.
            For Each skey In mKey
                vDC.Name = .Name
                vDC.ObjectKey = .ObjectKey
                vDC.LevelNo = Me.LevelNo
                If (.DataType(skey) = DataClass.eDataType.StringData) Then
                    vDC.AddData(.DataValue(skey), skey)
                ElseIf (.DataType(skey) = DataClass.eDataType.Reference) Then
                    vDC.AddReference(.DataReference(skey), skey)
                ElseIf (.DataType(skey) = DataClass.eDataType.Thread) Then
                    .Thread(skey).Clone(.Thread(skey), vDC.CreateThread(skey))
                End If
            Next
        End With
        Return rCopy
    End Function
    ''' <summary>
    ''' Same copy as Clone, but depth comes from vLevel rather than from the source. Example:
    ''' Clone2(1) on a node at level 3 gives a copy at level 1 whose children are at level 2.
    ''' </summary>
    Public Function Clone2(ByVal vLevel As Integer, Optional ByVal vThisDC As DataClass = Nothing, Optional ByVal vDC As DataClass = Nothing) As DataClass
        Dim skey As String
        Dim rCopy As DataClass = Nothing
        If vDC Is Nothing Then
            vDC = New DataClass
            rCopy = vDC
        End If
        If vThisDC Is Nothing Then
            vThisDC = Me
        End If
        With vThisDC
            For Each skey In mKey
                vDC.Name = .Name
                vDC.ObjectKey = .ObjectKey
                vDC.LevelNo = vLevel
                If (.DataType(skey) = DataClass.eDataType.StringData) Then
                    vDC.AddData(.DataValue(skey), skey)
                ElseIf (.DataType(skey) = DataClass.eDataType.Reference) Then
                    vDC.AddReference(.DataReference(skey), skey)
                ElseIf (.DataType(skey) = DataClass.eDataType.Thread) Then
                    .Thread(skey).Clone2(vLevel + 1, .Thread(skey), vDC.CreateThread(skey))
                End If
            Next
        End With
        Return rCopy
    End Function

    '＄仕様書 Accept
    Public Delegate Sub DelegateVisit(ByRef vObj As DataClass)
    ''' <summary>
    ''' Invokes the visitor once, on this node only; children are not visited.
    ''' </summary>
    Public Sub Accept(ByRef pDelegateVisit As DelegateVisit)
        pDelegateVisit(Me)
    End Sub

    'スレッドのブロックパスを取得
    Public Function GetPath(Optional ByRef vPath As String = "") As String
        ' Builds the path bottom-up by prepending each Name and recursing to the parent; the
        ' root's own name is not included. Example: for root, child A and grandchild B,
        ' B.GetPath() returns "\A\B\".
        If Parent Is Nothing Then
            Return "\" & vPath
        Else
            Return Parent.GetPath(Name & "\" & vPath)
        End If
    End Function

    'キーベースでのブロックパスを取得
    Public Function GetPathOfKey(Optional ByRef vPath As String = "") As String
        ' Same walk as GetPath but using ObjectKey, concatenated as stored.
        If Parent Is Nothing Then
            Return "\" & vPath
        Else
            Return Parent.GetPathOfKey(Me.ObjectKey & "\" & vPath)
        End If
    End Function

    '＄仕様書 Sort
    '現在のオブジェクト配下のキー並べ替え
    Public Sub Sort(Optional ByVal vSortOrder As eSortOrder = eSortOrder.Ascending, Optional ByVal vType As eItemType = eItemType.Data, Optional ByVal vCompareType As eValueType = eValueType.StringX)
        ' Reorders the key list with CompareSimple, since no sub-key is passed. ArrayList.Sort is
        ' not stable, so entries that compare as 0, including all non-String values in Data mode,
        ' can end up in any relative order.
        If mKey.Count < 2 Then
            Exit Sub
        End If
        Dim cc As New myCompareClass(vSortOrder, vType, vCompareType, mData)
        mKey.Sort(cc)
    End Sub

    '＄仕様書 SortEx
    '現在のオブジェクト配下の展開後、指定された投影オブジェクトのData値で並べ替える事ができます。
    Public Sub SortEx(ByVal vKey As String, Optional ByVal vMode As eSortOrder = eSortOrder.Ascending, Optional ByVal vCompareType As eValueType = eValueType.StringX)
        ' Sorts child threads by the value each holds under vKey, using CompareThreadBase; an
        ' empty vKey falls back to CompareSimple in Data mode.
        If mKey.Count < 2 Then
            Exit Sub
        End If
        Dim cc As New myCompareClass(vMode, eItemType.Data, vCompareType, mData, vKey)
        mKey.Sort(cc)
    End Sub

    '＄仕様書 SearchEx
    Public Function SearchEx(ByVal vSearchString As String, ByVal vTargetKey As String) As DataClass

        ' Returns the first child, in key-list order, whose String value under vTargetKey equals
        ' vSearchString, or Nothing if none does. Each entry is expected to be a thread. DataValue
        ' gives an empty string for a missing key, so searching for an empty string matches the
        ' first child that lacks vTargetKey.
        With Me
            For Each st As String In .Key

                If .Thread(st).DataValue(vTargetKey) = vSearchString Then
                    Return .Thread(st)
                End If

            Next
        End With

        Return Nothing

    End Function

    'データ入替
    Private Sub Swap(ByRef vX As Integer, ByRef vY As Integer)
        ' Fills each position by inserting the other key there and removing the shifted original,
        ' which amounts to assigning the element. Example: a,b,c with 0 and 2: inserting c at 0
        ' and removing index 1 gives c,b,c; inserting a at 2 and removing index 3 gives c,b,a.
        Dim vdata1 As String, vdata2 As String
        vdata1 = mKey(vX)
        vdata2 = mKey(vY)
        mKey.Insert(vX, vdata2)
        mKey.RemoveAt(vX + 1)
        mKey.Insert(vY, vdata1)
        mKey.RemoveAt(vY + 1)
    End Sub

#End Region

    'コンストラクタ---------------------------------------
#Region "コンストラクタ"
    ''' <summary>
    ''' Starts an unattached root at level 1 with empty collections.
    ''' </summary>
    Sub New()
        mData = New Collections.Hashtable
        mKey = New Collections.ArrayList
        mParent = Nothing
        mLevelNo = 1
    End Sub
#End Region

End Class
End Namespace
