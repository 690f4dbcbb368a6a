' Enumerates files and folders, retries moves, copies and deletes for a bounded time, and builds
' unused or cleaned file and folder names. GetFilesWithEvents walks a folder with the Win32
' FindFirstFile/FindNextFile calls and raises eFindFile for each match. While that handler runs,
' the details of the reported entry are in the CreationTime, LastWriteTime, Size and Attribute
' properties. GetFiles and GetFolders instead collect one record per entry into the shared mData
' object, which each of them clears first, so an object returned earlier is emptied and refilled
' by the next call. The FindOption bit flags, set before a search, decide which details are
' gathered and whether subfolders are visited.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace BelvoRo.VB
    Public Class FileSystemClass

        'ファイルの検索用関数
        Private Declare Auto Function FindFirstFile Lib "kernel32.dll" ( _
            ByVal lpFileName As String, _
            ByRef lpFindData As WIN32_FIND_DATA) As IntPtr

        ''' <summary>
        ''' Declared Auto like FindFirstFile, so the structure's strings are marshalled in the same
        ''' character set as the CharSet.Auto on WIN32_FIND_DATA.
        ''' </summary>
        Private Declare Auto Function FindNextFile Lib "kernel32.dll" ( _
            ByVal hFindFile As IntPtr, _
            ByRef lpFindData As WIN32_FIND_DATA) As Boolean

        Private Declare Function FindClose Lib "kernel32.dll" ( _
            ByVal hFindFile As IntPtr) As Boolean

        ''' <summary>
        ''' Bound to the ANSI entry point FormatMessageA; here it only turns the error number of a
        ''' failed FindFirstFile into text for the thrown exception.
        ''' </summary>
        Private Declare Function FormatMessage Lib "Kernel32.dll" Alias "FormatMessageA" ( _
            ByVal dwFlags As FormatMessageOptions, _
            ByRef lpSource As IntPtr, _
            ByVal dwMessageId As Integer, _
            ByVal dwLanguageId As Integer, _
            ByVal lpBuffer As System.Text.StringBuilder, _
            ByVal nSize As Integer, _
            ByRef Arguments As IntPtr) As Integer

        Private Const MAX_PATH As Integer = 260 '最大パス文字数
        ''' <summary>
        ''' Compared with the handle from FindFirstFile after that handle has been converted to Long
        ''' in GetFilesWithEvents.
        ''' </summary>
        Private Const INVALID_HANDLE_VALUE As Integer = -1 '無効なファイルハンドル

        'FormatMessageのオプション
        Public Enum FormatMessageOptions As Integer
            ''' <summary>
            ''' The values are bit flags that can be combined with Or; only FromSystem is passed in
            ''' this class.
            ''' </summary>
            MaxWidthMask = 255
            AllocateBuffer = 256
            IgnoreInserts = 512
            FromString = 1024
            FromHModule = 2048
            FromSystem = 4096
            ArgumentArray = 8192
        End Enum

        'ファイル検索結果取得用構造体
        <StructLayout(LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
        Private Structure WIN32_FIND_DATA
            ''' <summary>
            ''' Sequential layout copies fields by position, so their order and sizes must match the
            ''' native find-data structure; each 64-bit time comes back as separate low and high
            ''' 32-bit halves.
            ''' </summary>
            Public sfileAttributes As Integer
            Public creationTime_lowDateTime As Integer
            Public creationTime_highDateTime As Integer
            Public lastAccessTime_lowDateTime As Integer
            Public lastAccessTime_highDateTime As Integer
            Public lastWriteTime_lowDateTime As Integer
            Public lastWriteTime_highDateTime As Integer
            Public nFileSizeHigh As Integer
            Public nFileSizeLow As Integer
            Public dwReserved0 As Integer
            Public dwReserved1 As Integer
            ''' <summary>
            ''' Inline fixed buffer of MAX_PATH characters; names read from it are still passed
            ''' through TrimNull before use.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> _
            Public fileName As String
            ''' <summary>
            ''' Inline buffer of 14 characters for the short 8.3 form of the name.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> _
            Public alternateFileName As String
        End Structure

        'ファイル検索時プロパティ設定
        Enum eFindOption As Long
            ''' <summary>
            ''' Bit flags combined with Or and tested with And, so each power of two is independent;
            ''' no member uses the values 8 or 128.
            ''' </summary>
            None = 0
            SearchSubFolder = 1
            Folder = 2
            FileSize = 4
            FolderSize = 16
            Attribute = 32
            CreationTime = 64
            LastWriteTime = 256
            id_assign_alias_word = 512
            id_assign_macro = 1024
        End Enum

        ''' <summary>
        ''' Carries the bare entry name and the folder it was found in, not a full path; a handler
        ''' can set CancelGetFilesWithEvents to stop the walk.
        ''' </summary>
        Public Event eFindFile(ByVal vFileName As String, ByVal vFolderName As String)

        ''' <summary>
        ''' Created once in the constructor and returned by both GetFiles and GetFolders, so callers
        ''' of either share the same instance.
        ''' </summary>
        Private mData As DataClass

        ''' <summary>
        ''' These hold the details of the entry being reported by GetFilesWithEvents and are filled
        ''' only when the matching FindOption flag is set.
        ''' </summary>
        Private mLastWriteTime As Date
        Private mCreationTime As Date
        Private mSize As Long
        ''' <summary>
        ''' Stream opened by LockFile and closed by UnLockFile; the lock lasts as long as this
        ''' stream stays open.
        ''' </summary>
        Private mFs As FileStream
        ''' <summary>
        ''' Kept as Long though the FindOption property exposes it as eFindOption; every flag test
        ''' masks this value with And.
        ''' </summary>
        Private mFindOption As Long
        Private mAttribute As eAttribute
        ''' <summary>
        ''' Read after every eFindFile event and after every recursive call, so a cancel set deep in
        ''' the tree unwinds all levels; the class never sets it back to False, so the caller has to
        ''' clear it before searching again.
        ''' </summary>
        Private mCancelGetFilesWithEvents As Boolean = False
        ''' <summary>
        ''' When True, GetFilesWithEvents skips every file and can report only folders, which it
        ''' does only when the Folder flag is also set.
        ''' </summary>
        Private mWithOutFile As Boolean = False

        Public Property WithOutFile() As Boolean
            Get
                Return mWithOutFile
            End Get
            Set(ByVal value As Boolean)
                mWithOutFile = value
            End Set
        End Property

        'ファイルの属性
        Enum eAttribute As Long
            ''' <summary>
            ''' Each value mirrors System.IO.FileAttributes, so the bits compare directly; the
            ''' leading underscore is needed because ReadOnly is a keyword.
            ''' </summary>
            _ReadOnly = IO.FileAttributes.ReadOnly
            Hidden = IO.FileAttributes.Hidden
            System = IO.FileAttributes.System
            Directory = IO.FileAttributes.Directory
            Archive = IO.FileAttributes.Archive
            Normal = IO.FileAttributes.Normal
        End Enum

        ''' <summary>
        ''' Tag passed with every value added to a record, so readers of the record can tell which
        ''' property each value holds.
        ''' </summary>
        Enum eProperty As Integer
            FullPath
            FileSize
            FolderSize
            Attribute
            CreationTime
            LastWriteTime
        End Enum

        Property CreationTime() As Date
            Get
                Return mCreationTime
            End Get
            Set(ByVal value As Date)
                mCreationTime = value
            End Set
        End Property

        Property LastWriteTime() As Date
            Get
                Return mLastWriteTime
            End Get
            Set(ByVal value As Date)
                mLastWriteTime = value
            End Set
        End Property

        Property Size() As Long
            Get
                Return mSize
            End Get
            Set(ByVal value As Long)
                mSize = value
            End Set
        End Property

        ''' <summary>
        ''' Raw Win32 attribute bits of the current entry; ClearProperty does not reset it, so
        ''' without the Attribute flag it keeps whatever was last stored.
        ''' </summary>
        Property Attribute() As Long
            Get
                Return mAttribute
            End Get
            Set(ByVal value As Long)
                mAttribute = value
            End Set
        End Property

        Property FindOption() As eFindOption
            Get
                Return mFindOption
            End Get
            Set(ByVal value As eFindOption)
                mFindOption = value
            End Set
        End Property

        ReadOnly Property Data() As DataClass
            Get
                Return mData
            End Get
        End Property

        ''' <summary>
        ''' Meant to be set by an eFindFile handler; GetFilesWithEvents returns as soon as it sees
        ''' True.
        ''' </summary>
        Property CancelGetFilesWithEvents() As Boolean
            Get
                Return mCancelGetFilesWithEvents
            End Get
            Set(ByVal value As Boolean)
                mCancelGetFilesWithEvents = value
            End Set
        End Property

        'コンストラクタ
        Sub New()
            ' The result store exists from construction, so Data, GetFiles and GetFolders never
            ' see Nothing.
            mData = New DataClass
        End Sub

        '指定されたフォルダにある指定された名前のファイルとフォルダを取得する
        Public Sub GetFilesWithEvents(ByVal vFolder As String, ByVal vFile As String)
            ' Every entry is asked for with the pattern "*", and files are matched here against
            ' vFile, a semicolon-separated list of Like patterns such as "*.PDF;*.TIF". Folders
            ' bypass the pattern, and recursion goes depth-first, so a folder is reported before
            ' its contents.
            Dim fileName As String
            Dim vData As WIN32_FIND_DATA
            ' The handle returned as IntPtr is widened to Long here so it can be compared with
            ' INVALID_HANDLE_VALUE.
            Dim fileHandle As Long

            'フォルダ取得用
            Dim sFolderName As String

            '再帰用
            Dim di As DirectoryInfo

            Dim pid As String

            'Returnメッセージ用
            Dim Status As Integer
            Dim sErrLast As System.Text.StringBuilder

            '最初のファイル・フォルダを探す
            fileHandle = CLng(FindFirstFile(IO.Path.Combine(vFolder, "*"), vData))

            ' Once a handle exists it is closed in Finally, which also runs on the early Exit Sub
            ' paths taken after a cancel.
            If fileHandle <> INVALID_HANDLE_VALUE Then
                Try
                    Do
                        ' Resets the dates to 1900/01/01 and the size to 0, so details that were
                        ' not asked for do not carry over from the previous entry.
                        Call ClearProperty()

                        ' Recorded for folders and files alike, before the two kinds of entry are
                        ' told apart.
                        If (mFindOption And eFindOption.Attribute) = eFindOption.Attribute Then
                            mAttribute = CLng(vData.sfileAttributes)
                        End If

                        ' A set Directory bit marks a folder; any entry without it is handled as a
                        ' file.
                        If (vData.sfileAttributes And IO.FileAttributes.Directory) = IO.FileAttributes.Directory Then 'File属性ならFILE_ATTRIBUTE_DIRECTORYが返る
                            'フォルダについて
                            If vData.fileName = "." = False And vData.fileName = ".." = False Then
                                ' The "." and ".." entries are skipped above, because recursing
                                ' into them would search the same folder or its parent again.
                                sFolderName = TrimNull(vData.fileName)
                                Call SetOptionOfDate(vFolder, sFolderName)

                                ' Walks the whole subtree through GetDirectorySize, so this flag
                                ' costs time in proportion to the number of entries below the
                                ' folder.
                                If (mFindOption And eFindOption.FolderSize) = eFindOption.FolderSize Then
                                    di = New DirectoryInfo(IO.Path.Combine(vFolder, sFolderName))
                                    mSize = GetDirectorySize(di)
                                End If

                                ' Reporting folders and recursing are controlled by separate
                                ' flags, so subfolders can be searched without ever raising the
                                ' event for a folder.
                                If (mFindOption And eFindOption.Folder) = eFindOption.Folder Then
                                    RaiseEvent eFindFile(sFolderName, vFolder)
                                    If mCancelGetFilesWithEvents = True Then
                                        Exit Sub
                                    End If
                                End If

                                'さらに下位のフォルダ、ファイルを取得するようになっていれば、フォルダを再起的に開く
                                If (mFindOption And eFindOption.SearchSubFolder) = eFindOption.SearchSubFolder Then
                                    ' Control returns here only after the entire subfolder has
                                    ' been walked, and the cancel check that follows passes a stop
                                    ' from any depth up through every level.
                                    GetFilesWithEvents(IO.Path.Combine(vFolder, vData.fileName), vFile)
                                    If mCancelGetFilesWithEvents = True Then
                                        Exit Sub
                                    End If
                                End If

                            End If
                        Else
                            'ファイル
                            If WithOutFile = False Then
                                'FindNextFileは大文字・小文字を区別しないので、チェックは別で行う
                                fileName = TrimNull(vData.fileName)

                                'fileNameが指定された形式に一致するかを調べる
                                For Each pid In vFile.Split(";"c)
                                    ' Both sides are upper-cased so the match ignores case: for
                                    ' example, "scan.pdf" becomes "SCAN.PDF", which is Like
                                    ' "*.PDF".
                                    If fileName.ToUpper Like pid.ToUpper Then
                                        'Dateプロパティ
                                        Call SetOptionOfDate(vFolder, fileName)

                                        'FileSize
                                        If (mFindOption And eFindOption.FileSize) = eFindOption.FileSize Then
                                            ' File size is read only for a file that matched,
                                            ' which leaves Size at 0 when the FileSize flag is
                                            ' off.
                                            Dim fi As FileInfo = New FileInfo(IO.Path.Combine(vFolder, fileName))
                                            mSize = fi.Length
                                        End If

                                        RaiseEvent eFindFile(fileName, vFolder)
                                        If mCancelGetFilesWithEvents = True Then
                                            Exit Sub
                                        End If
                                        ' Leaving the loop after the first pattern that matches
                                        ' means a file matching several patterns is reported only
                                        ' once.
                                        Exit For
                                    End If
                                Next
                            End If

                        End If
                        '次のファイルを探す
                    Loop While FindNextFile(fileHandle, vData)

                Catch ex As Exception
                    ' Callers receive a plain Exception carrying only the message of the original
                    ' error.
                    Throw New Exception(ex.Message)
                Finally
                    FindClose(fileHandle)
                End Try
            Else
                sErrLast = New System.Text.StringBuilder(255)

                ' The error from the failed FindFirstFile call; a value of 0 skips formatting and
                ' leaves the message text empty.
                Status = Marshal.GetLastWin32Error
                ' The Integer is read as a Boolean, so any nonzero code counts as true.
                If Status Then
                    FormatMessage(FormatMessageOptions.FromSystem, _
                                  IntPtr.Zero, _
                                  Status, _
                                  0, _
                                  sErrLast, _
                                  sErrLast.Capacity, _
                                  IntPtr.Zero)
                End If

                ' The message ends with the searched pattern path, so the folder that failed can
                ' be seen in the error.
                Throw New Exception("ファイル検索でエラーが発生しました。" & _
                    sErrLast.ToString & _
                    "Path=""" & _
                    IO.Path.Combine(vFolder, "*") & """" _
                )
            End If

        End Sub

        ''' <summary>
        ''' Reads each date from the disk only when its flag is set; otherwise the value set by
        ''' ClearProperty remains.
        ''' </summary>
        Private Sub SetOptionOfDate(ByRef vFolderName As String, ByRef vFileName As String)
            If (mFindOption And eFindOption.CreationTime) = eFindOption.CreationTime Then
                mCreationTime = File.GetCreationTime(IO.Path.Combine(vFolderName, vFileName))
            End If

            If (mFindOption And eFindOption.LastWriteTime) = eFindOption.LastWriteTime Then
                mLastWriteTime = File.GetLastWriteTime(IO.Path.Combine(vFolderName, vFileName))
            End If
        End Sub

        ''' <summary>
        ''' Same flag tests as SetOptionOfDate, but each date is appended to the record as text in
        ''' the form yyyy/MM/dd HH:mm:ss, with a 24-hour clock.
        ''' </summary>
        Private Sub SetOptionOfDateToThread(ByRef vThread As DataClass, ByRef vFullPath As String)
            If (mFindOption And eFindOption.CreationTime) = eFindOption.CreationTime Then
                vThread.AddData(Format(File.GetCreationTime(vFullPath), "yyyy/MM/dd HH:mm:ss"), eProperty.CreationTime)
            End If

            If (mFindOption And eFindOption.LastWriteTime) = eFindOption.LastWriteTime Then
                vThread.AddData(Format(File.GetLastWriteTime(vFullPath), "yyyy/MM/dd HH:mm:ss"), eProperty.LastWriteTime)
            End If
        End Sub

        ''' <summary>
        ''' 1900/01/01 stands for a date that was not collected for the current entry.
        ''' </summary>
        Private Sub ClearProperty()
            mCreationTime = CDate("1900/01/01")
            mLastWriteTime = CDate("1900/01/01")
            mSize = 0
        End Sub

        'ワイルドカードで指定されたフォルダにある指定された名前のファイルを取得する（再帰あり）
        Public Function GetFiles(ByRef vFolder As String, ByRef vFile As String) As DataClass
            ' Unlike GetFilesWithEvents, matching is left to Directory.GetFiles and its wildcard
            ' rules, and one full search runs for each pattern in vFile.
            Dim pid As String
            Dim fName As String
            Dim ff As SearchOption
            Dim vThread As DataClass
            Dim fi As IO.FileInfo

            mData.Clear()

            If (mFindOption And eFindOption.SearchSubFolder) = eFindOption.SearchSubFolder Then
                ff = SearchOption.AllDirectories
            Else
                ff = SearchOption.TopDirectoryOnly
            End If

            ' The patterns run independently, so a file matching two patterns, as with "*.pdf;a*",
            ' is recorded twice.
            For Each pid In vFile.Split(";"c)
                For Each fName In Directory.GetFiles(vFolder, pid, ff)
                    'データの格納
                    vThread = mData.CreateThread
                    ' Each record starts with the full path, followed by any requested dates, then
                    ' the size, then the attributes.
                    vThread.AddData(fName, eProperty.FullPath)

                    Call SetOptionOfDateToThread(vThread, fName)

                    If (mFindOption And eFindOption.FileSize) = eFindOption.FileSize Then
                        fi = New IO.FileInfo(fName)
                        vThread.AddData(fi.Length, eProperty.FileSize)
                    End If

                    If (mFindOption And eFindOption.Attribute) = eFindOption.Attribute Then
                        fi = New IO.FileInfo(fName)
                        ' Attributes are stored as text through CStr, while the size above is
                        ' added as a number.
                        vThread.AddData(CStr(fi.Attributes), eProperty.Attribute)
                    End If

                    vThread = Nothing
                Next fName
            Next pid

            GetFiles = mData
        End Function

        'ワイルドカードで指定されたフォルダにある指定された名前のフォルダを取得する（再帰あり）
        Public Function GetFolders(ByVal vFolder As String, Optional ByVal vFolderName As String = "*", Optional ByVal vSort As Boolean = False) As DataClass
            ' Despite the name, this holds a SearchOption that records whether subfolders are
            ' wanted.
            Dim di As IO.SearchOption
            Dim dirs As System.Collections.ArrayList
            Dim dirs2 As System.Collections.ArrayList
            Dim sFolder1 As String
            Dim sFolder2 As String

            Dim CI As System.Globalization.CultureInfo
            Dim SC As System.StringComparer

            Dim fd As String
            Dim fd2 As String

            mData.Clear()

            ' vFolderName filters only the folders directly under vFolder; their descendants are
            ' always listed with "*".
            If (mFindOption And eFindOption.SearchSubFolder) = eFindOption.SearchSubFolder Then
                di = SearchOption.AllDirectories
            Else
                di = SearchOption.TopDirectoryOnly
            End If

            If vSort = True Then
                CI = New System.Globalization.CultureInfo("ja-JP")
                'StringComparerを作成する
                '大文字と小文字を無視する場合はtrue
                SC = System.StringComparer.Create(CI, True)

                'ソートし直す
                dirs = New System.Collections.ArrayList( _
                    Directory.GetDirectories(vFolder, vFolderName))
                ' Sorts with a case-insensitive comparer for the ja-JP culture, so the order is
                ' that culture's order rather than ordinal.
                dirs.Sort(SC)

                For Each sFolder1 In dirs
                    'フォルダについて
                    Call GetFoldersSub(sFolder1)

                    ' All descendants of one top-level folder are fetched as one flat list and
                    ' sorted as a whole, so each top-level folder is followed by its entire
                    ' subtree in full-path order before the next top-level folder.
                    If di = SearchOption.AllDirectories Then
                        dirs2 = New System.Collections.ArrayList( _
                        Directory.GetDirectories(sFolder1, "*", di))
                        dirs2.Sort(SC)

                        For Each sFolder2 In dirs2
                            Call GetFoldersSub(sFolder2)
                        Next

                    End If
                Next
            Else
                ' Same walk as the sorted branch, but folders keep the order in which
                ' Directory.GetDirectories returns them.
                For Each fd In Directory.GetDirectories(vFolder, vFolderName)
                    'フォルダについて
                    Call GetFoldersSub(fd)

                    If di = SearchOption.AllDirectories Then
                        For Each fd2 In Directory.GetDirectories(fd, "*", di)
                            Call GetFoldersSub(fd2)
                        Next
                    End If

                Next
            End If

            GetFolders = mData
        End Function

        Private Sub GetFoldersSub(ByVal vPath As String)
            Dim vThread As DataClass

            ' Adds one record per folder to mData, beginning with its full path, followed by any
            ' dates chosen through the flags.
            vThread = mData.CreateThread
            With vThread
                .AddData(vPath, eProperty.FullPath)
                SetOptionOfDateToThread(vThread, vPath)

                If (mFindOption And eFindOption.FolderSize) = eFindOption.FolderSize Then
                    Dim di As DirectoryInfo = New DirectoryInfo(vPath)
                    ' The folder size is stored as text, summed recursively by GetDirectorySize.
                    .AddData(CStr(GetDirectorySize(di)), eProperty.FolderSize)
                End If

                If (mFindOption And eFindOption.Attribute) = eFindOption.Attribute Then
                    Dim fi As FileInfo = New FileInfo(vPath)
                    .AddData(CStr(fi.Attributes), eProperty.Attribute)
                End If
            End With
        End Sub

        'フォルダのサイズを調べる関数DirectorySize
        Private Function GetDirectorySize(ByVal vDirInfo As DirectoryInfo) As Long
            ' Sums the lengths of the files in a folder and adds the total of each subfolder; for
            ' example, files of 100 and 200 bytes plus a subfolder holding 50 bytes give 350.
            Dim aFileInfo As FileInfo
            Dim aDirectory As DirectoryInfo
            Dim vTotalSize As Long = 0

            'フォルダ内にあるファイルのサイズの合計
            For Each aFileInfo In vDirInfo.GetFiles()
                vTotalSize += aFileInfo.Length
            Next aFileInfo

            For Each aDirectory In vDirInfo.GetDirectories()
                ' Recursion goes as deep as the folder tree, and any folder that cannot be listed
                ' stops the whole sum with an exception.
                vTotalSize = vTotalSize + GetDirectorySize(aDirectory)
            Next aDirectory

            Return vTotalSize
        End Function

        'ファイルを移動する
        Public Shared Sub MoveFile(ByVal vSource As String, ByVal vDestination As String, Optional ByVal vSecond As Double = 5)
            ' Retries after each failure with a 100 ms pause until vSecond * 10 failures have been
            ' counted; the default of 5 allows 50 failures, about 5 seconds of waiting.
            Dim i As Integer
            Dim sMsg As String
            Dim sDir As String
            Dim bRet As Boolean = False

            sMsg = ""

            'フォルダが存在しないときは作成する
            sDir = System.IO.Path.GetDirectoryName(vDestination)

            Do
                Try
                    ' The destination folder is created inside the retry loop, so a failure to
                    ' create it is retried like a failed move.
                    If System.IO.Directory.Exists(sDir) = False Then
                        System.IO.Directory.CreateDirectory(sDir)
                    End If

                    ' File.Move will not overwrite, so an existing destination fails on every try
                    ' until the time runs out.
                    System.IO.File.Move(vSource, vDestination)
                    bRet = True

                Catch ex As Exception
                    ' Only failures are counted, so the limit is a count of attempts, and time
                    ' spent inside the failing calls comes on top of the pauses.
                    i += 1
                    Threading.Thread.Sleep(100)
                    sMsg = ex.Message
                End Try
            Loop Until bRet Or i >= vSecond * 10

            ' Only the last exception message survives; it is raised through Err.Raise together
            ' with both paths.
            If bRet = False Then
                Err.Raise(6800, , "MoveFile( " & sMsg & " )  SourceFileName = """ & vSource & """ DestinationFileName = """ & vDestination & """")
            End If

        End Sub

        'ファイルを複写する
        Public Shared Sub CopyFile(ByVal vSource As String, ByVal vDestination As String, Optional ByVal vSecond As Double = 5)
            ' Same retry scheme as MoveFile: the destination folder is created when missing, and
            ' the last error is raised once vSecond * 10 failures have been counted.
            Dim i As Integer
            Dim sMsg As String
            Dim sDir As String
            Dim bRet As Boolean = False

            sMsg = ""

            'フォルダが存在しないときは作成する
            sDir = System.IO.Path.GetDirectoryName(vDestination)

            Do
                Try
                    If System.IO.Directory.Exists(sDir) = False Then
                        System.IO.Directory.CreateDirectory(sDir)
                    End If

                    ' Called without the overwrite argument, so an existing destination file
                    ' counts as a failure.
                    System.IO.File.Copy(vSource, vDestination)
                    bRet = True

                Catch ex As Exception
                    i += 1
                    Threading.Thread.Sleep(100)
                    sMsg = ex.Message
                End Try
            Loop Until bRet Or i >= vSecond * 10

            If bRet = False Then
                Err.Raise(6800, , "CopyFile( " & sMsg & " )  SourceFileName = """ & vSource & """ DestinationFileName = """ & vDestination & """")
            End If
        End Sub

        '指定された名前のファイルを削除する
        Public Shared Sub DeleteFile(ByVal vTarget As String, Optional ByVal vSecond As Double = 5)
            ' Retries deletion on the same schedule as MoveFile; the raised message holds only the
            ' last error text, without the path.
            Dim i As Integer
            Dim bRet As Boolean = False
            Dim sMsg As String

            sMsg = ""
            Do
                Try
                    ' File.Delete does not raise for a file that does not exist, so that case
                    ' succeeds on the first try.
                    System.IO.File.Delete(vTarget)
                    bRet = True

                Catch ex As Exception
                    i += 1
                    Threading.Thread.Sleep(100)
                    sMsg = ex.Message
                End Try
            Loop Until bRet Or i >= vSecond * 10

            If bRet = False Then
                Err.Raise(6800, , "DeleteFile( " & sMsg & " )")
            End If
        End Sub

        '指定された名前のフォルダを削除する
        Public Shared Sub DeleteFolder(ByVal vTarget As String, Optional ByVal vSecond As Double = 5)
            ' Directory.Delete is called without the recursive option, so a folder that is not
            ' empty fails on every try unless it is emptied during the retries.
            Dim i As Integer
            Dim bRet As Boolean = False
            Dim sMsg As String

            sMsg = ""
            Do
                Try
                    ' Any failure here is retried until vSecond * 10 failures have been counted.
                    System.IO.Directory.Delete(vTarget)
                    bRet = True

                Catch ex As Exception
                    i += 1
                    Threading.Thread.Sleep(100)
                    sMsg = ex.Message
                End Try
            Loop Until bRet Or i >= vSecond * 10

            If bRet = False Then
                Err.Raise(6800, , "DeleteFolder( " & sMsg & " )")
            End If
        End Sub

        '指定された名前のフォルダと中にあるファイルを削除する
        Public Shared Sub DeleteFolderAllContents(ByVal vTarget As String, Optional ByVal vSecond As Double = 5)
            ' Deletes the folder together with everything in it; on final failure the error text
            ' carries the label DeleteFolder.
            Dim i As Integer
            Dim bRet As Boolean = False
            Dim sMsg As String

            sMsg = ""
            Do
                Try
                    ' DeleteAllContents removes the files and subfolders along with the folder
                    ' itself in one call.
                    My.Computer.FileSystem.DeleteDirectory(vTarget, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    bRet = True

                Catch ex As Exception
                    i += 1
                    Threading.Thread.Sleep(100)
                    sMsg = ex.Message
                End Try
            Loop Until bRet Or i >= vSecond * 10

            If bRet = False Then
                Err.Raise(6800, , "DeleteFolder( " & sMsg & " )")
            End If
        End Sub

        ''' <summary>
        ''' Samples the file length vSecond * 5 times, 200 ms apart, and returns True only if every
        ''' sample equals the first; the default of 5 takes 25 samples over about 5 seconds.
        ''' </summary>
        Public Shared Function FileSizeCheck(ByRef vFileName As String, Optional ByRef vSecond As Integer = 5) As Boolean
            Dim vSize As _
                Collection

            Dim i As Integer

            vSize = New Collection

            ' When vSecond is 0 or less, no sample is taken, the comparison loop does not run, and
            ' the result is True.
            For i = 1 To vSecond * 5
                vSize.Add(FileLen(vFileName))
                Threading.Thread.Sleep(200)
            Next

            ' Collection is 1-based, so the first sample is Item(1) and serves as the reference.
            For i = 1 To vSize.Count
                If CLng(vSize.Item(1)) <> CLng(vSize.Item(i)) Then
                    Return False
                End If
            Next

            Return True
        End Function

        '特殊フォルダのパスを返す
        Public Shared Function GetSpecialFolder(ByVal vName As Environment.SpecialFolder) As String
            Return Environment.GetFolderPath(vName)
        End Function

        'ファイル名として使用不可能な文字列を削除する
        Public Shared Function DeleteCanNotUseFileName(ByRef vName As String) As String
            'フォルダ名に使用できない文字を変換
            Dim returnValue As New System.Text.StringBuilder(vName)

            ' Removes both path separators along with the other characters Windows forbids in
            ' names, then trims the ends; for example, "a:b?.txt " becomes "ab.txt".
            returnValue.Replace("\", "")
            returnValue.Replace("/", "")
            returnValue.Replace(":", "")
            returnValue.Replace("*", "")
            returnValue.Replace("?", "")
            returnValue.Replace("""", "")
            returnValue.Replace("<", "")
            returnValue.Replace(">", "")
            returnValue.Replace("|", "")
            returnValue.Replace(vbCrLf, "")
            returnValue.Replace(vbTab, "")
            returnValue.Replace(vbCr, "")
            returnValue.Replace(vbLf, "")

            Return Trim(returnValue.ToString())
        End Function

        '0.1.1追加
        'パスに使用できない文字を削除する
        Public Shared Function DeleteCanNotUseFilePath(ByRef vPath As String) As String
            'フォルダ名に使用できない文字を変換
            Dim returnValue As System.Text.StringBuilder = Nothing
            ' A second character of ":" marks a drive prefix, which is set aside so its colon
            ' survives the removal of colons from the rest of the path.
            If vPath.Length > 1 Then
                If vPath.Substring(1, 1) = ":" Then
                    returnValue = New System.Text.StringBuilder(vPath.Substring(2))
                End If
            End If
            If returnValue Is Nothing Then
                returnValue = New System.Text.StringBuilder(vPath)
            End If

            returnValue.Replace("/", "")
            returnValue.Replace(":", "")
            returnValue.Replace("*", "")
            returnValue.Replace("?", "")
            returnValue.Replace("""", "")
            returnValue.Replace("<", "")
            returnValue.Replace(">", "")
            returnValue.Replace("|", "")
            returnValue.Replace(vbCrLf, "")
            returnValue.Replace(vbTab, "")
            returnValue.Replace(vbCr, "")
            returnValue.Replace(vbLf, "")

            If vPath.Length > 1 Then
                If vPath.Substring(1, 1) = ":" Then
                    ' Puts the saved drive back in front; for example, "C:\a:b\c?.txt" becomes
                    ' "\ab\c.txt" after removal and then "C:\ab\c.txt". Backslashes are kept
                    ' throughout.
                    returnValue.Insert(0, vPath.Substring(0, 2))
                End If
            End If

            Return Trim(returnValue.ToString())
        End Function

        'ロックをかける
        Public Sub LockFile(ByVal vTarget As String)
            ' FileShare.None makes other opens of the file fail while this stream stays open, and
            ' FileMode.Open requires that the file already exist.
            mFs = New FileStream(vTarget, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Sub

        'ロックをはずす
        Public Sub UnLockFile()
            ' LockFile must have been called first, because mFs is Nothing until then.
            mFs.Close()
        End Sub

        'ファイル名の後ろに(1)などを追加する
        Public Shared Function CreateFileName(ByVal aFullPath As String) As String
            'ファイル名作成
            Dim aFolderName As String = IO.Path.GetDirectoryName(aFullPath)
            ' Splits the path so the other overload can test names inside the folder, then joins
            ' its result back onto that folder.
            Dim aFileName As String = IO.Path.GetFileName(aFullPath)

            Return IO.Path.Combine(aFolderName, CreateFileName(aFileName, aFolderName))
        End Function

        ''' <summary>
        ''' Returns aFileName unchanged if no such file exists in aPathName; otherwise it tries
        ''' name_0001.ext, name_0002.ext and so on. For example, with report.pdf and report_0001.pdf
        ''' present, the result is report_0002.pdf.
        ''' </summary>
        Public Shared Function CreateFileName(ByVal aFileName As String, ByVal aPathName As String) As String
            Dim i As Long 'カウンタ
            Dim F_Dir As String '戻り値
            Dim F_Name As String '探すファイル名
            Dim F_PrimeName As String 'ファイル名
            Dim F_Extension As String '拡張子

            'ファイル名を決定し探す
            F_Dir = aPathName
            F_Name = aFileName '探すファイル名

            'ファイル名と拡張子に分けておく
            'これはカウンタをファイル名と拡張子の間に挿入するため
            F_PrimeName = System.IO.Path.GetFileNameWithoutExtension(aFileName)
            F_Extension = System.IO.Path.GetExtension(F_Name)

            i = 1 'カウンタを初期化

            'ファイル存在する間、ループする
            'ファイル未存在となった時が求める状態なので
            '存在する間なにもしない
            Do While System.IO.File.Exists _
                    (System.IO.Path.Combine(F_Dir, F_Name))
                ' The counter is always applied to the original base name, so suffixes never
                ' stack, and the four-digit format widens once the counter passes 9999.
                F_Name = F_PrimeName & "_" & Format(i, "0000") & F_Extension
                i += 1
            Loop
            Return F_Name
        End Function

        '日付フォルダ名を求める
        Public Shared Function CreateFolderName( _
            ByRef aFolderName As String) As String
            ' Works like CreateFileName but appends _0001, _0002 and so on to the whole folder
            ' path, checking only for existing folders; it returns the name without creating the
            ' folder.
            Dim wCnt As Long
            Dim aTmp As String

            '同じ日付のフォルダがあったらカウントアップ
            wCnt = 1
            aTmp = aFolderName

            ' The first try is the name unchanged, so counting starts only once that folder
            ' exists.
            Do While IO.Directory.Exists(aTmp)
                aTmp = aFolderName & "_" & Format(wCnt, "0000")
                wCnt = wCnt + 1
            Loop

            Return aTmp
        End Function

        '文字列が「\」で終わってなかったら付ける
        Public Shared Function AddYen(ByRef vPathName As String) As String
            Dim AddYenStr As String

            ' An empty string also takes this branch and becomes "\".
            If Right(vPathName, 1) <> "\" Then
                AddYenStr = vPathName & "\"
            Else
                AddYenStr = vPathName
            End If

            AddYen = AddYenStr
        End Function

        '文字列の後ろに「\」が付く場合は削除する
        Public Shared Function DelYen(ByRef vPathName As String) As String
            Dim pStr As String
            Dim DelYenStr As String

            pStr = vPathName

            ' Strips every trailing backslash, not just one: "C:\data\\" becomes "C:\data", and
            ' "C:\" becomes "C:".
            Do While Right(pStr, 1) = "\"
                pStr = Left(pStr, Len(pStr) - 1)
            Loop

            DelYenStr = pStr
            DelYen = DelYenStr
        End Function

        'ファイルサイズ(Kbyte)を変換
        Public Shared Function ChangeKbSize(ByRef vSize As Integer) As String
            ' Uses 1000 bytes per KB with integer division, so fractions are dropped above 999
            ' bytes: 1999 gives "1KB" and 1234567 gives "1,234KB". Anything under 1000, including
            ' 0 and negative numbers, gives "1KB".
            Dim size As String
            'Byte→KB変換
            'KBで端数がある場合は１ＫＢとする
            If vSize < 1000 Then
                size = "1KB"
            Else
                ' The group separator written by "#,##0" follows the current culture.
                size = Format(vSize \ 1000, "#,##0") & "KB"
            End If

            Return size
        End Function

        'APIを使ってNULLより前ののみを取り出す
        Public Function TrimNull(ByVal sFileName As String) As String
            ' InStr is 1-based, so the number of characters before the first null is nPos - 1; for
            ' example, "abc" followed by a null gives 4, and then "abc".
            Dim nPos As Long

            '文字列の中にChr(0),vbNullCharと同じ０が入っている場合にこのようにする
            nPos = InStr(1, sFileName, Chr(0))

            '０が見つからない場合はそのまま返す
            If nPos = 0 Then
                ' With no null present, the string is returned unchanged.
                TrimNull = sFileName
                Exit Function
            End If

            'ここに来る場合は必ず０が存在するのでこの行は必ず実行される
            TrimNull = tLeft(sFileName, nPos - 1)
        End Function

        'リプレースファンクション
        Public Function tLeft(ByVal sText As String, ByVal nLen As Integer) As String
            ' Clamps the length so asking for more characters than the text holds returns the
            ' whole text instead of failing.
            If nLen > sText.Length Then
                nLen = sText.Length
            End If
            tLeft = sText.Substring(0, nLen)
        End Function
    End Class
End Namespace
