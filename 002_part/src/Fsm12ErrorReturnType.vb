''' <summary>
''' Undocumented class for internal library error int.
''' </summary>
<serializable> _
Public Class Fsm12ErrorReturnType

    'Il codice dell'errore viene passato all'utente ed è il seguente:
    Public Const RC_NoError As Integer = 0
    Public Const RC_DeviceNotResponding As Integer = 1
    Public Const RC_TimeOutExpired As Integer = 2
    Public Const RC_DataError As Integer = 3
    Public Const RC_DeviceUsedByAnotherProcess As Integer = 4
    Friend ExceptionEnabled As Boolean
    ''' <summary>
    ''' Starts at RC_NoError, and each send or read replaces it with the converted driver status.
    ''' </summary>
    Friend ErrorCode As Integer = Fsm12ErrorReturnType.RC_NoError
    Friend ErrorHint As String = ""

End Class
