''' <summary>
''' Declares a device contract: text and binary sends and receives, a sized Read, and Clear; command
''' calls that send a string and then report success, return a text or binary reply, or push a byte
''' payload; video start and stop; and driver setup from an IntPtr handle plus teardown. Receive and
''' Read timeouts default to 0, command timeouts to 1000.
''' </summary>
Public Interface IUsbFsm12

 Sub Clear()

 Function ReceiveText(Optional ByVal timeout As Integer = 0) As String

 Function ReceiveBinary(Optional ByVal timeout As Integer = 0) As Byte()

 Function SendText(ByVal buf As String, ByVal timeout As Integer) As Integer

 Function SendBinary(ByRef buf() As Byte, ByVal size As Integer, ByVal timeout As Integer) As Integer

 Sub StartVideo()

 Sub StopVideo()

 Function Command(ByVal cmd As String, Optional ByVal timeout As Integer = 1000) As Boolean

 Function CommandAndReceiveText(ByVal cmd As String, Optional ByVal timeout As Integer = 1000) As String

 Function CommandAndSendBinary(ByVal cmd As String, ByRef buf As Byte(), ByVal dataLength As Integer, Optional ByVal timeout As Integer = 1000) As Boolean

 Function CommandAndReceiveBinary(ByVal cmd As String, Optional ByVal timeout As Integer = 1000) As Byte()

 Function Read(ByVal size As Integer, Optional ByVal timeout As Integer = 0) As Byte()

 Function InitDriver(ByVal _handle As IntPtr) As Boolean

 Sub UninitDriver()
End Interface
