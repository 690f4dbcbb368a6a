''' <summary>
''' Builds the paths of an ini file kept under a company and application subfolder of the per-user
''' or all-users application data folder, falling back to the application's own folder. CompanyName,
''' ApplicationName and IniFileName must be set first, since every path joins them as
''' base\company\application\file. GetIniFilePathForOpen chooses the file to read, storing the
''' folder it settled on in MyAppDataPath and setting AllUsersFlag when the all-users copy exists.
''' The save path and the folder creators ignore that choice.
''' </summary>
Friend Class IniFilePathClass
    'iniファイル名
    Private mIniFileName As String
    'iniファイルパス(保存時)
    Private mIniFilePathForSave As String

    Private mCompanyName As String
    Private mApplicationName As String
    'アプリケーションのAppData\会社名\アプリケーション名\ファイル名にて格納している場合mAllUsersFlag=True
    '共有フォルダ利用時についてはmAllUsersFlag=Falseとする
    '所定のパスにない場合、起動フォルダに格納している場合False
    Private mAllUsersFlag As Boolean = False

    Private mMyAppDataPath As String

    Public Property CompanyName() As String
        Get
            Return mCompanyName
        End Get
        Set(ByVal Value As String)
            mCompanyName = Value
        End Set
    End Property



    Public Property ApplicationName() As String
        Get
            Return mApplicationName
        End Get
        Set(ByVal Value As String)
            mApplicationName = Value
        End Set
    End Property

    Public Property IniFileName() As String
        Get
            Return mIniFileName
        End Get
        Set(ByVal Value As String)
            mIniFileName = Value
        End Set
    End Property
    Public ReadOnly Property IniFilePathForSave() As String
        Get
            ' Same as GetUserAppDataIniFilePath and always per-user, whatever
            ' GetIniFilePathForOpen found. For company "C", application "A" and file "x.ini" it
            ' gives <ApplicationData>\C\A\x.ini.
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                  "\" & _
                  mCompanyName & _
                  "\" & _
                  mApplicationName & _
                  "\" & _
                  mIniFileName
        End Get
    End Property

    Public ReadOnly Property MyAppDataPath() As String
        Get
            Return mMyAppDataPath
        End Get
    End Property


    Public ReadOnly Property AllUsersFlag() As String
        Get
            ' The Boolean is returned as text, "True" or "False". It becomes True only in
            ' GetIniFilePathForOpen and is never reset in this class.
            Return mAllUsersFlag
        End Get
    End Property


    Public Function GetUserAppDataIniFilePath() As String
        Return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                "\" & _
                mCompanyName & _
                "\" & _
                mApplicationName & _
                "\" & _
                mIniFileName
    End Function
    Public Function GetAllUsersAppDataIniFilePath() As String
        Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                "\" & _
                mCompanyName & _
                "\" & _
                mApplicationName & _
                "\" & _
                mIniFileName


    End Function
    Public Sub CreateFolderUserAppData()
        Dim sPath As String
        sPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                "\" & _
                mCompanyName & _
                "\" & _
                mApplicationName
        ' CreateDirectory also creates missing parents and does nothing when the folder already
        ' exists.
        System.IO.Directory.CreateDirectory(sPath)
    End Sub
    Public Sub CreateFolderAllUsersAppData()
        Dim sPath As String
        sPath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                "\" & _
                mCompanyName & _
                "\" & _
                mApplicationName
        System.IO.Directory.CreateDirectory(sPath)

    End Sub


    '読込用のパスを取得するメソッド
    Public Function GetIniFilePathForOpen() As String

        'ローカルユーザのAppDataフォルダを取得
        mMyAppDataPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

        'Vista以降　CommonApplicationDataのフォルダを取得
        Dim sCommonApplicationDataPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

        'ローカルユーザのAppDataフォルダを取得できない場合、
        'アプリケーションフォルダにてINIを取得する
        If mMyAppDataPath = "" Then
            ' With no per-user folder, the application folder serves as both MyAppDataPath and the
            ' file's folder, without company or application subfolders, and the all-users folder
            ' is not checked.
            mMyAppDataPath = My.Application.Info.DirectoryPath

            Return My.Application.Info.DirectoryPath & _
                  "\" & _
                  mIniFileName

        End If

        ' The all-users folder becomes the base only when the ini file already exists there;
        ' otherwise the per-user folder stays the base.
        If sCommonApplicationDataPath <> "" Then
            If My.Computer.FileSystem.FileExists(sCommonApplicationDataPath & _
                                                 "\" & _
                                                  mCompanyName & _
                                                  "\" & _
                                                  mApplicationName & _
                                                  "\" & _
                                                  mIniFileName) Then


                mMyAppDataPath = sCommonApplicationDataPath
                mAllUsersFlag = True

            End If
        End If

        mMyAppDataPath = mMyAppDataPath & _
                                            "\" & _
                                            mCompanyName & _
                                            "\" & _
                                            mApplicationName

        ' The chosen folder is created even when it holds no ini file, so MyAppDataPath names an
        ' existing folder on return from this point.
        If My.Computer.FileSystem.DirectoryExists(mMyAppDataPath) = False Then
            My.Computer.FileSystem.CreateDirectory(mMyAppDataPath)
        End If

        'ユーザAppDataフォルダにiniが存在する場合、AppDataフォルダ内のiniを参照する
        If My.Computer.FileSystem.FileExists(mMyAppDataPath & _
                                             "\" & _
                                             mIniFileName) Then
            Return mMyAppDataPath & _
                  "\" & _
                  mIniFileName
        Else
            ' Only the folder chosen above is searched. When the file is missing there, the
            ' application folder path is returned without checking that it exists.
            Return My.Application.Info.DirectoryPath & _
                  "\" & _
                  mIniFileName
        End If
    End Function

End Class
