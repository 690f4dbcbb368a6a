''' <summary>
''' Verifies a check code against a password. The caller sets PasswordString and CheckCode, and may
''' replace the lookup table through TableString, then calls Checked. Checked builds an expected
''' code from the sum of the password's character codes and the table, and compares it with
''' CheckCode.
''' </summary>
Friend Class CryptoClass
    Dim m_strLock As String
    Dim m_strPlain As String
    Dim m_strPassword As String
    Dim m_strCheckCode As String
    Dim m_nCodeNumber As Integer = 5
    Dim m_nSeed As Integer
    Dim m_strLockCode As String
    ''' <summary>
    ''' Lookup table for generated code characters; its length is the modulus in Checked.
    ''' </summary>
    Dim m_tblString As String = "EFRSBCDLMNOPQGAIJKUVHXYZTW"

    Public WriteOnly Property TableString() As String
        Set(ByVal Value As String)
            m_tblString = Value
        End Set
    End Property


    Public Property CheckCode() As String
        Get
            CheckCode = m_strCheckCode
        End Get
        Set(ByVal Value As String)
            m_strCheckCode = Value
        End Set
    End Property
    Public Property CodeNumber() As Integer
        Get
            CodeNumber = m_nCodeNumber
        End Get
        Set(ByVal Value As Integer)
            m_nCodeNumber = Value
        End Set
    End Property
    Public Property PasswordString() As String
        Get
            PasswordString = m_strPassword
        End Get
        Set(ByVal Value As String)
            m_strPassword = Value
        End Set
    End Property
    Public Property PlainString() As String
        Get
            PlainString = m_strPlain
        End Get
        Set(ByVal Value As String)
            m_strPlain = Value
        End Set
    End Property
    Public Property Seed() As Integer
        Get
            Seed = m_nSeed
        End Get
        Set(ByVal Value As Integer)
            m_nSeed = Value
        End Set
    End Property
    Public Function Checked() As Boolean
        Dim nAsc As Integer
        Dim strPassword As String = ""
        Dim nSeed As Integer = 0
        Dim nCount As Short

        ' An unset or empty password or check code fails at once, before any code is built.
        If Len(m_strPassword) = 0 Or Len(m_strCheckCode) = 0 Then
            Checked = False
            Exit Function
        End If

        ' The seed is the sum of the password's character codes; for example, "AB" gives
        ' 65+66=131.
        For nCount = 1 To Len(m_strPassword)
            nSeed = nSeed + Asc(Mid$(m_strPassword, nCount, 1))
        Next nCount

        For nCount = 1 To Len(m_strCheckCode)
            ' Uses position (seed × index) mod table length, plus one for Mid$; seed 131 with the
            ' 26-character default gives positions 2, then 3.
            nAsc = (nSeed * nCount) Mod Len(m_tblString) + 1
            strPassword = strPassword & Mid$(m_tblString, nAsc, 1)
        Next nCount

        ' The built code has as many characters as CheckCode, so only the characters decide the
        ' match.
        If strPassword = m_strCheckCode Then
            Checked = True
        Else
            Checked = False
        End If
    End Function

End Class
