' Declares four escape operations, one each for numeric, string, LIKE-pattern and date-time
' values, each taking and returning a String.
Namespace BelvoRo.VB

    ''' <summary>
    ''' SQL関連のモジュールインターフェース
    ''' </summary>
    Public Interface SqlModuleInterface
        Function EscapeNumeric(ByVal aValue As String) As String
        Function EscapeString(ByVal aValue As String) As String
        ''' <summary>
        ''' Callers may omit the LIKE format argument.
        ''' </summary>
        Function EscapeLike(ByVal aValue As String, Optional ByVal aLikeFormat As String = "") As String
        Function EscapeDateTime(ByVal aValue As String) As String
    End Interface

End Namespace
