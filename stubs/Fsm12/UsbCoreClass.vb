' Stand-in for the splicer's USB driver and the splicer itself (in process).
Imports System.Drawing

Namespace Fsm12

    Public Class UsbCoreClass
        Public Event Attached As EventHandler
        Public Event Detached As EventHandler
        Public Event ImageReceived(ByVal bmp0 As Bitmap, ByVal bmp1 As Bitmap)
        Public Event StreamingTerminated As EventHandler

        Private Const SRRC_NoError As Integer = 0
        Private Const SRRC_DeviceNotResponding As Integer = &HC0000005

        Private lastError_ As Integer = SRRC_NoError
        Private bytesReceived_ As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal handle As IntPtr)
        End Sub

        Public ReadOnly Property BytesReceived() As Integer
            Get
                Return bytesReceived_
            End Get
        End Property

        Public Function ReinitDriver(ByVal handle As IntPtr) As Boolean
            Return True
        End Function

        Public Sub UninitDriver()
        End Sub

        Public Function GetLastError() As Integer
            Return lastError_
        End Function

        Public Function Read(ByVal buffer As IntPtr, ByVal size As Integer, ByVal timeout As Integer) As Integer
            bytesReceived_ = 0
            lastError_ = SRRC_DeviceNotResponding
            Return lastError_
        End Function

        Public Function ReadAutoSized(ByVal buffer As IntPtr, ByVal size As Integer, ByVal timeout As Integer) As Integer
            lastError_ = SRRC_DeviceNotResponding
            Return 0
        End Function

        Public Function Write(ByVal buffer As IntPtr, ByVal size As Integer, ByVal timeout As Integer) As Integer
            lastError_ = SRRC_DeviceNotResponding
            Return lastError_
        End Function

        Public Function WriteByteArray(ByVal buffer As Byte(), ByVal size As Integer, ByVal timeout As Integer) As Integer
            lastError_ = SRRC_DeviceNotResponding
            Return lastError_
        End Function

        Public Sub ResetReadPipe()
        End Sub

        Public Sub ResetDevice()
        End Sub

        Public Sub StreamingStart()
        End Sub

        Public Sub StreamingStop()
        End Sub
    End Class

End Namespace
