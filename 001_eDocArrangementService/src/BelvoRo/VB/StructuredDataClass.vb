' Holds an ordered, keyed tree of entries. Each node keeps three parallel Collections under the
' same key: the payload, a type tag of DATA, REF or THREAD, and the key itself, so position n
' names the same entry in all three. THREAD entries hold child nodes that point back through
' Parent and sit one LevelNo deeper. Backslash-separated paths such as "\a\b\" walk, test or
' create these children by key or by position. A cursor (CurrentNo, start and end flags, and a
' direction flag) drives list-style traversal through NextData and PreviousData, and inserts and
' deletes move it. Sorting, cloning, debug listing and thread collection are built on the add,
' swap and delete primitives.
Imports eDocArrangementService.BelvoRo.VB

Namespace BelvoRo.VB
<Serializable()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class StructuredDataClass

#Region "メンバー"
#Region "プロパティ変数"
    ''' <summary>
    ''' Set from the key when CreateThread or SetThread attaches this node as a child; GetPath joins
    ''' these names.
    ''' </summary>
    Private mName As String
    ''' <summary>
    ''' Key the node was created under by CreateThread; GetThreads files threads under it and
    ''' GetPathOfKey joins it.
    ''' </summary>
    Private mObjectKey As String
    ''' <summary>
    ''' Entry payloads: a String for DATA, an object for REF, a child StructuredDataClass for
    ''' THREAD. Keyed by the entry key and kept position-aligned with mDataType and mDataKey.
    ''' </summary>
    Private mDataValue As Collection
    ''' <summary>
    ''' Type tag per entry, one of "DATA", "REF" or "THREAD"; every reader compares against these
    ''' exact upper-case strings.
    ''' </summary>
    Private mDataType As Collection
    ''' <summary>
    ''' Stores each key as both item and key, which is how position-to-key lookups (DataNo,
    ''' GetNumberOfKey, For Each over keys) work.
    ''' </summary>
    Private mDataKey As Collection
    ''' <summary>
    ''' Owning node, Nothing at the root; GetPath, GetPathOfKey and FullPath mode in
    ''' CreateThreadOfPath test it to find the root.
    ''' </summary>
    Private mParent As StructuredDataClass
    ''' <summary>
    ''' Depth: 1 for a fresh node, set in the initializer, and the parent's value plus one for
    ''' threads attached by CreateThread or SetThread.
    ''' </summary>
    Private mLevelNo As Integer
#End Region

#Region "管理変数"
    ''' <summary>
    ''' One-based cursor; 0 means before the first entry and Count + 1 means past the last, which
    ''' StartEndCheck turns into the start and end flags.
    ''' </summary>
    Private mCurrentNo As Integer
    Private mEndOfData As Boolean
    Private mStartOfData As Boolean
    ''' <summary>
    ''' True after PreviousData, False after NextData; MovePointerOfDelete reads it to decide
    ''' whether deleting the cursor's own entry shifts the cursor.
    ''' </summary>
    Private mReverseFlag As Boolean
    ''' <summary>
    ''' Result buffer that GetThreadsVisit fills during GetThreads.
    ''' </summary>
    Private mThreads As StructuredDataClass
#End Region
#End Region

    ''' <summary>
    ''' Callback type for Accept; GetThreads passes GetThreadsVisit through it to walk the tree.
    ''' </summary>
    Public Delegate Sub DelegateVisit(ByRef vObj As StructuredDataClass)

#Region "プロパティ"
    'Description = "複合データ構造管理"

    Public Property Name() As String
        Get
            Name = mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property ObjectKey() As String
        Get
            ObjectKey = mObjectKey
        End Get
        Set(ByVal Value As String)
            mObjectKey = Value
        End Set
    End Property

    'Description = "キーで指定のデータの番号（ない場合は0）"
    Default ReadOnly Property DataNo(ByVal vKey As String) As Integer
        Get
            'DataNo
            On Error GoTo ManageError
            ' Linear scan of the key collection. When no key matches, the loop ends with lNo =
            ' Count + 1, which the test below turns into 0. Example: keys "a","b","c" give 2 for
            ' "b" and 0 for "z". This is the default property, so Me(key) is how the rest of the
            ' class turns a key into its position.
            Dim lNo As Integer

            For lNo = 1 To mDataKey.Count
                If CStr(mDataKey(lNo)) = vKey Then Exit For
            Next lNo

            If lNo > mDataKey.Count Then
                DataNo = 0
            Else
                DataNo = lNo
            End If

            Exit Property

ManageError:
            'パターン１：データがない場合（ほかのエラーも 0）
            DataNo = 0
        End Get
    End Property

    'Description = "データタイプ"
    ReadOnly Property DataType(ByVal vKey As String) As String
        Get
            ' A missing key yields blank rather than an error, so callers can test the type of an
            ' entry that may not exist.
            If mDataType.Contains(vKey) = True Then
                DataType = mDataType(vKey)
            Else
                DataType = ""
            End If
        End Get
    End Property


    'Description = "データのキー"
    ReadOnly Property DataKey(ByVal vKey As String) As String
        Get
            ' mDataKey stores each key under itself, so this returns the argument when it is
            ' present and blank otherwise, which makes it a keyed existence check.
            If mDataKey.Contains(vKey) = True Then
                DataKey = mDataKey(vKey)
            Else
                DataKey = ""
            End If
        End Get
    End Property


    'Description = "データタイプが：Dataの場合、データの内容"
    ReadOnly Property DataValue(ByVal vKey As String) As String
        Get
            ' Blank for missing keys and also for REF or THREAD entries, so a blank result does
            ' not tell an empty DATA value apart from absence.
            If mDataValue.Contains(vKey) = True Then
                If CStr(mDataType(vKey)) = "DATA" Then
                    DataValue = mDataValue(vKey)
                Else
                    DataValue = ""
                End If
            Else
                DataValue = ""
            End If
        End Get
    End Property

    'Description = "指定のパスの値を返します。"
    '"\\" で区切る指定パスがない場合、ブランク値を返します。
    ReadOnly Property DataValueOfPath(ByVal vKey As String) As String
        Get
            'DataValueOfPath
            On Error GoTo ManageError
            Dim lSDC As StructuredDataClass
            Dim lPath As String

            ' Everything up to and including the last backslash is the thread path, and the rest
            ' is the entry key. Example: "\a\b\c" walks threads a then b and reads DATA entry c. A
            ' key with no backslash gives an empty path, so ThreadOfPath returns this node and the
            ' whole string is the key.
            lPath = vKey.Substring(0, vKey.LastIndexOf("\") + 1)
            lSDC = Me.ThreadOfPath(lPath)
            DataValueOfPath = lSDC.DataValue(vKey.Substring(vKey.LastIndexOf("\") + 1, vKey.Length - (vKey.LastIndexOf("\") + 1)))
            Exit Property

ManageError:
            ' An error numbered 5 while walking or reading yields blank; other errors return
            ' without a value being set.
            If Err.Number = 5 Then
                DataValueOfPath = ""
                Exit Property
            End If

        End Get
    End Property


    'Description = "データタイプが：Referenceの場合、データの内容"
    ReadOnly Property DataReference(ByVal vKey As String)
        Get
            ' Untyped, so it returns Object; Nothing for missing keys and for DATA or THREAD
            ' entries.
            If mDataValue.Contains(vKey) = True Then
                If CStr(mDataType(vKey)) = "REF" Then
                    DataReference = mDataValue(vKey)
                Else
                    DataReference = Nothing
                End If
            Else
                DataReference = Nothing
            End If
        End Get
    End Property

    'Description = "データタイプが：Threadの場合、データの内容"
    ReadOnly Property Thread(ByVal vKey As String) As StructuredDataClass
        Get
            'Thread
            On Error GoTo ManageError
            ' The type is looked up first, so a missing key fails here rather than in the value
            ' lookup; an existing non-thread entry returns Nothing without an error.
            If CStr(mDataType(vKey)) = "THREAD" Then
                Thread = mDataValue(vKey)
            Else
                Thread = Nothing
            End If
            Exit Property

ManageError:
            ' An error numbered 5 from the lookup is re-raised as 6000 with the key, entry count
            ' and level. 6000 is the number that ThreadOfPath and ThreadOfPathForNumber catch and
            ' re-raise with the path.
            If Err.Number = 5 Then
                Err.Raise(6000, , "スレッドに存在しないキーを参照しようとしました。(StructuredDataClass Thread)" & vbCrLf & _
                                "Key = " & vKey & vbCrLf & _
                                "Count = " & mDataValue.Count & vbCrLf & _
                                "Level = " & mLevelNo)
            End If

        End Get
    End Property

    'Description = "スレッドの設定"
    Public Sub SetThread(ByVal vKey As String, ByVal Value As StructuredDataClass)
        ' The entry must already exist with type THREAD. AddCollection then swaps the stored child
        ' in place at the same position, and the new child is linked to this node and renamed to
        ' the key. Its ObjectKey is left unchanged and this node's cursor does not move.
        If mDataType(vKey) = "THREAD" Then
            AddCollection(mDataValue, Value, vKey)
            Value.Parent = Me
            Value.LevelNo = Me.LevelNo + 1
            Value.Name = vKey
        Else
            Err.Raise(6000, , "スレッドタイプ以外は設定できません。(StructuredDataClass Thread)")
        End If
    End Sub

    'Description = "パスを指定して該当スレッドを取得します。（キー指定）	"
    ReadOnly Property ThreadOfPath(ByVal vPath As String) As StructuredDataClass
        Get
            'ThreadOfPath
            On Error GoTo ManageError

            Dim lSDC As StructuredDataClass
            Dim lKey As String
            lSDC = Me
            lKey = ""
            ' Empty segments are skipped, so "\a\b\", "a\b" and "a\\b" all walk a then b, and an
            ' empty path returns this node.
            For Each lKey In vPath.Split("\")
                If lKey <> "" Then
                    lSDC = lSDC.Thread(lKey)
                End If
            Next
            ThreadOfPath = lSDC
            Exit Property

ManageError:
            ' A 6000 from Thread is re-raised with the segment and the full path; other errors
            ' fall through and return the last node reached.
            If Err.Number = 6000 Then
                Err.Raise(6000, , "スレッドに存在しないキーを参照しようとしました。(StructuredDataClass ThreadOfPath)" & vbCrLf & _
                                  "Key = " & lKey & " Path = " & vPath)
            End If
            ThreadOfPath = lSDC
            Exit Property
        End Get
    End Property

    'Description = "パスを指定して該当スレッドを取得します。（No指定可)	"
    ReadOnly Property ThreadOfPathForNumber(ByVal vPath As String) As StructuredDataClass
        Get
            'ThreadOfPathForNumber
            On Error GoTo ManageError

            Dim lSDC As StructuredDataClass
            Dim lKey As String
            lSDC = Me
            lKey = ""
            For Each lKey In vPath.Split("\")
                ' Numeric segments select a child by position, others by key. Example: "\2\x\"
                ' takes the second entry, which must be a thread, then its child keyed x. A child
                ' whose key looks numeric cannot be reached by key through this path.
                If IsNumeric(lKey) Then
                    lSDC = lSDC.ThreadOfNumber(lKey)
                Else
                    If lKey = "" Then
                        '処理なし
                    Else
                        lSDC = lSDC.Thread(lKey)
                    End If
                End If
            Next
            ThreadOfPathForNumber = lSDC
            Exit Property

ManageError:
            If Err.Number = 6000 Then
                Err.Raise(6000, , "スレッドに存在しないキーを参照しようとしました。(StructuredDataClass ThreadOfPathForNumber)" & vbCrLf & _
                                  "Key = " & lKey & " Path = " & vPath)
            End If
            ThreadOfPathForNumber = lSDC
            Exit Property


        End Get
    End Property

    'Description = "指定のNoの要素のデータタイプ(エラー時ブランク"
    ReadOnly Property DataTypeOfNumber(ByVal vKey As Integer) As String
        Get
            'DataTypeOfNumber
            On Error GoTo ManageError

            ' Position-based counterpart of DataType; an error numbered 9, from a position outside
            ' 1..Count, yields blank.
            DataTypeOfNumber = mDataType(vKey)
            Exit Property

ManageError:
            If Err.Number = 9 Then
                DataTypeOfNumber = ""
            End If
        End Get
    End Property

    ReadOnly Property DataKeyOfNumber(ByVal vKey As Integer) As String
        Get
            'DataKeyOfNumber
            On Error GoTo ManageError

            ' Returns the key at that position, or blank when the position does not exist.
            DataKeyOfNumber = mDataKey(vKey)
            Exit Property

ManageError:
            If Err.Number = 9 Then
                DataKeyOfNumber = ""
            End If
        End Get
    End Property

    ReadOnly Property DataValueOfNumber(ByVal vKey As Integer) As String
        Get
            'DataValueOfNumber
            On Error GoTo ManageError
            ' Blank for non-DATA entries as well as for positions outside the collection.
            If CStr(mDataType(vKey)) = "DATA" Then
                DataValueOfNumber = mDataValue(vKey)
            Else
                DataValueOfNumber = ""
            End If
            Exit Property

ManageError:
            If Err.Number = 9 Then
                DataValueOfNumber = ""
            End If
        End Get
    End Property

    ReadOnly Property DataReferenceOfNumber(ByVal vKey As Integer)
        Get
            'DataReferenceOfNumber
            On Error GoTo ManageError

            ' Nothing for DATA or THREAD entries and for positions that do not exist.
            If CStr(mDataType(vKey)) = "REF" Then
                DataReferenceOfNumber = mDataValue(vKey)
            Else
                DataReferenceOfNumber = Nothing
            End If
            Exit Property

ManageError:
            If Err.Number = 9 Then
                DataReferenceOfNumber = Nothing
            End If

        End Get
    End Property

    ReadOnly Property ThreadOfNumber(ByVal vKey As Integer) As StructuredDataClass
        Get
            'ThreadOfNumber
            On Error GoTo ManageError

            ' A missing position becomes error 6000, as in Thread, so the path walkers handle key
            ' and position failures alike; a non-thread entry returns Nothing.
            If CStr(mDataType(vKey)) = "THREAD" Then
                ThreadOfNumber = mDataValue(vKey)
            Else
                ThreadOfNumber = Nothing
            End If
            Exit Property

ManageError:
            If Err.Number = 9 Then
                Err.Raise(6000, , "スレッドに存在しないキーを参照しようとしました。(StructuredDataClass ThreadOfNumber)" & vbCrLf & _
                                  "Key = " & vKey)
            End If
            Exit Property
        End Get
    End Property

    'Description = "データの最大数（スレッド、データ全て含む）"
    ReadOnly Property Count() As Integer
        Get
            ' Counts all entry types; DataCount counts DATA only.
            Count = mDataValue.Count
        End Get
    End Property

    'Description = "データの最大数"
    ReadOnly Property DataCount() As Integer
        Get
            Dim lNo As Integer
            Dim lCount As Integer

            ' Scans the type tags. Example: two DATA entries and one THREAD give 2 here and 3 from
            ' Count.
            For lNo = 1 To mDataType.Count
                If CStr(mDataType(lNo)) = "DATA" Then
                    lCount = lCount + 1
                End If
            Next

            DataCount = lCount
        End Get
    End Property


    'Description = "Noプロパティがデータの最初を示すとTrue"
    Property StartOfData() As Boolean
        Get
            ' An empty node reports both start and end as True whatever the stored flags hold, so
            ' loops on EndOfData end at once.
            If mDataValue.Count = 0 Then
                StartOfData = True
            Else
                StartOfData = mStartOfData
            End If
        End Get
        Set(ByVal Value As Boolean)
            mStartOfData = Value
        End Set
    End Property

    'Description = "Noプロパティがデータの終わりを示すとTrue"
    Property EndOfData() As Boolean
        Get
            If mDataValue.Count = 0 Then
                EndOfData = True
            Else
                EndOfData = mEndOfData
            End If
        End Get
        Set(ByVal Value As Boolean)
            mEndOfData = Value
        End Set
    End Property

    'DataListで使用
    'No位置の参照／設定用
    '１）Noは必ず設定範囲 1..ItemCount内に定まる
    'Description = "データの位置を示すカレント番号"
    Property CurrentNo() As Integer
        Get
            CurrentNo = mCurrentNo
        End Get
        Set(ByVal Value As Integer)
            'NoCurrent
            'データ終わり時はエラーなし。
            If Value >= 1 And mDataValue.Count >= Value Then
                ' Values outside 1..Count are ignored without error, so this setter cannot park
                ' the cursor at 0 or past the end; the start and end flags are not recomputed
                ' here.
                mCurrentNo = Value
            End If
        End Set
    End Property

    'Description = "カレント位置のデータタイプを取得(エラーでブランク"
    ReadOnly Property CurrentDataType() As String
        Get
            'CurrentDataType
            'データがなければブランク
            If mDataType.Count = 0 Then
                CurrentDataType = ""
                Exit Property
            End If
            'データの終わりにブランク
            If mStartOfData = True Or mEndOfData = True Then
                CurrentDataType = ""
                Exit Property
            End If

            ' The stored flags are read directly, so a cursor moved by the CurrentNo setter after
            ' reaching an end still reports blank until MoveTop, MoveBottom or an add recomputes
            ' the flags.
            CurrentDataType = mDataType(mCurrentNo)

        End Get
    End Property

    'Description = "カレント位置のキーを取得(エラーでブランク"
    ReadOnly Property CurrentDataKey() As String
        Get
            'CurrentDataKey
            'データがなければブランク
            If mDataKey.Count = 0 Then
                CurrentDataKey = ""
                Exit Property
            End If
            'データの終わりにブランク
            If mStartOfData = True Or mEndOfData = True Then
                CurrentDataKey = ""
                Exit Property
            End If

            CurrentDataKey = mDataKey(mCurrentNo)

        End Get
    End Property

    'Description = "カレント位置のデータタイプがDataの場合、ブランク値を返します。"
    ReadOnly Property CurrentDataValue() As String
        Get
            'CurrentDataValue
            'データがなければブランク
            If mDataValue.Count = 0 Then
                CurrentDataValue = ""
                Exit Property
            End If
            'データの終わりにブランク
            If mStartOfData = True Or mEndOfData = True Then
                CurrentDataValue = ""
                Exit Property
            End If
            '今のデータタイプがTHREADならブランク

            If CStr(mDataType(mCurrentNo)) = "DATA" Then
                ' Only DATA entries return their value; REF and THREAD entries at the cursor give
                ' blank, just like an empty DATA value.
                CurrentDataValue = mDataValue(mCurrentNo)
            Else
                CurrentDataValue = ""
            End If

        End Get
    End Property

    'Description = "カレント位置のデータタイプがReferenceの場合、ブランク値を返します。"
    ReadOnly Property CurrentDataReference()
        Get
            'CurrentDataReference
            'データがなければブランク
            If mDataValue.Count = 0 Then
                CurrentDataReference = Nothing
                Exit Property
            End If
            'データの終わりにブランク
            If mStartOfData = True Or mEndOfData = True Then
                CurrentDataReference = Nothing
                Exit Property
            End If
            '今のデータタイプがTHREADならブランク

            If CStr(mDataType(mCurrentNo)) = "REF" Then
                CurrentDataReference = mDataValue(mCurrentNo)
            Else
                CurrentDataReference = Nothing
            End If

        End Get
    End Property

    'Description = "カレント位置のデータタイプがThreadの場合、該当スレッドを返します"
    ReadOnly Property CurrentThread() As StructuredDataClass
        Get
            'データがなければブランク
            If mDataValue.Count = 0 Then
                CurrentThread = Nothing
                Exit Property
            End If
            'データの終わりにブランク
            If mStartOfData = True Or mEndOfData = True Then
                CurrentThread = Nothing
                Exit Property
            End If
            '今のデータタイプがTHREADならブランク

            If CStr(mDataType(mCurrentNo)) = "THREAD" Then
                ' Clone and Clone2 call this right after CreateThread, whose insert moves the
                ' cursor onto the new child.
                CurrentThread = mDataValue.Item(mCurrentNo)
            Else
                CurrentThread = Nothing
            End If
        End Get
    End Property

    'Description = "複分本に反映"
    Property Parent() As StructuredDataClass
        Get
            Parent = mParent
        End Get
        Set(ByVal Value As StructuredDataClass)
            mParent = Value
        End Set
    End Property

    Property LevelNo() As Integer
        Get
            LevelNo = mLevelNo
        End Get
        Set(ByVal Value As Integer)
            mLevelNo = Value
        End Set
    End Property

    'RefDataKeyプロパティ
    '１）本プロパティはDataListで利用者レベルでのItemList一覧、スレッドのKey一覧の取得
    '　　変更してはいけない。
    ReadOnly Property RefDataKey() As Collection
        Get
            'RefDataKey
            ' Returns the internal key Collection itself, so changes made through it desynchronise
            ' the three collections.
            RefDataKey = mDataKey
        End Get
    End Property

    ''' <summary>
    ''' Joins DATA values in position order, skipping REF and THREAD entries, then trims one
    ''' trailing delimiter. Example: "x", a thread, then "y" with the default gives "x,y". An empty
    ''' delimiter means a comma, so values cannot be joined with nothing between them.
    ''' </summary>
    ReadOnly Property GetAllDataValue(Optional ByVal vDelimiter As String = "") As String
        Get
            Dim lNo As Integer

            GetAllDataValue = ""

            If vDelimiter = "" Then
                vDelimiter = ","
            End If

            For lNo = 1 To mDataValue.Count
                If CStr(mDataType(lNo)) = "DATA" Then
                    GetAllDataValue = GetAllDataValue & CStr(mDataValue(lNo)) & vDelimiter
                End If
            Next
            If GetAllDataValue.Length > 0 Then
                GetAllDataValue = Left(GetAllDataValue, Len(GetAllDataValue) - Len(vDelimiter))
            End If

        End Get
    End Property


    ''' <summary>
    ''' Same joining as GetAllDataValue but over every key, whatever the entry type.
    ''' </summary>
    ReadOnly Property GetAllDataKey(Optional ByVal vDelimiter As String = "") As String
        Get
            Dim lNo As Integer

            GetAllDataKey = ""

            If vDelimiter = "" Then
                vDelimiter = ","
            End If

            For lNo = 1 To mDataKey.Count
                GetAllDataKey = GetAllDataKey & CStr(mDataKey(lNo)) & vDelimiter
            Next
            If GetAllDataKey.Length > 0 Then
                GetAllDataKey = Left(GetAllDataKey, Len(GetAllDataKey) - Len(vDelimiter))
            End If

        End Get
    End Property

#End Region

#Region "メソッド"
    '1)アイ・データ・オブジェクトのAddData()メソッドは、
    '　値を格納するメソッドです。
    '　ただし、ほかの変数型とは異なり、「サブルーチン」なので
    '　ステートメント内で引数を渡すだけ渡して、
    '　自動的に一番大きいソウキーがふられます。

    'Description = "データの追加。キーの挿入が可能"
    Sub AddData(ByVal vData As String, Optional ByVal vKey As String = "", Optional ByRef vBefore As String = "", Optional ByRef vAfter As String = "")
        ' With no key, the generated key starts at Count + 1 and counts up past keys already in
        ' use. Example: two entries keyed "1" and "3" try "3", find it taken, and use "4". vKey is
        ' ByVal, so the caller never sees the generated key; AddReference and CreateThread take it
        ' ByRef.
        Dim lCount As Integer
        lCount = 1
        If vKey = "" Then
            'キーが指定がなかった場合
            'Do- Whileでデータがない番号にする
            Do
                If Me.Exists(CStr(mDataValue.Count + lCount)) = False Then
                    Exit Do
                Else
                    lCount = lCount + 1
                End If
            Loop
            vKey = CStr(mDataValue.Count + lCount)

        End If
        
        ' vBefore and vAfter are keys of existing entries. All three collections insert at the
        ' same spot, and the cursor moves to the new entry's looked-up position. If vKey already
        ' exists, AddCollection replaces it in place and ignores before and after.
        If vBefore <> "" Then
            'Add Before
            AddCollection(mDataValue, vData, vKey, vBefore)
            AddCollection(mDataType, "DATA", vKey, vBefore)
            AddCollection(mDataKey, vKey, vKey, vBefore)
            MovePointerOfInsert(Me(vKey))
        ElseIf vAfter <> "" Then
            'Add After
            AddCollection(mDataValue, vData, vKey, , vAfter)
            AddCollection(mDataType, "DATA", vKey, , vAfter)
            AddCollection(mDataKey, vKey, vKey, , vAfter)
            MovePointerOfInsert(Me(vKey))
        Else
            'Add
            AddCollection(mDataValue, vData, vKey)
            AddCollection(mDataType, "DATA", vKey)
            AddCollection(mDataKey, vKey, vKey)
            ' A plain add moves the cursor to the last position, which is the new entry unless an
            ' existing key was replaced in place.
            MovePointerOfInsert(mDataValue.Count)
        End If

    End Sub

    'Description = "Reference Type の追加"
    Sub AddReference(ByRef vData As Object, Optional ByRef vKey As String = "", Optional ByRef vBefore As String = "", Optional ByRef vAfter As String = "")
        ' Same key generation and placement as AddData but tagged REF; vKey is ByRef, so a
        ' generated key is written back to the caller's variable.
        Dim lCount As Integer
        lCount = 1
        If vKey = "" Then
            'キーが指定がなかった場合
            'Do- Whileでデータがない番号にする
            Do
                If Me.Exists(CStr(mDataValue.Count + lCount)) = False Then
                    Exit Do
                Else
                    lCount = lCount + 1
                End If
            Loop
            vKey = CStr(mDataValue.Count + lCount)
        End If
        If vBefore <> "" Then
            'Add Before
            AddCollection(mDataValue, vData, vKey, vBefore)
            AddCollection(mDataType, "REF", vKey, vBefore)
            AddCollection(mDataKey, vKey, vKey, vBefore)
            MovePointerOfInsert(Me(vKey))
        ElseIf vAfter <> "" Then
            'Add After
            AddCollection(mDataValue, vData, vKey, , vAfter)
            AddCollection(mDataType, "REF", vKey, , vAfter)
            AddCollection(mDataKey, vKey, vKey, , vAfter)
            MovePointerOfInsert(Me(vKey))
        Else
            'Add
            AddCollection(mDataValue, vData, vKey)
            AddCollection(mDataType, "REF", vKey)
            AddCollection(mDataKey, vKey, vKey)
            MovePointerOfInsert(mDataValue.Count)
        End If

    End Sub

    'Description = "コレクション・クラスのAddメソッドは、データに関する情報を管理
    'コレクション内に格納するメソッドです。
    'ステートメント内で、格納すべきデータをコレクションの引数として渡す必要が
    'あります。また、その後登録する時には、データを識別するソウキーまたは、
    'コレクション内のどのデータの直前か、直後に作成するかを指定します
    '(beforeは直前、afterは直後)"
    Function CreateThread(Optional ByRef vKey As String = "", Optional ByRef vBefore As String = "", Optional ByRef vAfter As String = "") As StructuredDataClass
        ' Generates a missing key the same way as AddData and writes it back through the ByRef
        ' vKey.
        Dim lCount As Integer
        Dim lIndex As Integer
        Dim lSDC As StructuredDataClass
        lCount = 1
        If vKey = "" Then
            'キーが指定がなかった場合
            'Do- Whileでデータがない番号にする
            Do
                If Me.Exists(CStr(mDataValue.Count + lCount)) = False Then
                    Exit Do
                Else
                    lCount = lCount + 1
                End If
            Loop
            vKey = CStr(mDataValue.Count + lCount)
        End If
        

        ' An existing THREAD under the key is reused with its contents, so two calls with one key
        ' return the same child. An existing DATA or REF entry is replaced by a new empty thread
        ' at the same position. lIndex is where the cursor goes in the plain-add branch.
        If Me.Exists(vKey) = True Then
            If Me.DataType(vKey) = "THREAD" Then
                lSDC = Me.Thread(vKey)
                lIndex = Me(vKey)
            Else
                lSDC = New StructuredDataClass
                lIndex = Me(vKey)
            End If
        Else
            lSDC = New StructuredDataClass
            lIndex = mDataValue.Count + 1
        End If


        ' Name and ObjectKey both take the key, and the child is linked one level below this node.
        With lSDC
            .Name = vKey
            .ObjectKey = vKey
            .Parent = Me
            .LevelNo = mLevelNo + 1
        End With
        ' Placement mirrors AddData: before and after position new keys, and an existing key is
        ' replaced where it stands.
        If vBefore <> "" Then
            AddCollection(mDataValue, lSDC, vKey, vBefore)
            AddCollection(mDataType, "THREAD", vKey, vBefore)
            AddCollection(mDataKey, vKey, vKey, vBefore)
            MovePointerOfInsert(Me(vKey))
        ElseIf vAfter <> "" Then
            AddCollection(mDataValue, lSDC, vKey, , vAfter)
            AddCollection(mDataType, "THREAD", vKey, , vAfter)
            AddCollection(mDataKey, vKey, vKey, , vAfter)
            MovePointerOfInsert(Me(vKey))
        Else
            AddCollection(mDataValue, lSDC, vKey)
            AddCollection(mDataType, "THREAD", vKey)
            AddCollection(mDataKey, vKey, vKey)
            MovePointerOfInsert(lIndex)
        End If

        CreateThread = lSDC

    End Function

    'Description = "パスを指定してスレッドの作成を行います。"
    '存在しない場合は中間作成した後、指定のスレッドを作成します。
    Public Function CreateThreadOfPath(ByVal vPath As String, Optional ByVal vKeyMode As String = "Normal") As StructuredDataClass
        Dim lSDC As StructuredDataClass
        Dim lNo As Integer
        Dim lKey As String

        lKey = ""
        lSDC = Me

        ' The path must start and end with a backslash. "\a\b\" splits into "", "a", "b", "", and
        ' the loop visits indexes 1 to Length - 2, that is a and b. Without the trailing backslash
        ' the last segment is not created.
        For lNo = 1 To vPath.Split("\").GetLength(0) - 2
            'キーのモード
            '１）ＦｕｌｌＰａｔｈ
            'キーをすべて含んでいるパスを指定。ROOTの時は”\”から始まることをしめす
            '２）Ｎｏｒｍａｌ
            '      単純なデータ名称をもったツリー構造表現
            If vKeyMode = "Normal" Then
                lKey = vPath.Split("\")(lNo)
            ElseIf vKeyMode = "FullPath" Then
                ' In FullPath mode each key is the parent's ObjectKey plus the segment, so "\a\b\"
                ' creates key "\a\" under the root and "\a\b\" below it.
                If lSDC.Parent Is Nothing Then
                    lKey = "\" & vPath.Split("\")(lNo) & "\"
                Else
                    lKey = lSDC.ObjectKey & vPath.Split("\")(lNo) & "\"
                End If
            End If

            ' Missing segments are created and existing threads are entered; an existing
            ' non-thread entry sets the result to Nothing.
            If lSDC.Exists(lKey) = False Then
                lSDC = lSDC.CreateThread(lKey)
            ElseIf lSDC.DataType(lKey) = "THREAD" Then
                lSDC = lSDC.Thread(lKey)
            Else
                lSDC = Nothing
            End If
        Next

        CreateThreadOfPath = lSDC

    End Function

    '１）
    '　DataList用のメソッドのため、各DataList PropertyのCurrent参照は
    '　articleのNoで操作されています。
    Sub SwapData(ByVal vKey1 As String, ByVal vKey2 As String, Optional ByVal vMode As String = "")
        Dim lNo1 As Long
        Dim lNo2 As Long
        ' NUMBER mode takes positions and quietly ignores anything non-numeric or outside
        ' 1..Count. Otherwise both arguments are keys, and an unknown key (position -1) ends the
        ' call with no change.
        If UCase(vMode) = "NUMBER" Then
            If IsNumeric(vKey1) = False Then
                Exit Sub
            End If
            If IsNumeric(vKey2) = False Then
                Exit Sub
            End If
            lNo1 = CLng(vKey1)
            lNo2 = CLng(vKey2)
            If lNo1 < 1 Or mDataKey.Count < lNo1 Then
                Exit Sub
            End If
            If lNo2 < 1 Or mDataKey.Count < lNo2 Then
                Exit Sub
            End If
        Else
            lNo1 = GetNumberOfKey(vKey1)
            lNo2 = GetNumberOfKey(vKey2)
        End If
        If lNo1 = -1 Or lNo2 = -1 Then
            Exit Sub
        End If
        Swap(lNo1, lNo2)
    End Sub

    '１）データの移動のためのプロパティ。DataList侵蝕のため、移動先がなければ
    '　ブランクを返す。ただしCurrent位置を移動する
    'Description = "参照位置を1つ下に下げます。"
    Function NextData() As String
        ' Returns the DATA value at the cursor, or blank for other types, then steps forward.
        ' Example: with two entries and the cursor at 2, the call returns entry 2 and leaves the
        ' cursor at 3 with EndOfData True; the next call returns blank and does not move.
        If mCurrentNo > Me.Count Then
            NextData = ""
        Else
            If mCurrentNo < 1 Then
                NextData = ""
            ElseIf mDataType(mCurrentNo) = "DATA" Then
                NextData = mDataValue(mCurrentNo)
            Else
                NextData = ""
            End If

            mCurrentNo = mCurrentNo + 1

            mReverseFlag = False

            StartEndCheck()
        End If

    End Function

    'Description = "参照位置を1つ上に上げます。"
    Function PreviousData() As String
        ' Mirror of NextData: returns the entry at the cursor and steps back. From position 1 the
        ' cursor becomes 0 and StartOfData turns True.
        If mCurrentNo < 1 Then
            PreviousData = ""
        Else
            If mCurrentNo > Me.Count Then
                PreviousData = ""
            ElseIf mDataType(mCurrentNo) = "DATA" Then
                PreviousData = mDataValue(mCurrentNo)
            Else
                PreviousData = ""
            End If

            mCurrentNo = mCurrentNo - 1

            mReverseFlag = True

            StartEndCheck()
        End If

    End Function

    'Description = "参照位置を最先頭に戻します。"
    Function TopData() As String
        ' On an empty node the cursor is set to 1, but CurrentDataValue returns blank through its
        ' count check.
        MoveTop()
        TopData = CurrentDataValue
    End Function

    'Description = "すべてのデータを参照位置を最先頭に戻します。"
    Sub AllTopData(Optional ByRef vThisSDC As StructuredDataClass = Nothing)
        Dim lKey As String
        Dim lSDC As StructuredDataClass

        ' vThisSDC must be supplied; GetThreads passes Me. Keys come from this instance while
        ' lookups go through vThisSDC, so both must be the same node, and the recursive call
        ' passes each child as its own argument. Every cursor in the subtree ends at the top.
        lSDC = vThisSDC
        lSDC.TopData()

        For Each lKey In mDataKey
            If mDataType(lKey) = "THREAD" Then
                lSDC.Thread(lKey).AllTopData(lSDC.Thread(lKey))
            End If
        Next

        lSDC = Nothing
    End Sub

    'Description = "参照位置を最後まで行った後、最後のデータのDataValveを返します。"
    Function BottomData() As String
        ' On an empty node the cursor becomes 0 with both flags False, and CurrentDataValue still
        ' returns blank.
        MoveBottom()
        BottomData = CurrentDataValue
    End Function

    'Description = "キーにより指定のデータを削除します"
    Sub DeleteData(ByRef vKey As String)
        'DeleteData
        On Error GoTo ManageError
        ' The cursor is adjusted before removal, while the key still resolves to a position.
        ' Unknown keys return quietly, and the error label falls through, so any failure is silent
        ' as well.
        If Me.Exists(vKey) = False Then
            Exit Sub
        End If
        MovePointerOfDelete(Me(vKey))
        mDataValue.Remove(vKey)
        mDataType.Remove(vKey)
        mDataKey.Remove(vKey)
        StartEndCheck()
ManageError:
    End Sub

    'Description = "Ｎｏで指定のデータを削除します"
    Sub DeleteDataOfNumber(ByRef vKey As Integer)
        'DeleteDataOfNumber
        On Error GoTo ManageError
        ' Positions outside 1..Count are ignored.
        If vKey > mDataValue.Count Or 1 > vKey Then
            Exit Sub
        End If
        MovePointerOfDelete(vKey)
        mDataValue.Remove(vKey)
        mDataType.Remove(vKey)
        mDataKey.Remove(vKey)
        StartEndCheck()
ManageError:
    End Sub

    'Description = "キーで指定のデータの存在の確認を行います。"
    '１）キーによる存在の確認
    Function Exists(ByRef vKey As String) As Boolean
        ' Exists 　存在チェック
        '（キー指定）
        Exists = mDataKey.Contains(vKey)
    End Function

    'Description = "番号で指定のデータの存在の確認を行います。"
    '２）Ｎｏによる存在の確認
    Function ExistsOfNo(ByRef vKey As Integer) As Boolean
        ' Exists 　存在チェック
        '（No指定可）
        ExistsOfNo = vKey >= 1 And vKey <= mDataKey.Count
    End Function

    'Description = "キーで指定のパスの存在の確認を行います。"
    '３）階層構造を持ったKeyによる存在の確認
    Function ExistsOfPath(ByVal vPath As String) As Boolean
        'ExistsOfPath
        On Error GoTo ManageError
        Dim lSDC As StructuredDataClass
        Dim lNo As Integer

        lSDC = Me

        ' Uses the same "\a\b\" shape as CreateThreadOfPath: the segments at indexes 1 to Length -
        ' 2 must each exist and be a THREAD. An empty path or a bare "\" returns True because the
        ' loop does not run.
        For lNo = 1 To vPath.Split("\").GetLength(0) - 2
            If lSDC.Exists(vPath.Split("\")(lNo)) = True Then
                If lSDC.DataType(vPath.Split("\")(lNo)) = "THREAD" Then
                    lSDC = lSDC.Thread(vPath.Split("\")(lNo))
                Else
                    ExistsOfPath = False
                    Exit Function
                End If
            Else
                ExistsOfPath = False
                Exit Function
            End If
        Next
        ExistsOfPath = True
        Exit Function

ManageError:
        If Err.Number = 5 Then
            Err.Raise(6000, , "スレッドに存在しないキーを参照しようとしました。(StructuredDataClass ThreadOfPath)" & vbCrLf & _
                      "Key = " & vPath.Split("\")(lNo))
        End If

    End Function

    'Description = "Ｎｏで指定のパスの存在の確認を行います。"
    '４）階層構造を持ったNUMBERでの存在の確認
    Function ExistsOfPathForNumber(ByVal vPath As String) As Boolean
        'ExistsOfPathForNumber
        On Error GoTo ManageError
        Dim lSDC As StructuredDataClass
        Dim lNo As Integer
        Dim lBln As Boolean

        lSDC = Me
        For lNo = 1 To vPath.Split("\").GetLength(0) - 2

            ' Numeric segments are checked as positions with ExistsOfNo and DataTypeOfNumber,
            ' others as keys, mirroring ThreadOfPathForNumber.
            If IsNumeric(vPath.Split("\")(lNo)) Then
                lBln = lSDC.ExistsOfNo(vPath.Split("\")(lNo))
            Else
                lBln = lSDC.Exists(vPath.Split("\")(lNo))
            End If
            If lBln = True Then
                If IsNumeric(vPath.Split("\")(lNo)) Then
                    If lSDC.DataTypeOfNumber(vPath.Split("\")(lNo)) = "THREAD" Then
                        lSDC = lSDC.ThreadOfNumber(vPath.Split("\")(lNo))
                    Else
                        ExistsOfPathForNumber = False
                        Exit Function
                    End If
                Else
                    If lSDC.DataType(vPath.Split("\")(lNo)) = "THREAD" Then
                        lSDC = lSDC.Thread(vPath.Split("\")(lNo))
                    Else
                        ExistsOfPathForNumber = False
                        Exit Function
                    End If
                End If
            Else
                ExistsOfPathForNumber = False
                Exit Function
            End If
        Next
        ExistsOfPathForNumber = True
        Exit Function
ManageError:
        If Err.Number = 5 Then
            Err.Raise(6000, , "スレッドに存在しないキーを参照しようとしました。(StructuredDataClass ExistsOfPathForNumber)" & vbCrLf & _
                              "Key = " & vPath.Split("\")(lNo))
        End If
    End Function

    'Description = "拡張可能のテストメソッドの予定"
    Sub Accept(ByRef pDelegateVisit As DelegateVisit)
        ' Passes this node to the callback, and the callback decides whether and how to descend.
        pDelegateVisit.Invoke(Me)
    End Sub

    'Description = "オブジェクトの情報を削除する"
    Sub Clear()
        'Clear()
        'MethodFlag
        ' 　・用途：すべてのスレッドを含めてＣｌａｓｓの中のデータをクリアする
        '1)すべてのスレッドの情報を削除して
        '2)もとに戻る
        'スレッドが含まれる場合、再帰的にスレッドの情報を削除する

        Dim lKey As String
        '１）まず、すべてのスレッドの情報を参照していく
        If mDataValue Is Nothing = False Then
            '２）Clear!!
            For Each lKey In mDataKey
                ' Children are detached and emptied recursively before this node's collections are
                ' cleared, so a child object still referenced elsewhere is emptied too.
                If mDataType(lKey) = "THREAD" Then
                    'Thread Clear Start
                    With CType(mDataValue.Item(lKey), StructuredDataClass)
                        .Parent = Nothing
                        .Clear()
                    End With
                    'Thread Clear End!!
                End If
            Next
        End If

        'すべてのスレッドの情報の削除を完了後、オブジェクトの情報を削除する
        If mDataValue Is Nothing = False Then
            mDataValue.Clear()
        End If
        If mDataType Is Nothing = False Then
            mDataType.Clear()
        End If
        If mDataKey Is Nothing = False Then
            mDataKey.Clear()
        End If
        ' The cursor returns to 1 with both flags False; StartOfData and EndOfData still report
        ' True through their empty-count check.
        MoveTop()
    End Sub

    'Description = "オブジェクトの複製を作成する"
    Function Clone(Optional ByRef vThisSDC As StructuredDataClass = Nothing, Optional ByRef vSDC As StructuredDataClass = Nothing) As StructuredDataClass
        'Object Clone
        'Method Flag
        '　・自分のオブジェクトのコピーを作成し自分のコピーを戻り値で返す。
        '　・コピーに対象位置は同時に反映されているため可能かぎりコピーを行う
        '（自分のオブジェクトのコピーを作成し自分のコピーを戻り値で返す。）
        If vSDC Is Nothing Then
            ' The new copy is returned only from the outermost call; recursive calls receive their
            ' target through vSDC and their return value is discarded.
            vSDC = New StructuredDataClass
            Clone = vSDC
        End If
        Dim lKey As String

        Dim lSDC As StructuredDataClass
        If vThisSDC Is Nothing Then
            vThisSDC = Me
        End If
        lSDC = vThisSDC
        ' Keys come from Me while values are read through vThisSDC, so both must be the same node,
        ' as they are in the recursive call below.
        For Each lKey In mDataKey

            ' These are copied inside the loop, so a source with no entries leaves Name, ObjectKey
            ' and level at their defaults in the copy. The copied cursor is then overwritten by
            ' the add that follows, which moves the copy's cursor to the entry just added.
            With vSDC
                .Name = lSDC.Name
                .ObjectKey = lSDC.ObjectKey
                .LevelNo = lSDC.LevelNo
                .CurrentNo = lSDC.CurrentNo
                .EndOfData = lSDC.EndOfData
                .StartOfData = lSDC.StartOfData

            End With

            If lSDC.DataType(lKey) = "DATA" Then

                vSDC.AddData(lSDC.DataValue(lKey), lKey)

            ElseIf lSDC.DataType(lKey) = "REF" Then

                vSDC.AddReference(lSDC.DataReference(lKey), lKey)

            ElseIf lSDC.DataType(lKey) = "THREAD" Then

                ' CreateThread moves the copy's cursor onto the new child, so CurrentThread hands
                ' that child to the recursive Clone as its target.
                vSDC.CreateThread(lKey)
                lSDC.Thread(lKey).Clone(lSDC.Thread(lKey), vSDC.CurrentThread)

            End If
        Next
        lSDC = Nothing

    End Function

    'Clone2()
    'Method Flag
    '　・自分のオブジェクトのコピーを作成し最短で自分のコピーを戻り値で返す。
    '　・コピーに対象位置は同時に反映されているため可能かぎりコピーを行う
    '（自分のオブジェクトのコピーを作成し自分のコピーを戻り値で返す。）
    Function Clone2(ByVal vLevel As Integer, Optional ByVal vThisSDC As StructuredDataClass = Nothing, Optional ByVal vSDC As StructuredDataClass = Nothing) As StructuredDataClass
        Dim lKey As String
        Dim lSDC As StructuredDataClass

        If vSDC Is Nothing Then
            vSDC = New StructuredDataClass
            Clone2 = vSDC
        End If
        If vThisSDC Is Nothing Then
            vThisSDC = Me
        End If

        lSDC = vThisSDC
        For Each lKey In mDataKey

            With vSDC
                .Name = lSDC.Name
                .ObjectKey = lSDC.ObjectKey
                ' Same walk as Clone, but the level comes from vLevel and grows by one per nesting
                ' instead of copying the source's LevelNo.
                .LevelNo = vLevel
                .CurrentNo = lSDC.CurrentNo
                .EndOfData = lSDC.EndOfData
                .StartOfData = lSDC.StartOfData

            End With

            If lSDC.DataType(lKey) = "DATA" Then

                vSDC.AddData(lSDC.DataValue(lKey), lKey)

            ElseIf lSDC.DataType(lKey) = "REF" Then

                vSDC.AddReference(lSDC.DataReference(lKey), lKey)

            ElseIf lSDC.DataType(lKey) = "THREAD" Then

                vSDC.CreateThread(lKey)
                lSDC.Thread(lKey).Clone2(vLevel + 1, lSDC.Thread(lKey), vSDC.CurrentThread)

            End If
        Next
        lSDC = Nothing

    End Function

    'Description = "あるスレッドにいるオブジェクトからのパスの作成"
    Function GetPath(Optional ByRef vPath As String = "") As String

        ' Builds the path upward by prefixing each ancestor's Name. Example: node b under a under
        ' the root gives b, then a.GetPath("b\"), then root.GetPath("a\b\") = "\a\b\", the leading
        ' and trailing backslash form the path walkers expect. The root's own Name is not
        ' included.
        If Parent Is Nothing Then
            GetPath = "\" & vPath
        Else
            GetPath = Parent.GetPath(Name & "\" & vPath)
        End If
    End Function

    'Description = "あるスレッドにいるオブジェクトからのパスの作成(GetPath()と異なりキー指定）"
    Function GetPathOfKey(Optional ByRef vPath As String = "") As String

        ' Same upward walk using ObjectKey; a node attached with SetThread keeps whatever
        ' ObjectKey it already had.
        If Parent Is Nothing Then
            GetPathOfKey = "\" & vPath
        Else
            GetPathOfKey = Parent.GetPathOfKey(ObjectKey & "\" & vPath)
        End If
    End Function

    'Description = "デバック用の変数の詳細表示機能。DataListのデモを参照"
    Function DebugList(Optional ByRef vThisSDC As StructuredDataClass = Nothing, Optional ByRef vPrintSDC As StructuredDataClass = Nothing) As StructuredDataClass
        'DebugList
        Dim lNo As Integer
        Dim lSDC As StructuredDataClass

        If vThisSDC Is Nothing Then
            vThisSDC = Me
        End If
        lSDC = vThisSDC

        ' Output lines are DATA entries with generated keys, in a new node unless one is passed.
        ' The recursion passes the same output node, so a child's lines follow in order under its
        ' parent's.
        If vPrintSDC Is Nothing Then
            vPrintSDC = New StructuredDataClass
        End If

        With vPrintSDC
            .AddData(New String("-", 80))
            .AddData("Name          = [" & lSDC.Name & "]")
            .AddData("ObjectKey     = [" & lSDC.ObjectKey & "]")
            .AddData("CurrentNo     = [" & lSDC.CurrentNo & "]")
            .AddData("EndOfData     = [" & lSDC.EndOfData & "]")
            .AddData("StartOfData   = [" & lSDC.StartOfData & "]")
            .AddData("Count         = [" & lSDC.Count & "]")
            .AddData("DataCount     = [" & lSDC.DataCount & "]")
        End With

        ' REF entries list only type and key; THREAD entries recurse with the child as vThisSDC.
        For lNo = 1 To lSDC.Count
            Select Case lSDC.DataTypeOfNumber(lNo)
                Case "DATA"
                    With vPrintSDC
                        .AddData(New String("-", 14))
                        .AddData("DataValue(" & lNo & ") = [" & lSDC.DataValueOfNumber(lNo) & "]")
                        .AddData("DataType (" & lNo & ") = [" & lSDC.DataTypeOfNumber(lNo) & "]")
                        .AddData("DataKey  (" & lNo & ") = [" & lSDC.DataKeyOfNumber(lNo) & "]")
                    End With
                Case "REF"
                    With vPrintSDC
                        .AddData(New String("-", 14))
                        .AddData("DataType (" & lNo & ") = [" & lSDC.DataTypeOfNumber(lNo) & "]")
                        .AddData("DataKey  (" & lNo & ") = [" & lSDC.DataKeyOfNumber(lNo) & "]")
                    End With
                Case "THREAD"
                    lSDC.DebugList(lSDC.ThreadOfNumber(lNo), vPrintSDC)
            End Select
        Next
        lSDC = Nothing

        DebugList = vPrintSDC
    End Function

    'Description = "ソート機能"
    '　・データは値によるソートのみとなる
    Sub Sort(Optional ByVal vMode As String = "", Optional ByVal vType As String = "Value", Optional ByVal vCompareType As String = "String")
        Dim lLow As Long
        Dim lHigh As Long
        ' vMode "DEC" sorts descending and anything else ascending. vType picks values, type tags
        ' or keys. vCompareType "Integer" compares through CLng, so every compared item must
        ' convert, while "String" compares the raw items.
        If mDataValue.Count < 2 Then Exit Sub

        lLow = 1
        lHigh = mDataValue.Count

        sortQuickSub(lLow, lHigh, vMode, vType, vCompareType)
    End Sub

    'Description = "ソート機能(サブルーチン繰り返し)"
    Sub SortEx(ByVal vMode As String, ByVal vKey As String, Optional ByVal vCompareType As String = "String")
        ' Sorts child threads by the DATA entry vKey inside each child; for example SortEx("DEC",
        ' "age", "Integer") orders children by descending age. Entries are read through
        ' ThreadOfNumber, so all of them must be threads.
        Dim lLow As Long
        Dim lHigh As Long
        If mDataValue.Count < 2 Then Exit Sub

        lLow = 1
        lHigh = mDataValue.Count

        If vCompareType = "" Then
            vCompareType = "String"
        End If
        sortQuickSub(lLow, lHigh, vMode, "Value", vCompareType, vKey)

    End Sub

    ''' <summary>
    ''' Same scan as DataNo but returns -1 instead of 0 when the key is absent, which SwapData tests
    ''' for.
    ''' </summary>
    Function GetNumberOfKey(ByVal vKey As String) As Integer
        Dim lNo As Integer
        Dim lKey As String
        lNo = 1
        For Each lKey In mDataKey
            If lKey = vKey Then
                GetNumberOfKey = lNo
                Exit Function
            End If
            lNo = lNo + 1
        Next
        GetNumberOfKey = -1
    End Function

    'Description = "全てのスレッドを取得可能"
    Function GetThreads() As StructuredDataClass
        ' Cursors across the tree are reset first because GetThreadsVisit walks with NextData, and
        ' afterwards they are left at the end. The delegate is bound to this instance, so visits
        ' at every level add into this instance's mThreads.
        Dim lDelegateVisit As New StructuredDataClass.DelegateVisit(AddressOf GetThreadsVisit)

        mThreads = New StructuredDataClass
        Me.AllTopData(Me)
        Me.Accept(lDelegateVisit)

        GetThreads = mThreads
    End Function

    Sub GetThreadsVisit(ByRef vObj As StructuredDataClass)
        Dim lDelegateVisit As New StructuredDataClass.DelegateVisit(AddressOf GetThreadsVisit)

        ' Depth-first preorder: each THREAD is added as a REF keyed by its ObjectKey before its
        ' own children are visited. AddReference replaces an existing key in place, so threads
        ' sharing an ObjectKey become one entry holding the one visited last.
        Do Until vObj.EndOfData

            If vObj.CurrentDataType = "DATA" Then
            ElseIf vObj.CurrentDataType = "REF" Then
            Else
                With vObj.CurrentThread
                    mThreads.AddReference(vObj.CurrentThread, .ObjectKey)
                    vObj.CurrentThread.Accept(lDelegateVisit)
                End With
            End If

            vObj.NextData()

        Loop

    End Sub

    'StructuredData, Find
    'スレッド化したデータにて徹底的に検索を行っていく
    '　本メソッドはSearchよりもスピードを重視していません。
    '　１）特定の文字列を保持しているオブジェクトを返す実装とすること
    '　２）databaseのキーカラム"key"を用いて指定すること
    'Description = "特定キーの値で検索する"
    Function SearchEx(ByVal vSearchString As String, ByVal vTargetKey As String) As StructuredDataClass
        Dim lKey As String
        With Me
            For Each lKey In .RefDataKey
                ' Checks only direct children and reads each through Thread, so every entry must
                ' be a thread. Returns the first child whose DATA entry vTargetKey equals the
                ' search string, or Nothing when none matches.
                If .Thread(lKey).DataValue(vTargetKey) = vSearchString Then
                    SearchEx = .Thread(lKey)
                    Exit Function
                End If
            Next
        End With
    End Function
#End Region

#Region "管理用メソッド"
    Private Sub AddCollection(ByVal vCollection As Collection, ByVal vValue As Object, ByRef vName As String, Optional ByRef vBefore As String = "", Optional ByRef vAfter As String = "")

        ' vBefore and vAfter are strings, which Collection treats as keys rather than positions.
        ' An existing key is replaced at its current position and before and after are not used.
        If vCollection.Contains(vName) = False Then

            If vBefore <> "" Then
                vCollection.Add(vValue, vName, vBefore)
            ElseIf vAfter <> "" Then
                vCollection.Add(vValue, vName, , vAfter)
            Else
                vCollection.Add(vValue, vName)
            End If

        Else
            ' The position comes from Me(vName), the key collection's index, so the three
            ' collections must be aligned; it is read before removal, which matters on the last
            ' call because that call removes from mDataKey itself.
            Dim lDeleteLast As Boolean
            Dim lIndex As Integer

            'VBのbug回避
            If vCollection.Count = Me(vName) Then
                lIndex = Me(vName) - 1
                lDeleteLast = True
            Else
                lIndex = Me(vName)
                lDeleteLast = False
            End If
            ' After removal, the last entry's old position is past the end, so it is re-added
            ' after the new last item. Example with a, b, c: replacing b adds before position 2;
            ' replacing c adds after position 2; a single entry (lIndex 0) is simply re-added.
            vCollection.Remove(vName)
            If lIndex = 0 Then
                vCollection.Add(vValue, vName)
            Else
                If lDeleteLast = True Then
                    vCollection.Add(vValue, vName, , lIndex)
                Else
                    vCollection.Add(vValue, vName, lIndex)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears both flags without checking the count; the public flag getters still report True on
    ''' an empty node.
    ''' </summary>
    Private Sub MoveTop()
        mCurrentNo = 1

        mStartOfData = False

        mEndOfData = False
    End Sub

    Private Sub MoveBottom()
        mCurrentNo = mDataValue.Count

        mStartOfData = False

        mEndOfData = False
    End Sub

    'Description = "ソート機能用のプライベートメソッドのため変更してはいけない。"
    Private Sub sortQuickSub(ByVal p As Long, ByVal q As Long, ByVal vMode As String, ByVal vType As String, Optional ByVal vCompareType As String = "", Optional ByVal vKey As String = "")
        Dim i As Long
        Dim j As Long
        Dim K As Long

        ' Two-element ranges are ordered directly: Compare(q, p) < 0 means item q sorts before
        ' item p, so the two are swapped.
        If q - p = 1 Then
            If vKey = "" Then
                If Compare(q, p, vMode, vType, vCompareType) < 0 Then Swap(q, p)
            Else
                If CompareThreadValue(q, p, vMode, vKey, vCompareType) < 0 Then Swap(q, p)
            End If
            Exit Sub
        End If

        ' Partition around the item at position K = p. i advances while its item sorts before the
        ' pivot, and j retreats while the pivot sorts before its item. The pair is then swapped
        ' and both move inward, and the ranges left of i and right of j are sorted recursively.
        i = p : j = q : K = p
        Do
            If vKey = "" Then
                Do While Compare(i, K, vMode, vType, vCompareType) < 0 : i = i + 1 : Loop
                Do While Compare(K, j, vMode, vType, vCompareType) < 0 : j = j - 1 : Loop
            Else
                Do While CompareThreadValue(i, K, vMode, vKey, vCompareType) < 0 : i = i + 1 : Loop
                Do While CompareThreadValue(K, j, vMode, vKey, vCompareType) < 0 : j = j - 1 : Loop
            End If
            If i >= j Then Exit Do
            Swap(j, i)
            i = i + 1 : j = j - 1
        Loop
        If p < i - 1 Then
            If vKey = "" Then
                sortQuickSub(p, i - 1, vMode, vType, vCompareType)
            Else
                sortQuickSub(p, i - 1, vMode, vType, vCompareType, vKey)
            End If
        End If
        If j + 1 < q Then
            If vKey = "" Then
                sortQuickSub(j + 1, q, vMode, vType, vCompareType)
            Else
                sortQuickSub(j + 1, q, vMode, vType, vCompareType, vKey)
            End If
        End If
    End Sub


    'Description = "ソート用の比較関数のため変更してはいけない。"
    Private Function Compare(ByVal vValue1 As Long, ByVal vValue2 As Long, ByVal vMode As String, ByVal vType As String, Optional ByVal vCompareType As String = "") As Integer
        ' Returns 1, 0 or -1 when item 1 sorts after, equal to or before item 2, and "DEC" flips
        ' the sense. Example in ascending order: "10" against "9" gives 1 in Integer mode because
        ' 10 > 9, but -1 in String mode because "10" < "9" as text. A vCompareType other than
        ' String or Integer returns 0.
        Select Case vType
            Case "Value"
                If vCompareType = "String" Then
                    If vMode = "DEC" Then
                        If mDataValue(vValue1) < mDataValue(vValue2) Then Compare = 1 : Exit Function
                        If mDataValue(vValue1) = mDataValue(vValue2) Then Compare = 0 : Exit Function
                        Compare = -1
                    Else
                        If mDataValue(vValue1) > mDataValue(vValue2) Then Compare = 1 : Exit Function
                        If mDataValue(vValue1) = mDataValue(vValue2) Then Compare = 0 : Exit Function
                        Compare = -1
                    End If
                ElseIf vCompareType = "Integer" Then
                    If vMode = "DEC" Then
                        If CLng(mDataValue(vValue1)) < CLng(mDataValue(vValue2)) Then Compare = 1 : Exit Function
                        If CLng(mDataValue(vValue1)) = CLng(mDataValue(vValue2)) Then Compare = 0 : Exit Function
                        Compare = -1
                    Else
                        If CLng(mDataValue(vValue1)) > CLng(mDataValue(vValue2)) Then Compare = 1 : Exit Function
                        If CLng(mDataValue(vValue1)) = CLng(mDataValue(vValue2)) Then Compare = 0 : Exit Function
                        Compare = -1
                    End If
                End If
            Case "Type"
                If vMode = "DEC" Then
                    If mDataType(vValue1) < mDataType(vValue2) Then Compare = 1 : Exit Function
                    If mDataType(vValue1) = mDataType(vValue2) Then Compare = 0 : Exit Function
                    Compare = -1
                Else
                    If mDataType(vValue1) > mDataType(vValue2) Then Compare = 1 : Exit Function
                    If mDataType(vValue1) = mDataType(vValue2) Then Compare = 0 : Exit Function
                    Compare = -1
                End If
            Case "Key"
                If vCompareType = "String" Then
                    If vMode = "DEC" Then
                        If mDataKey(vValue1) < mDataKey(vValue2) Then Compare = 1 : Exit Function
                        If mDataKey(vValue1) = mDataKey(vValue2) Then Compare = 0 : Exit Function
                        Compare = -1
                    Else
                        If mDataKey(vValue1) > mDataKey(vValue2) Then Compare = 1 : Exit Function
                        If mDataKey(vValue1) = mDataKey(vValue2) Then Compare = 0 : Exit Function
                        Compare = -1
                    End If
                ElseIf vCompareType = "Integer" Then
                    If vMode = "DEC" Then
                        If CLng(mDataKey(vValue1)) < CLng(mDataKey(vValue2)) Then Compare = 1 : Exit Function
                        If CLng(mDataKey(vValue1)) = CLng(mDataKey(vValue2)) Then Compare = 0 : Exit Function
                        Compare = -1
                    Else
                        If CLng(mDataKey(vValue1)) > CLng(mDataKey(vValue2)) Then Compare = 1 : Exit Function
                        If CLng(mDataKey(vValue1)) = CLng(mDataKey(vValue2)) Then Compare = 0 : Exit Function
                        Compare = -1
                    End If
                End If
        End Select

    End Function

    'Description = "ソート用の比較関数のため変更してはいけない。"
    Private Function CompareThreadValue(ByVal vValue1 As Long, ByVal vValue2 As Long, ByVal vMode As String, ByVal vKey As String, Optional ByVal vCompareType As String = "") As Integer
        ' Same result convention as Compare, applied to DATA entry vKey inside the threads at the
        ' two positions. A child lacking the entry reads as blank, which CLng cannot convert in
        ' Integer mode.
        If vMode = "DEC" Then
            If vCompareType = "String" Then
                If ThreadOfNumber(vValue1).DataValue(vKey) < ThreadOfNumber(vValue2).DataValue(vKey) Then CompareThreadValue = 1 : Exit Function
                If ThreadOfNumber(vValue1).DataValue(vKey) = ThreadOfNumber(vValue2).DataValue(vKey) Then CompareThreadValue = 0 : Exit Function
                CompareThreadValue = -1
            ElseIf vCompareType = "Integer" Then
                If CLng(ThreadOfNumber(vValue1).DataValue(vKey)) < CLng(ThreadOfNumber(vValue2).DataValue(vKey)) Then CompareThreadValue = 1 : Exit Function
                If CLng(ThreadOfNumber(vValue1).DataValue(vKey)) = CLng(ThreadOfNumber(vValue2).DataValue(vKey)) Then CompareThreadValue = 0 : Exit Function
                CompareThreadValue = -1
            End If
        Else
            If vCompareType = "String" Then
                If ThreadOfNumber(vValue1).DataValue(vKey) > ThreadOfNumber(vValue2).DataValue(vKey) Then CompareThreadValue = 1 : Exit Function
                If ThreadOfNumber(vValue1).DataValue(vKey) = ThreadOfNumber(vValue2).DataValue(vKey) Then CompareThreadValue = 0 : Exit Function
                CompareThreadValue = -1
            ElseIf vCompareType = "Integer" Then
                If CLng(ThreadOfNumber(vValue1).DataValue(vKey)) > CLng(ThreadOfNumber(vValue2).DataValue(vKey)) Then CompareThreadValue = 1 : Exit Function
                If CLng(ThreadOfNumber(vValue1).DataValue(vKey)) = CLng(ThreadOfNumber(vValue2).DataValue(vKey)) Then CompareThreadValue = 0 : Exit Function
                CompareThreadValue = -1
            End If
        End If
    End Function

    ''' <summary>
    ''' Exchanges the entries at two positions in all three collections by removing and re-adding.
    ''' Step one moves item Y to just after item X, and vMax allows for the shift when Y precedes X.
    ''' Step two moves item X, now at vFirstMax, to after position Y - 1, or to the front when Y is
    ''' 1. Example A, B, C with X = 1, Y = 3: A, C, B, then C, B, A.
    ''' </summary>
    Private Sub Swap(ByRef vX As Integer, ByRef vY As Integer)
        Dim vMax As Integer
        Dim vDataKey As String
        Dim vDataValue As String
        Dim vDataRef As Object
        Dim vDataType As String
        vDataValue = ""
        vDataRef = Nothing
        If vY < vX Then
            vMax = vX - 1
        Else
            vMax = vX
        End If
        Dim vFirstMax As Integer = vMax

        ' REF and THREAD payloads are both held in vDataRef; only DATA goes through the String
        ' variable.
        If CStr(mDataType(vY)) = "DATA" Then
            vDataValue = mDataValue(vY)
        Else
            vDataRef = mDataValue(vY)
        End If
        mDataValue.Remove(vY)
        vDataType = mDataType(vY)
        mDataType.Remove(vY)
        vDataKey = mDataKey(vY)
        mDataKey.Remove(vY)

        If vDataType = "DATA" Then
            mDataValue.Add(vDataValue, vDataKey, , vMax)
        Else
            mDataValue.Add(vDataRef, vDataKey, , vMax)
        End If
        mDataType.Add(vDataType, vDataKey, , vMax)
        mDataKey.Add(vDataKey, vDataKey, , vMax)

        If vY > 1 Then
            vMax = vY - 1
        Else
            vMax = 0
        End If

        If CStr(mDataType(vFirstMax)) = "DATA" Then
            vDataValue = mDataValue(vFirstMax)
        Else
            vDataRef = mDataValue(vFirstMax)
        End If
        mDataValue.Remove(vFirstMax)
        vDataType = mDataType(vFirstMax)
        mDataType.Remove(vFirstMax)
        vDataKey = mDataKey(vFirstMax)
        mDataKey.Remove(vFirstMax)

        If vMax = 0 Then
            If vDataType = "DATA" Then
                mDataValue.Add(vDataValue, vDataKey, 1)
            Else
                mDataValue.Add(vDataRef, vDataKey, 1)
            End If
            mDataType.Add(vDataType, vDataKey, 1)
            mDataKey.Add(vDataKey, vDataKey, 1)
        Else
            If vDataType = "DATA" Then
                mDataValue.Add(vDataValue, vDataKey, , vMax)
            Else
                mDataValue.Add(vDataRef, vDataKey, , vMax)
            End If
            mDataType.Add(vDataType, vDataKey, , vMax)
            mDataKey.Add(vDataKey, vDataKey, , vMax)
        End If
    End Sub

    ''' <summary>
    ''' Forward and backward traversal shift the cursor differently when the deleted entry is the
    ''' one under it. Example moving forward with cursor 3: deleting 3 or earlier gives 2, and
    ''' deleting 4 leaves 3. Moving backward with cursor 3: deleting 3 leaves 3, and deleting 2
    ''' gives 2.
    ''' </summary>
    Private Sub MovePointerOfDelete(ByVal vIndex As Integer)


        If mReverseFlag = True Then

            If mCurrentNo > vIndex Then
                mCurrentNo = mCurrentNo - 1
            End If

        Else

            If mCurrentNo >= vIndex Then
                mCurrentNo = mCurrentNo - 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Places the cursor on the inserted entry and recomputes the flags, so EndOfData turns False
    ''' after AddData, AddReference or CreateThread.
    ''' </summary>
    Private Sub MovePointerOfInsert(ByVal vIndex As Integer)
        mCurrentNo = vIndex
        StartEndCheck()
    End Sub

    ''' <summary>
    ''' Derives the flags purely from the cursor: below 1 is the start and above Count is the end.
    ''' </summary>
    Private Sub StartEndCheck()
        If mCurrentNo < 1 Then
            mStartOfData = True
        Else
            mStartOfData = False
        End If
        If mCurrentNo > mDataValue.Count Then
            mEndOfData = True
        Else
            mEndOfData = False
        End If

    End Sub

    ''' <summary>
    ''' A new node starts with empty collections, the cursor at 1 and level 1; CreateThread and
    ''' SetThread raise the level when they attach it.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        mDataValue = New Collection
        mDataType = New Collection
        mDataKey = New Collection
        MoveTop()
        mParent = Nothing
        mLevelNo = 1

    End Sub
    Public Sub New()

        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()

        mDataValue = Nothing
        mDataType = Nothing
        mDataKey = Nothing
        mParent = Nothing
        mThreads = Nothing

    End Sub

    ''' <summary>
    ''' Drops the references this node holds when the object is finalized.
    ''' </summary>
    Protected Overrides Sub finalize()
        Call Class_Terminate_Renamed()
        MyBase.finalize()
    End Sub


#End Region

End Class
End Namespace
