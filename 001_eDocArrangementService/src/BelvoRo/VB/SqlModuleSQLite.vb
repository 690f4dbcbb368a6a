Namespace BelvoRo.VB

    Public MustInherit Class SqlModuleBaseClass
        Implements SqlModuleInterface

        ''' <summary>
        ''' SQLエスケープ(数値)を行います
        ''' </summary>
        ''' <param name="aValue">エスケープする値</param>
        ''' <returns>抽出条件式</returns>
        Public MustOverride Function EscapeNumeric(ByVal aValue As String) As String Implements SqlModuleInterface.EscapeNumeric

        ''' <summary>
        ''' SQLエスケープ(文字列)を行います
        ''' </summary>
        ''' <param name="aValue">エスケープする値</param>
        ''' <returns>抽出条件式</returns>
        Public MustOverride Function EscapeString(ByVal aValue As String) As String Implements SqlModuleInterface.EscapeString

        ''' <summary>
        ''' SQLエスケープ(Like)を行います
        ''' </summary>
        ''' <param name="aValue">エスケープする値</param>
        ''' <param name="aLikeFormat">書式を入力します(nullなら失敗)</param>
        ''' <returns>抽出条件式([SQLite]の場合書式を"'%%%s%%' escape '\'"とする)</returns>
        Public MustOverride Function EscapeLike(ByVal aValue As String, Optional ByVal aLikeFormat As String = "") As String Implements SqlModuleInterface.EscapeLike

        ''' <summary>
        ''' SQLエスケープ(DB日付型)を行います
        ''' </summary>
        ''' <param name="aValue">エスケープする値</param>
        ''' <returns>抽出条件式</returns>
        Public MustOverride Function EscapeDateTime(ByVal aValue As String) As String Implements SqlModuleInterface.EscapeDateTime

    End Class

    Public Class SqlModuleSQLite
        Inherits SqlModuleBaseClass

#Region "エスケーププロシージャー"

        ''' <summary>
        ''' SQLエスケープ(数値)を行います
        ''' </summary>
        ''' <param name="aValue">エスケープする値</param>
        ''' <returns>抽出条件式</returns>
        Public Overrides Function EscapeNumeric(ByVal aValue As String) As String
            If Not IsNumeric(aValue) Then
                Return "null"
            Else
                ' The value is written back in plain form, so "1,000", "$5" and "&H10" become one
                ' number in the SQL.
                Return CDec(aValue).ToString(Globalization.CultureInfo.InvariantCulture)
            End If
        End Function

        ''' <summary>
        ''' SQLエスケープ(文字列)を行います
        ''' </summary>
        ''' <param name="aValue">エスケープする値</param>
        ''' <returns>抽出条件式</returns>
        Public Overrides Function EscapeString(ByVal aValue As String) As String

            Return "'" & Replace(aValue, "'", "''") & "'"

        End Function

        ''' <summary>
        ''' SQLエスケープ(Like)を行います
        ''' </summary>
        ''' <param name="aValue">エスケープする値</param>
        ''' <param name="aLikeFormat">書式を入力します(nullなら失敗)</param>
        ''' <returns>抽出条件式</returns>
        Public Overrides Function EscapeLike(ByVal aValue As String, Optional ByVal aLikeFormat As String = "") As String

            Dim lTmpString As String = aValue.Replace("\", "\\").Replace("'", "''").Replace("%", "\%").Replace("_", "\_")

            If aLikeFormat <> "" Then lTmpString = String.Format(aLikeFormat, lTmpString)

            Return "'" & lTmpString & "' escape '\'"

        End Function

        ''' <summary>
        ''' SQLエスケープ(DB日付型)を行います
        ''' </summary>
        ''' <param name="aValue">エスケープする値</param>
        ''' <returns>抽出条件式</returns>
        ''' <remarks>
        ''' YYYY-MM-DD HH:MM:SS の場合は、YYYY/MM/DD HH:MM:SS　と解釈しているので
        ''' '2000/01/01 10:00:00' extend 方式故に
        ''' YYYY-MM-DD HH:MM:SS.NNN には対応できません
        ''' また、 '2005-03-24 16:02' は値が取得できず
        ''' </remarks>
        Public Overrides Function EscapeDateTime(ByVal aValue As String) As String

            If aValue <> "" Then
                Dim lTmpString As String = Replace(aValue, "/", "-")  ' スラッシュはハイフンにかきかえ
                Return EscapeString(lTmpString)
            Else
                Return "null"
            End If
        End Function
#End Region

    End Class

End Namespace
