Namespace Fsm12ServerEx.Fsm12

    ''' <summary>
    ''' Error codes of the library's own, apart from the converted driver statuses.
    ''' </summary>
    Public Class Fsm12ErrorCode
        ' The mutex was not had in time; nonzero like every other failure.
        Public Const EA_FSM12_ERROR_TIMEOUT As Integer = Fsm12ErrorReturnType.RC_TimeOutExpired
    End Class

    ''' <summary>
    ''' The one-byte replies of the splicer.
    ''' </summary>
    Public Class Fsm12Codes
        Public Const AckCode As Integer = 6
        Public Const NakCode As Integer = 21
    End Class

End Namespace
