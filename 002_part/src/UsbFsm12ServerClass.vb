' Wraps a USB device core object for COM clients: it sends and receives text and binary data, runs
' command/acknowledge exchanges, starts and stops video, and relays the core's image,
' streaming-terminated, attach and detach events. Each I/O entry point waits on the mutex owned by
' UsbFuncs, does its work inside Try, and releases the mutex in Finally. If the wait fails, it
' records a timeout code in ErrorData and returns a failure value instead. ErrorData is shared by
' every method: ExceptionEnabled decides whether transport exceptions escape, and ErrorCode and
' ErrorHint are read back through properties. The composite command methods call SendText,
' ReceiveText, Command and SendBinary while already holding the mutex, so those calls take it
' again nested. The remaining helpers convert numbers and strings to and from byte arrays whose
' byte order is the reverse of the host's native layout.
Imports System.Drawing
Imports Fsm12ServerEx.Fsm12
Imports System.Text
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

''' <summary>
''' The three identifiers given to ComClass fix the class, interface and event interface that COM
''' clients see, and SecurityPermission Demand is checked against callers when members are invoked.
''' </summary>
<Serializable()> _
<ComClass(UsbFsm12ServerClass.ClassId, UsbFsm12ServerClass.InterfaceId, UsbFsm12ServerClass.EventsId)> _
<SecurityPermission(SecurityAction.Demand)> _
Public Class UsbFsm12ServerClass
    Implements IUsbFsm12
    Implements IDisposable
    ''' <summary>
    ''' These identifiers are part of the COM contract, so changing any of them breaks registration
    ''' for clients built against the old values.
    ''' </summary>
    Public Const ClassId As String = "D1EA8ED9-AABE-4BEE-A89A-B8BB58F59BB5"
    Public Const InterfaceId As String = "0E8D52D2-D95F-4CB3-B564-2E173AFDB45A"
    Public Const EventsId As String = "53018610-0909-4C86-A681-0847A3F18275"
    ''' <summary>
    ''' Raised by ImageReceivedProc, which passes along both bitmaps exactly as UsbCom delivered
    ''' them.
    ''' </summary>
    Public Event ImageReceived(ByVal bmp0 As Bitmap, ByVal bmp1 As Bitmap)
    Public Event LiveVideoTerminated As EventHandler
    Public Event Attached As EventHandler
    Public Event Detached As EventHandler
    ''' <summary>
    ''' UsbFuncs supplies the mutex, the lock object, the default buffer and the body routines, and
    ''' it holds the core object that the UsbCom field mirrors.
    ''' </summary>
    Private UsbFuncs As UsbFuncsClass
    ''' <summary>
    ''' Per-instance error state passed into every UsbFuncs body call, which means those routines
    ''' can also set the code and hint read back through ErrorStatus and GetErrorHint.
    ''' </summary>
    Private ErrorData As New Fsm12ErrorReturnType
    ''' <summary>
    ''' Builds the helper with a zero handle, then copies its core object into the WithEvents field
    ''' so the Handles methods below are attached to it.
    ''' </summary>
    Sub New()
        UsbFuncs = New UsbFuncsClass(IntPtr.Zero)
        UsbCom = UsbFuncs.UsbCom
    End Sub
    ''' <summary>
    ''' Same as the default constructor, but the given handle is passed through to UsbFuncsClass.
    ''' </summary>
    Sub New(ByVal _handle As IntPtr)
        UsbFuncs = New UsbFuncsClass(_handle)
        UsbCom = UsbFuncs.UsbCom
    End Sub

    ''' <summary>
    ''' Returns ReinitDriver's result while the mutex is held for at most 2000 ms; if the mutex
    ''' can't be taken, it returns True and records the timeout code.
    ''' </summary>
    Public Function InitDriver(ByVal _handle As IntPtr) As Boolean Implements IUsbFsm12.InitDriver
        Dim busy As Boolean = True
        If UsbFuncs.MutexWaitOne(2000) Then
            Try
                busy = UsbCom.ReinitDriver(_handle)
                ' Waits 200 ms before re-reading UsbFuncs.UsbCom; assigning that value to the
                ' WithEvents field rebinds the event handlers to whatever object UsbFuncs holds
                ' now.
                Threading.Thread.Sleep(200)
                UsbCom = UsbFuncs.UsbCom
                Return busy
            Finally
                UsbFuncs.MutexRelease()
            End Try

        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return busy
        End If
    End Function

    ''' <summary>
    ''' Unlike the other driver calls, this one does not take the mutex.
    ''' </summary>
    Public Sub UninitDriver() Implements IUsbFsm12.UninitDriver
        UsbCom.UninitDriver()
    End Sub

    ''' <summary>
    ''' The same timeout bounds both the mutex wait and ReceiveBody. With ExceptionEnabled, a
    ''' receive exception propagates after Finally releases the mutex; otherwise it turns into an
    ''' empty string.
    ''' </summary>
    Public Function ReceiveText(Optional ByVal timeout As Integer = 0) As String Implements IUsbFsm12.ReceiveText
        Dim res() As Byte
        Dim data As String
        Dim pos As Integer
        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                If ErrorData.ExceptionEnabled Then
                    res = UsbFuncs.ReceiveBody(ErrorData, timeout)
                Else
                    Try
                        res = UsbFuncs.ReceiveBody(ErrorData, timeout)
                    Catch ex As Exception
                        Return ""
                    End Try
                End If
                ' Decodes the whole received buffer as UTF-8 before it is cut at the first NUL
                ' below.
                data = System.Text.Encoding.UTF8.GetString(res, 0, res.Length)
                ' The text is cut at the first NUL, so a reply of NULs alone gives empty text.
                pos = data.IndexOf(Chr(0))
                If pos >= 0 Then
                    Return data.Substring(0, pos)
                End If
                Return data
            Finally : UsbFuncs.MutexRelease()
            End Try

        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Returns the raw received bytes, or Nothing on timeout or on a swallowed exception, so
    ''' callers must check for Nothing.
    ''' </summary>
    Public Function ReceiveBinary(Optional ByVal timeout As Integer = 0) As Byte() Implements IUsbFsm12.ReceiveBinary
        Dim res As Byte() = Nothing
        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                res = UsbFuncs.ReceiveBody(ErrorData, timeout)
                Return res
            Catch ex As Exception
                ' Rethrows only when ExceptionEnabled is set; in both cases, Finally releases the
                ' mutex.
                If ErrorData.ExceptionEnabled Then _
                    Throw ex Else Return Nothing
            Finally : UsbFuncs.MutexRelease()
            End Try
        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Asks ReadBody for size bytes and follows the same exception and timeout handling as
    ''' ReceiveBinary.
    ''' </summary>
    Public Function Read(ByVal size As Integer, Optional ByVal timeout As Integer = 0) As Byte() Implements IUsbFsm12.Read
        Dim res As Byte() = Nothing
        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                res = UsbFuncs.ReadBody(ErrorData, size, timeout)
                Return res
            Catch ex As Exception
                If ErrorData.ExceptionEnabled Then _
                    Throw ex Else Return Nothing
            Finally : UsbFuncs.MutexRelease()
            End Try
        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns WriteBody's code, where zero means success. When a swallowed exception occurs, it
    ''' returns the core's GetLastError value instead, and on a mutex timeout it returns the timeout
    ''' code.
    ''' </summary>
    Public Function SendBinary(ByRef buf() As Byte, ByVal size As Integer, ByVal timeout As Integer) As Integer Implements IUsbFsm12.SendBinary
        Dim errorcode As Integer
        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                errorcode = UsbFuncs.WriteBody(ErrorData, buf, size, timeout)
                Return errorcode
            Catch ex As Exception
                If ErrorData.ExceptionEnabled Then _
                    Throw ex Else Return UsbFuncs.UsbCom.GetLastError
            Finally : UsbFuncs.MutexRelease()
            End Try
        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
        End If
    End Function

    ''' <summary>
    ''' Has no Catch, so an exception from SendTextBody propagates whatever ExceptionEnabled is set
    ''' to.
    ''' </summary>
    Public Function SendText(ByVal buf As String, ByVal timeout As Integer) As Integer Implements IUsbFsm12.SendText
        Dim res As Integer
        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                res = UsbFuncs.SendTextBody(ErrorData, buf, timeout)
                Return res
            Finally : UsbFuncs.MutexRelease()
            End Try
        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            ' As in SendBinary, a timeout returns its nonzero code, which callers take as failure.
            Return Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
        End If
    End Function

    ''' <summary>
    ''' Flushes pending input with a fixed 3000 ms mutex wait.
    ''' </summary>
    Public Sub Clear() Implements IUsbFsm12.Clear
        If UsbFuncs.MutexWaitOne(3000) Then
            Try
                Try
                    ' Reads into the shared default buffer for up to 100 ms to drain stale data
                    ' and ignores any failure, because an empty pipe is expected here.
                    UsbFuncs.UsbCom.Read(UsbFuncs.DefaultBuf, UsbFuncsClass.DefaultBufSize, 100)
                Catch ex As Exception
                End Try
                Try
                    ' Resets the read pipe even if the drain above failed, then pauses 20 ms
                    ' before the mutex is released.
                    UsbFuncs.UsbCom.ResetReadPipe()
                Catch ex As Exception
                End Try
                Threading.Thread.Sleep(20)
            Finally
                UsbFuncs.MutexRelease()
            End Try

        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
        End If
    End Sub

    ''' <summary>
    ''' Starts streaming under the mutex. Images then arrive through the ImageReceived handler
    ''' instead of through the receive methods.
    ''' </summary>
    Public Sub StartVideo() Implements IUsbFsm12.StartVideo
        If UsbFuncs.MutexWaitOne(3000) Then
            Try
                UsbFuncs.UsbCom.StreamingStart()
            Finally : UsbFuncs.MutexRelease()
            End Try
        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
        End If
    End Sub

    ''' <summary>
    ''' Stops streaming under a fixed 3000 ms mutex wait; an exception from StreamingStop
    ''' propagates.
    ''' </summary>
    Public Sub StopVideo() Implements IUsbFsm12.StopVideo
        If UsbFuncs.MutexWaitOne(3000) Then
            Try
                UsbFuncs.UsbCom.StreamingStop()
            Finally : UsbFuncs.MutexRelease()
            End Try
        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
        End If
    End Sub
    ''' <summary>
    ''' Runs on whatever thread the core raises ImageReceived on, and forwards both bitmaps
    ''' unchanged.
    ''' </summary>
    Private Sub ImageReceivedProc(ByVal bmp0 As Bitmap, ByVal bmp1 As Bitmap) Handles UsbCom.ImageReceived
        RaiseEvent ImageReceived(bmp0, bmp1)
    End Sub
    ''' <summary>
    ''' Adapts the parameterless StreamingTerminated notification to the EventHandler signature,
    ''' with this instance as sender.
    ''' </summary>
    Private Sub LiveVideoTerminatedProc() Handles UsbCom.StreamingTerminated
        RaiseEvent LiveVideoTerminated(Me, System.EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Changes the connection flag only when it was False, so repeated Attached notifications raise
    ''' this class's Attached once per transition. The flag belongs to UsbFuncsClass itself, not to
    ''' this instance.
    ''' </summary>
    Private Sub CatchAttach() Handles UsbCom.Attached
        Dim changed As Boolean = False
        SyncLock UsbFuncs.LockObject
            If Not UsbFuncsClass._ConnectionStatus Then
                UsbFuncsClass._ConnectionStatus = True
                changed = True
            End If
        End SyncLock
        ' Raised after the lock is released, so handlers run without holding LockObject.
        If changed Then
            RaiseEvent Attached(Me, System.EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of CatchAttach: only a change from True to False raises Detached.
    ''' </summary>
    Private Sub CatchDetach() Handles UsbCom.Detached
        Dim changed As Boolean = False
        SyncLock UsbFuncs.LockObject
            If UsbFuncsClass._ConnectionStatus Then
                UsbFuncsClass._ConnectionStatus = False
                changed = True
            End If
        End SyncLock
        If changed Then
            RaiseEvent Detached(Me, System.EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Reads the shared connection flag under the mutex; if the 3000 ms wait fails, it reports
    ''' False, as if disconnected, and records the timeout code.
    ''' </summary>
    Public ReadOnly Property ConnectionStatus() As Boolean
        Get
            If UsbFuncs.MutexWaitOne(3000) Then
                Try
                    Return UsbFuncsClass._ConnectionStatus
                Finally : UsbFuncs.MutexRelease()
                End Try
            Else
                ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
                Return False
            End If

        End Get
    End Property
    ''' <summary>
    ''' This class writes only the timeout code itself, and nothing here resets the code after a
    ''' later success.
    ''' </summary>
    Public ReadOnly Property ErrorStatus() As Integer
        Get
            Return ErrorData.ErrorCode
        End Get
    End Property

    ''' <summary>
    ''' Controls whether the receive, read and send methods rethrow transport exceptions or return a
    ''' failure value.
    ''' </summary>
    Public Property ExceptionEnabled() As Boolean
        Set(ByVal value As Boolean)
            ErrorData.ExceptionEnabled = value
        End Set
        Get
            Return ErrorData.ExceptionEnabled
        End Get
    End Property
    ''' <summary>
    ''' A one-character string that is compared with ReceiveText's whole reply. A reply matches only
    ''' if it is exactly this character before its first NUL.
    ''' </summary>
    Public ReadOnly Property ACK() As String
        Get
            Return (Chr(Fsm12Codes.AckCode))
        End Get
    End Property
    Public ReadOnly Property NAK() As String
        Get
            Return (Chr(Fsm12Codes.NakCode))
        End Get
    End Property
    ''' <summary>
    ''' Returns the last text stored by Command and the other command helpers; Command clears it at
    ''' the start, but the other helpers do not.
    ''' </summary>
    Public ReadOnly Property GetErrorHint() As String
        Get
            Return (ErrorData.ErrorHint)
        End Get
    End Property

    ''' <summary>
    ''' Returns False on success and True on failure. It sends cmd, then reads one text reply: an
    ''' ACK reply gives False, while a NAK reply or any other text gives True with a matching hint.
    ''' </summary>
    Public Function Command(ByVal cmd As String, Optional ByVal timeout As Integer = 1000) As Boolean Implements IUsbFsm12.Command
        Dim res As String
        ErrorData.ErrorHint = ""
        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                ' SendText returns zero on success, so any other code, including the timeout code,
                ' counts as a send failure.
                If SendText(cmd, timeout) <> 0 Then
                    ErrorData.ErrorHint = "Communication Error at Sending the Command"
                    Return True
                End If
                res = ReceiveText(timeout)
                If res Is Nothing Then
                    ErrorData.ErrorHint = "Communication Error after Sending the Command"
                ElseIf res = ACK Then
                    Return False
                ElseIf res = NAK Then
                    ErrorData.ErrorHint = "Received NAK after Sending the Command"
                Else
                    ErrorData.ErrorHint = "Received Unknown Response after Sending the Command"
                End If
                Return True
            Finally : UsbFuncs.MutexRelease()
            End Try
        Else
            ' On a mutex timeout, the hint stays empty because it was cleared above, and only
            ' ErrorCode shows the cause.
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the reply text, or an empty string on any failure. An empty reply counts as a
    ''' receive error, so a device answer that is blank or starts with NUL can't be told apart from
    ''' a failure.
    ''' </summary>
    Public Function CommandAndReceiveText(ByVal cmd As String, Optional ByVal timeout As Integer = 1000) As String Implements IUsbFsm12.CommandAndReceiveText
        Dim res As String
        ' ErrorHint is not cleared on entry here, so after a success it still holds whatever an
        ' earlier call left.
        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                If SendText(cmd, timeout) <> 0 Then
                    ErrorData.ErrorHint = "Communication Error at Sending the Command"
                    Return ""
                End If
                res = ReceiveText(timeout)
                If res Is Nothing Then
                    ErrorData.ErrorHint = "Communication Error at Receiving Data"
                    Return ""
                End If
                If res = "" Then
                    ErrorData.ErrorHint = "Communication Error at Receiving Data"
                    Return ""
                End If
                Return res
            Finally : UsbFuncs.MutexRelease()
            End Try

        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Runs a three-step exchange in which True means failure: Command must get ACK, then
    ''' dataLength bytes from buf are sent, and then a second ACK must arrive.
    ''' </summary>
    Public Function CommandAndSendBinary(ByVal cmd As String, ByRef buf() As Byte, ByVal dataLength As Integer, Optional ByVal timeout As Integer = 1000) As Boolean Implements IUsbFsm12.CommandAndSendBinary
        Dim res As String
        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                If Command(cmd, timeout) Then Return True
                ' A 1 ms pause separates the acknowledged command from the data transfer.
                Threading.Thread.Sleep(1)
                If SendBinary(buf, dataLength, timeout) <> 0 Then
                    ErrorData.ErrorHint = "Communication Error at Sending the Data"
                    Return True
                End If
                res = ReceiveText(timeout)
                If res Is Nothing Then
                    ErrorData.ErrorHint = "Communication Error after Sending the Data"
                    Return True
                End If
                If res = NAK Then
                    ErrorData.ErrorHint = "Received NAK after Sending the Data"
                    Return True
                End If
                If res <> ACK Then
                    ErrorData.ErrorHint = "Received Unknown Response after Sending the Data"
                    Return True
                End If

                Return False
            Catch ex As Exception
                ErrorData.ErrorHint = "Illegal Format Error"
                Return True
            Finally : UsbFuncs.MutexRelease()
            End Try
        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return True
        End If
    End Function
    ''' <summary>
    ''' Sends cmd and returns the raw reply body. Failures return a zero-length array rather than
    ''' Nothing, unless ReceiveBody itself returned Nothing, so callers should check both cases.
    ''' </summary>
    Public Function CommandAndReceiveBinary(ByVal cmd As String, Optional ByVal timeout As Integer = 1000) As Byte() Implements IUsbFsm12.CommandAndReceiveBinary
        Dim buf As Byte()
        ' Declaring the upper bound as -1 creates an empty array that has no elements.
        Dim res(-1) As Byte

        If UsbFuncs.MutexWaitOne(timeout) Then
            Try
                If SendText(cmd, timeout) <> 0 Then
                    ErrorData.ErrorHint = "Communication Error at Sending the Command"
                    Return res
                End If

                buf = UsbFuncs.ReceiveBody(ErrorData, timeout)
                If buf Is Nothing Then
                    ErrorData.ErrorHint = "Communication Error at Receiving Data"
                    Return buf
                End If
                Return buf
            Catch ex As Exception
                ErrorData.ErrorHint = "Illegal Format Error"
                Return res
            Finally : UsbFuncs.MutexRelease()
            End Try

        Else
            ErrorData.ErrorCode = Fsm12ErrorCode.EA_FSM12_ERROR_TIMEOUT
            Return res
        End If
    End Function

    ''' <summary>
    ''' Drops both references and forces a collection without calling UninitDriver. Clearing the
    ''' WithEvents field detaches the Handles methods, and any later call on this instance
    ''' dereferences Nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        UsbFuncs = Nothing
        UsbCom = Nothing
        System.GC.Collect()
    End Sub

#Region "Utilities"
#Region "Reverse"
    ''' <summary>
    ''' Each one-field structure lets Marshal.PtrToStructure read raw bytes back as that numeric
    ''' type.
    ''' </summary>
    Private Structure Int16Field
        Public Int16Value As Short
    End Structure
    Private Structure Int32Field
        Public Int32Value As Integer
    End Structure
    Private Structure Int64Field
        Public Int64Value As Long
    End Structure
    Private Structure SingleField
        Public SingleValue As Single
    End Structure
    Private Structure DoubleField
        Public DoubleValue As Double
    End Structure
    Private Const REVERSE_ENDIAN As Boolean = True

#Region "Invoke Interface"
#Region "Connection Control"
    ''' <summary>
    ''' Resets the read pipe directly, without the mutex or the drain that Clear performs.
    ''' </summary>
    Public Sub ResetPipe()
        UsbCom.ResetReadPipe()
    End Sub
    ''' <summary>
    ''' Calls the core's device reset without taking the mutex.
    ''' </summary>
    Public Sub ResetDevice()
        UsbCom.ResetDevice()
    End Sub
#End Region
    ''' <summary>
    ''' Copies len bytes into unmanaged memory in reverse order and reads them back as a Short. For
    ''' example, bytes &amp;H12,&amp;H34 at position become &amp;H34,&amp;H12, which a little-endian
    ''' host reads as &amp;H1234 = 4660. The bytes from position to position+len-1 must lie inside
    ''' the array.
    ''' </summary>
    Public Function ReverseToInt16(ByRef byteArray() As Byte, ByVal position As Integer) As Short
        Dim res As New Int16Field
        Dim ptr As IntPtr
        Dim len As Integer
        Dim i As Integer

        len = Marshal.SizeOf(GetType(Short))
        ptr = Marshal.AllocCoTaskMem(len)
        For i = 0 To len - 1
            Marshal.WriteByte(ptr, i, byteArray(position + len - 1 - i))
        Next
        res = DirectCast(Marshal.PtrToStructure(ptr, GetType(Int16Field)), Int16Field)
        Marshal.FreeCoTaskMem(ptr)
        Return res.Int16Value
    End Function
    ''' <summary>
    ''' Element i is read at position + i * 2. For example, length 3 from position 10 uses bytes 10
    ''' through 15, and length 0 returns an empty array.
    ''' </summary>
    Public Function ReverseToInt16Array(ByRef byteArray() As Byte, ByVal position As Integer, ByVal length As Integer) As Short()
        ' For Dimensioning Array
        Dim len As Integer
        Dim i As Integer
        Dim res(length - 1) As Short

        len = Marshal.SizeOf(GetType(Short))
        For i = 0 To length - 1
            res(i) = ReverseToInt16(byteArray, position + i * len)
        Next
        Return res
    End Function
    ''' <summary>
    ''' Works like ReverseToInt16 with four bytes: 00 00 01 02 gives 258 on a little-endian host.
    ''' </summary>
    Public Function ReverseToInt32(ByRef byteArray() As Byte, ByVal position As Integer) As Integer
        Dim res As New Int32Field
        Dim ptr As IntPtr
        Dim len As Integer
        Dim i As Integer

        len = Marshal.SizeOf(GetType(Integer))
        ptr = Marshal.AllocCoTaskMem(len)
        For i = 0 To len - 1
            Marshal.WriteByte(ptr, i, byteArray(position + len - 1 - i))
        Next
        res = DirectCast(Marshal.PtrToStructure(ptr, GetType(Int32Field)), Int32Field)
        Marshal.FreeCoTaskMem(ptr)
        Return res.Int32Value
    End Function
    ''' <summary>
    ''' Element i starts at position + i * 4.
    ''' </summary>
    Public Function ReverseToInt32Array(ByRef byteArray() As Byte, ByVal position As Integer, ByVal length As Integer) As Integer()
        ' For Dimensioning Array
        Dim len As Integer
        Dim i As Integer
        Dim res(length - 1) As Integer

        len = Marshal.SizeOf(GetType(Integer))
        For i = 0 To length - 1
            res(i) = ReverseToInt32(byteArray, position + i * len)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Uses eight bytes, with the last byte of the range becoming the lowest byte in memory.
    ''' </summary>
    Public Function ReverseToInt64(ByRef byteArray() As Byte, ByVal position As Integer) As Long
        Dim res As New Int64Field
        Dim ptr As IntPtr
        Dim len As Integer
        Dim i As Integer

        len = Marshal.SizeOf(GetType(Long))
        ptr = Marshal.AllocCoTaskMem(len)
        For i = 0 To len - 1
            Marshal.WriteByte(ptr, i, byteArray(position + len - 1 - i))
        Next
        res = DirectCast(Marshal.PtrToStructure(ptr, GetType(Int64Field)), Int64Field)
        Marshal.FreeCoTaskMem(ptr)
        Return res.Int64Value
    End Function
    ''' <summary>
    ''' Element i starts at position + i * 8.
    ''' </summary>
    Public Function ReverseToInt64Array(ByRef byteArray() As Byte, ByVal position As Integer, ByVal length As Integer) As Long()
        ' For Dimensioning Array
        Dim len As Integer
        Dim i As Integer
        Dim res(length - 1) As Long

        len = Marshal.SizeOf(GetType(Long))
        For i = 0 To length - 1
            res(i) = ReverseToInt64(byteArray, position + i * len)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Reverses four bytes into memory and reads them as an IEEE single; on a little-endian host,
    ''' 3F 80 00 00 gives 1.0.
    ''' </summary>
    Public Function ReverseToSingle(ByRef byteArray() As Byte, ByVal position As Integer) As Single
        Dim res As New SingleField
        Dim ptr As IntPtr
        Dim len As Integer
        Dim i As Integer

        len = Marshal.SizeOf(GetType(Single))
        ptr = Marshal.AllocCoTaskMem(len)
        For i = 0 To len - 1
            Marshal.WriteByte(ptr, i, byteArray(position + len - 1 - i))
        Next
        res = DirectCast(Marshal.PtrToStructure(ptr, GetType(SingleField)), SingleField)
        Marshal.FreeCoTaskMem(ptr)
        Return res.SingleValue
    End Function
    ''' <summary>
    ''' Element i starts at position + i * 4.
    ''' </summary>
    Public Function ReverseToSingleArray(ByRef byteArray() As Byte, ByVal position As Integer, ByVal length As Integer) As Single()
        ' For Dimensioning Array
        Dim len As Integer
        Dim i As Integer
        Dim res(length - 1) As Single
        len = Marshal.SizeOf(GetType(Single))
        For i = 0 To length - 1
            res(i) = ReverseToSingle(byteArray, position + i * len)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Reverses eight bytes and reads them as a double; on a little-endian host, 3F F0 followed by
    ''' six zero bytes gives 1.0.
    ''' </summary>
    Public Function ReverseToDouble(ByRef byteArray() As Byte, ByVal position As Integer) As Double
        Dim res As New DoubleField
        Dim ptr As IntPtr
        Dim len As Integer
        Dim i As Integer

        len = Marshal.SizeOf(GetType(Double))
        ptr = Marshal.AllocCoTaskMem(len)
        For i = 0 To len - 1
            Marshal.WriteByte(ptr, i, byteArray(position + len - 1 - i))
        Next
        res = DirectCast(Marshal.PtrToStructure(ptr, GetType(DoubleField)), DoubleField)
        Marshal.FreeCoTaskMem(ptr)
        Return res.DoubleValue
    End Function
    ''' <summary>
    ''' Element i starts at position + i * 8.
    ''' </summary>
    Public Function ReverseToDoubleArray(ByRef byteArray() As Byte, ByVal position As Integer, ByVal length As Integer) As Double()
        ' For Dimensioning Array
        Dim len As Integer
        Dim i As Integer
        Dim res(length - 1) As Double
        len = Marshal.SizeOf(GetType(Double))
        For i = 0 To length - 1
            res(i) = ReverseToDouble(byteArray, position + i * len)
        Next
        Return res
    End Function
    'must receive 'length' bytes data as the string, else there will be abnormal.
    Public Function ReverseToString(ByRef byteArray() As Byte, ByVal position As Integer, ByVal length As Integer) As String
        ' Turns each nonzero byte into one character with Chr and skips zero bytes wherever they
        ' occur, so bytes 41 00 42 give "AB". Bytes above 127 map through the system ANSI code
        ' page.
        Dim i As Integer
        Dim res As String = ""
        For i = 0 To length - 1
            If byteArray(position + i) <> 0 Then
                res = res & (Chr(byteArray(position + i)))
            End If
        Next
        Return res
    End Function
    ''' <summary>
    ''' Joins six bytes into a 48-bit string, most significant bit first, and cuts fields at 1-based
    ''' Mid positions: 1-6, 7-12, 13-16, 17-21, 22-26, 27-29 and 33-39. Bits 30-32 and 40-48 are
    ''' never read. The result puts six two-digit fields before a one-digit field, so it is 13
    ''' characters unless a value reaches 100; the 7-bit field can reach 127 and then adds a digit.
    ''' </summary>
    Public Function ReverseToDate(ByRef byteArray() As Byte, ByVal position As Integer) As String
        Dim bitString As String = ""
        Dim i As Integer
        For i = 0 To 5
            ' Convert.ToString drops leading zeros, so 5 becomes "101"; padding and keeping the
            ' right 8 characters gives "00000101" and keeps every byte 8 bits wide.
            Dim str As String = "00000000" & Convert.ToString(byteArray(position + i), 2)
            bitString = bitString & Microsoft.VisualBasic.Right(str, 8)
        Next
        Dim minutes As Integer
        Dim hours As Integer
        Dim days As Integer
        Dim months As Integer
        Dim years As Integer
        Dim bits As String
        bits = Microsoft.VisualBasic.Mid(bitString, 1, 6)
        ' As an example, a first byte of &H04 gives "00000100", whose first six bits "000001"
        ' produce 1.
        years = Convert.ToInt32(bits, 2)
        bits = Microsoft.VisualBasic.Mid(bitString, 7, 6)
        minutes = Convert.ToInt32(bits, 2)
        bits = Microsoft.VisualBasic.Mid(bitString, 13, 4)
        hours = Convert.ToInt32(bits, 2)
        bits = Microsoft.VisualBasic.Mid(bitString, 17, 5)
        days = Convert.ToInt32(bits, 2)
        bits = Microsoft.VisualBasic.Mid(bitString, 22, 5)
        months = Convert.ToInt32(bits, 2)
        bits = Microsoft.VisualBasic.Mid(bitString, 27, 3)
        Dim day_of_week As Integer
        day_of_week = Convert.ToInt32(bits, 2)
        bits = Microsoft.VisualBasic.Mid(bitString, 33, 7)
        Dim fsMs As Integer
        fsMs = Convert.ToInt32(bits, 2)
        Dim ret As String = _
        fsMs.ToString("00") & hours.ToString("00") & days.ToString("00") & _
        months.ToString("00") & minutes.ToString("00") & years.ToString("00") & day_of_week.ToString("0")
        Return ret
    End Function
#End Region
#Region "Convert"
    ''' <summary>
    ''' Writes BitConverter's host-order bytes reversed into byteArray at offset, which is the
    ''' inverse of ReverseToInt16. On a little-endian host, &amp;H1234 yields 34 12, and 12 34 is
    ''' stored.
    ''' </summary>
    Public Sub ConvertInt16(ByVal value As Short, ByRef byteArray() As Byte, ByVal offset As Integer)
        Dim resByteArray As Byte()
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Short))
        resByteArray = BitConverter.GetBytes(value)
        For i = 0 To len - 1
            byteArray(offset + i) = resByteArray(len - 1 - i)
        Next
    End Sub
    ''' <summary>
    ''' Value i is written at offset + i * 2, so the target needs at least offset + length * 2
    ''' bytes.
    ''' </summary>
    Public Sub ConvertInt16Array(ByRef values() As Short, ByRef byteArray() As Byte, ByVal offset As Integer, ByVal length As Integer)
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Short))
        For i = 0 To length - 1
            ConvertInt16(values(i), byteArray, offset + i * len)
        Next
    End Sub

    ''' <summary>
    ''' Stores four bytes reversed; 258 on a little-endian host becomes 00 00 01 02.
    ''' </summary>
    Public Sub ConvertInt32(ByVal value As Integer, ByRef byteArray() As Byte, ByVal offset As Integer)
        Dim resByteArray As Byte()
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Integer))
        resByteArray = BitConverter.GetBytes(value)
        For i = 0 To len - 1
            byteArray(offset + i) = resByteArray(len - 1 - i)
        Next
    End Sub
    ''' <summary>
    ''' Value i is written at offset + i * 4.
    ''' </summary>
    Public Sub ConvertInt32Array(ByRef values() As Integer, ByRef byteArray() As Byte, ByVal offset As Integer, ByVal length As Integer)
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Integer))
        For i = 0 To length - 1
            ConvertInt32(values(i), byteArray, offset + i * len)
        Next
    End Sub

    ''' <summary>
    ''' Stores eight bytes with the host's lowest byte last.
    ''' </summary>
    Public Sub ConvertInt64(ByVal value As Long, ByRef byteArray() As Byte, ByVal offset As Integer)
        Dim resByteArray As Byte()
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Long))
        resByteArray = BitConverter.GetBytes(value)
        For i = 0 To len - 1
            byteArray(offset + i) = resByteArray(len - 1 - i)
        Next
    End Sub
    ''' <summary>
    ''' Value i is written at offset + i * 8.
    ''' </summary>
    Public Sub ConvertInt64Array(ByRef values() As Long, ByRef byteArray() As Byte, ByVal offset As Integer, ByVal length As Integer)
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Long))
        For i = 0 To length - 1
            ConvertInt64(values(i), byteArray, offset + i * len)
        Next
    End Sub

    ''' <summary>
    ''' Stores the IEEE single bytes reversed, so 1.0 becomes 3F 80 00 00 on a little-endian host.
    ''' </summary>
    Public Sub ConvertSingle(ByVal value As Single, ByRef byteArray() As Byte, ByVal offset As Integer)
        Dim resByteArray As Byte()
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Single))
        resByteArray = BitConverter.GetBytes(value)
        For i = 0 To len - 1
            byteArray(offset + i) = resByteArray(len - 1 - i)
        Next
    End Sub
    ''' <summary>
    ''' Value i is written at offset + i * 4.
    ''' </summary>
    Public Sub ConvertSingleArray(ByRef values() As Single, ByRef byteArray() As Byte, ByVal offset As Integer, ByVal length As Integer)
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Single))
        For i = 0 To length - 1
            ConvertSingle(values(i), byteArray, offset + i * len)
        Next
    End Sub

    ''' <summary>
    ''' Stores the eight IEEE double bytes reversed, so 1.0 becomes 3F F0 and six zero bytes on a
    ''' little-endian host.
    ''' </summary>
    Public Sub ConvertDouble(ByVal value As Double, ByRef byteArray() As Byte, ByVal offset As Integer)
        Dim resByteArray As Byte()
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Double))
        resByteArray = BitConverter.GetBytes(value)
        For i = 0 To len - 1
            byteArray(offset + i) = resByteArray(len - 1 - i)
        Next
    End Sub
    ''' <summary>
    ''' Value i is written at offset + i * 8.
    ''' </summary>
    Public Sub ConvertDoubleArray(ByRef values() As Double, ByRef byteArray() As Byte, ByVal offset As Integer, ByVal length As Integer)
        Dim len As Integer
        Dim i As Integer
        len = Marshal.SizeOf(GetType(Double))
        For i = 0 To length - 1
            ConvertDouble(values(i), byteArray, offset + i * len)
        Next
    End Sub

    ''' <summary>
    ''' Fills a fixed field of length bytes: the first length-1 bytes hold characters with space
    ''' padding, and the last byte is NUL. For example, "AB" with length 5 gives 'A','B',' ',' ',0;
    ''' longer strings are cut, and length 1 writes only the NUL.
    ''' </summary>
    Public Sub ConvertString(ByVal pString As String, ByRef byteArray() As Byte, ByVal offset As Integer, ByVal length As Integer)
        Dim i As Integer
        For i = 0 To length - 2
            ' Mid returns an empty string past the end of pString, which selects the space
            ' padding.
            If Mid(pString, i + 1, 1) = "" Then
                byteArray(offset + i) = Asc(" ")
            Else
                byteArray(offset + i) = Asc(Mid(pString, i + 1, 1))
            End If
        Next
        byteArray(offset + length - 1) = CByte(0)
    End Sub
#End Region
#End Region

#End Region

    ''' <summary>
    ''' Declared WithEvents, so each assignment in the constructors, InitDriver and Dispose moves
    ''' the Handles methods above to the new object, or detaches them when the value is Nothing.
    ''' </summary>
    Private WithEvents UsbCom As Fsm12.UsbCoreClass
End Class
