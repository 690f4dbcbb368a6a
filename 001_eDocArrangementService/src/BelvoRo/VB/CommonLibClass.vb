Namespace BelvoRo.VB
''' <summary>
''' Small shared helpers.
''' </summary>
Public Class CommonLibClass

    ''' <summary>
    ''' 指定ミリ秒だけ現在のスレッドを止める
    ''' </summary>
    Public Shared Sub Sleep(ByVal vMilliseconds As Integer)
        System.Threading.Thread.Sleep(vMilliseconds)
    End Sub

    ''' <summary>
    ''' 切り上げ（1.2 → 2、2 → 2）
    ''' </summary>
    Public Shared Function RoundUp(ByVal vValue As Double) As Double
        Return Math.Ceiling(vValue)
    End Function
End Class
End Namespace
