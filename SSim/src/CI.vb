''' <summary>
''' Holds two judgment enums and a helper that formats a TimeSpan as hours, two-digit minutes and
''' two-digit seconds.
''' </summary>
Public Module CI

    ''' <summary>
    ''' 판정불가 is pinned to 0, so 부족, 적정 and 과다 follow as 1, 2 and 3.
    ''' </summary>
    Public Enum enmJudgeDOE
        판정불가 = 0
        부족
        적정
        과다
    End Enum

    Public Enum enmJudgeSC
        미확보
        확보
    End Enum

    ''' <summary>
    ''' Days are dropped, so 26 hours prints as "2:00:00".
    ''' </summary>
    Public Function SecondToStr(ByVal Elapsed As TimeSpan) As String
        On Error Resume Next
        Dim Hr As Integer = Elapsed.Hours
        Dim Min As Integer = Elapsed.Minutes
        Dim Sec As Integer = Elapsed.Seconds
        Return String.Format("{0:0}:{1:00}:{2:00}", Hr, Min, Sec)
    End Function

End Module
