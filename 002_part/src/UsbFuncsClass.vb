' Sends and receives packets with a USB device through a UsbCoreClass instance, using one
' unmanaged buffer for reads and a named system mutex that callers can take to serialize access.
' Each transfer method calls UsbCom, maps the core status to an RC_ code with ErrorCodeConversion,
' and stores it in the caller's Fsm12ErrorReturnType. When that object has ExceptionEnabled set,
' the read methods and SendTextBody throw on failure instead. Reads copy from DefaultBuf into a
' new managed array, so the constructor must run before any transfer.
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports Fsm12
Imports Microsoft.Win32.SafeHandles
Imports System.Threading

''' <summary>
''' Undocumented class.
''' </summary>
<serializable> _
Friend Class UsbFuncsClass

    ''' <summary>
    ''' A named mutex is system-wide, so every process that opens this name shares the same lock.
    ''' </summary>
    Protected Const CommonMutexName As String = "Fsm12USBCOMM_MUTEX"
    Protected Const IpcPortName As String = "Fsm12USBCOMM_IPCPORT"
    Private Const MUTEX_INFINITE_WAIT = -1

    Friend Const MAX_PACKET_SIZE As Integer = 512
    Friend Const MINIMUM_RESPONSE_TIME As Integer = 100

    Friend Const SRRC_NoError As Integer = 0
    Friend Const SRRC_DeviceNotResponding As Integer = &HC0000005
    Friend Const SRRC_TimeOutExpired As Integer = &H20000015

    Friend LockObject As New Object

    ''' <summary>
    ''' Byte size of DefaultBuf. ReceiveBody passes it as the read limit, and the size given to
    ''' ReadBody must not exceed it or the copy runs past the buffer.
    ''' </summary>
    Friend Const DefaultBufSize As Integer = 615432
    Friend DefaultBuf As IntPtr

    Friend WithEvents UsbCom As UsbCoreClass
    Friend CommMutex As Mutex

    Public Const RC_NoError As Integer = 0
    Public Const RC_DeviceNotResponding As Integer = 1
    Public Const RC_TimeOutExpired As Integer = 2
    Public Const RC_DataError As Integer = 3
    Public Const RC_DeviceUsedByAnotherProcess As Integer = 4

    Friend Shared _ConnectionStatus As Boolean = False

    ''' <summary>
    ''' A timeout of 0 becomes -1, which Mutex.WaitOne treats as an infinite wait. The result is
    ''' False if the wait times out without acquiring the mutex.
    ''' </summary>
    Friend Function MutexWaitOne(ByVal timeout As Int32) As Boolean
        Dim res As Boolean
        If timeout = 0 Then
            timeout = MUTEX_INFINITE_WAIT
        End If
        res = CommMutex.WaitOne(timeout, False)
        Return res
    End Function

    ''' <summary>
    ''' ReleaseMutex throws unless the calling thread currently owns the mutex, so pair each call
    ''' with a successful MutexWaitOne on the same thread.
    ''' </summary>
    Friend Sub MutexRelease()
        Call CommMutex.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Any nonzero code it does not recognize becomes RC_DataError, so this mapping never yields
    ''' RC_DeviceUsedByAnotherProcess.
    ''' </summary>
    Friend Function ErrorCodeConversion(ByVal srcCode As Int32) As Integer
        Select Case srcCode
            Case SRRC_NoError
                Return Fsm12ErrorReturnType.RC_NoError
            Case SRRC_DeviceNotResponding
                Return Fsm12ErrorReturnType.RC_DeviceNotResponding
            Case SRRC_TimeOutExpired
                Return Fsm12ErrorReturnType.RC_TimeOutExpired
            Case Else
                Return Fsm12ErrorReturnType.RC_DataError
        End Select
    End Function

    Friend Function ReceiveBody(ByRef er As Fsm12ErrorReturnType, ByVal timeout As Integer) As Byte()
        Dim nb As Integer

        ' The return value is the number of bytes received, and the status is fetched separately
        ' from GetLastError right after.
        nb = UsbCom.ReadAutoSized(DefaultBuf, DefaultBufSize, timeout)

        er.ErrorCode = ErrorCodeConversion(UsbCom.GetLastError())

        ' Here only a zero byte count counts as failure. Partial data is returned even if the
        ' status is not RC_NoError.
        If nb = 0 Then
            If er.ExceptionEnabled Then
                Select Case er.ErrorCode
                    Case RC_TimeOutExpired
                        Throw New Exception("Timeout Expired Error")
                    Case RC_DeviceNotResponding
                        Throw New Exception("Device Not Responding Error")
                    Case Else
                        Throw New Exception("Communication Error")
                End Select
            End If
        End If

        ' With nb = 0 and exceptions off, ReDim to -1 gives an empty array and the copy moves
        ' nothing.
        ReDim ReceiveBody(nb - 1)
        Marshal.Copy(DefaultBuf, ReceiveBody, 0, nb)

    End Function

    Friend Function ReadBody(ByRef er As Fsm12ErrorReturnType, ByVal size As Integer, ByVal timeout As Integer) As Byte()
        Dim res As Integer
        Dim savedPriority As ThreadPriority

        ' The priority is saved before lowering so the Finally block can restore it, even when an
        ' exception is thrown.
        savedPriority = Thread.CurrentThread.Priority
        Try
            'DA NON SOPPRIMERE **************************************
            Thread.CurrentThread.Priority = ThreadPriority.Lowest    'per non compromettere le comunicazioni video in quanto si porta via il 100% della CPU

            res = UsbCom.Read(DefaultBuf, size, timeout)

            ' If the read is short, size drops to 0, so the caller gets an empty array even when
            ' the status is RC_NoError.
            If (UsbCom.BytesReceived <> size) Then
                size = 0
            End If

            er.ErrorCode = ErrorCodeConversion(res)

            If er.ErrorCode <> Fsm12ErrorReturnType.RC_NoError Then
                If er.ExceptionEnabled Then
                    Select Case er.ErrorCode
                        Case RC_TimeOutExpired
                            Throw New Exception("Timeout Expired Error")
                        Case RC_DeviceNotResponding
                            Throw New Exception("Device Not Responding Error")
                        Case Else
                            Throw New Exception("Communication Error")
                    End Select
                Else
                    ' With exceptions disabled, any error status also yields an empty array rather
                    ' than partial data.
                    size = 0
                End If
            End If
        Finally
            'DA NON SOPPRIMERE ***************************
            Thread.CurrentThread.Priority = savedPriority   'MAI DEVE restare a livello Low!!!!!!!!!!!!!!!!!!!!!!!!! SEMPRE
            '*****************************
        End Try
        ' For example, a full read with size 64 returns a 64-byte array copied from the start of
        ' DefaultBuf.
        ReDim ReadBody(size - 1)
        Marshal.Copy(DefaultBuf, ReadBody, 0, size)

    End Function

    Friend Function SendTextBody(ByRef er As Fsm12ErrorReturnType, ByVal buf As String, ByVal timeout As Integer) As Integer
        Dim res As Integer
        Dim Dest As IntPtr
        ' For example, "AB" becomes four characters, STX, A, B, NUL, and Len counts all of them in
        ' the write length.
        buf = Chr(2) & buf & Chr(0)            'compone il pacchetto STX+buffer+eos
        ' The ANSI copy lives in unmanaged memory and is freed once Write returns.
        Dest = Marshal.StringToCoTaskMemAnsi(buf)
        res = UsbCom.Write(Dest, Len(buf), timeout)
        Marshal.FreeCoTaskMem(Dest)
        ' The same RC_ code is stored in er and also returned, so callers can check either one.
        er.ErrorCode = ErrorCodeConversion(res)
        If er.ExceptionEnabled And Not er.ErrorCode = Fsm12ErrorReturnType.RC_NoError Then
            Select Case er.ErrorCode
                Case RC_TimeOutExpired
                    Throw New Exception("Timeout Expired Error")
                Case RC_DeviceNotResponding
                    Throw New Exception("Device Not Responding Error")
                Case Else
                    Throw New Exception("Communication Error")
            End Select
        End If
        '------------------------------------------------------------------------------
        ' The following code is a latch for compact flash. Feel free in removing it
        ' if you do not neet it, it's a sleep for one millisecond
        '------------------------------------------------------------------------------
        System.Threading.Thread.Sleep(1)
        '------------------------------------------------------------------------------
        Return er.ErrorCode
    End Function

    ''' <summary>
    ''' Unlike SendTextBody, this never throws, even when ExceptionEnabled is set, so callers must
    ''' check the returned code.
    ''' </summary>
    Friend Function WriteBody(ByRef er As Fsm12ErrorReturnType, ByRef buf As Byte(), ByVal size As Integer, ByVal timeout As Integer) As Integer
        Dim res As Integer
        res = UsbCom.WriteByteArray(buf, size, timeout)
        er.ErrorCode = ErrorCodeConversion(res)
        '------------------------------------------------------------------------------
        ' The following code is a latch for compact flash. Feel free in removing it
        ' if you do not neet it, it's a sleep for one millisecond
        '------------------------------------------------------------------------------
        System.Threading.Thread.Sleep(1)
        '------------------------------------------------------------------------------
        Return er.ErrorCode
    End Function


    ''' <summary>
    ''' The mutex is created without initial ownership. A zero handle selects UsbCoreClass's
    ''' parameterless constructor instead of the handle overload.
    ''' </summary>
    Public Sub New(ByVal _handle As IntPtr)
        CommMutex = New Mutex(False, CommonMutexName)
        DefaultBuf = Marshal.AllocCoTaskMem(DefaultBufSize)
        If Not (_handle = System.IntPtr.Zero) Then
            UsbCom = New UsbCoreClass(_handle)
        Else
            UsbCom = New UsbCoreClass()
        End If
    End Sub

End Class
