' Stand-in for the splicer's USB driver and the splicer itself, in process (README, stand-ins).
' Plugged in while the file named by FSM12_PLUGGED (read when the driver starts; default
' splicer.plugged in the working folder) exists. A path written in that file names the splicer's
' data file (its starting state), else FSM12_SPLICER, else splicer.txt; relative to this dll.
' Normal mode: text packets STX+text+NUL, answered with text+NUL, ACK or NAK, or a binary block.
' Upgrade mode (after ?PCUG): 8-byte frames (command byte 1, sector byte 3), replies with status
' in byte 6, on a 4 MiB flash (data file line FLASH|WORN=n: sector n takes no writes).
' A new packet drops an answer not yet read.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace Fsm12

    Public Class UsbCoreClass
        Public Event Attached As EventHandler
        Public Event Detached As EventHandler
        Public Event ImageReceived(ByVal bmp0 As Bitmap, ByVal bmp1 As Bitmap)
        Public Event StreamingTerminated As EventHandler

        Private Const SRRC_NoError As Integer = 0
        Private Const SRRC_DeviceNotResponding As Integer = &HC0000005
        Private Const SRRC_TimeOutExpired As Integer = &H20000015
        Private Const ACK As Byte = 6
        Private Const NAK As Byte = 21

        Private lastError_ As Integer = SRRC_NoError
        Private bytesReceived_ As Integer
        Private plugFile As String
        Private running As Boolean
        Private device As Splicer                 ' the splicer plugged in, Nothing when none
        Private streamId As Integer
        Private ReadOnly splicers As New Dictionary(Of String, Splicer)   ' by data file: state kept across plugging

        Public Sub New()
            ReinitDriver(IntPtr.Zero)
        End Sub

        Public Sub New(ByVal handle As IntPtr)
            ReinitDriver(handle)
        End Sub

        Public ReadOnly Property BytesReceived() As Integer
            Get
                Return bytesReceived_
            End Get
        End Property

        Public Function ReinitDriver(ByVal handle As IntPtr) As Boolean
            plugFile = Environment.GetEnvironmentVariable("FSM12_PLUGGED")
            If String.IsNullOrEmpty(plugFile) Then plugFile = "splicer.plugged"
            If Not running Then
                running = True
                Dim poller As New Thread(AddressOf Poll)
                poller.IsBackground = True
                poller.Start()
            End If
            Return True
        End Function

        Public Sub UninitDriver()
            running = False
        End Sub

        Public Function GetLastError() As Integer
            Return lastError_
        End Function

        Public Function Read(ByVal buffer As IntPtr, ByVal size As Integer, ByVal timeout As Integer) As Integer
            Dim data As Byte() = Take(size, timeout)
            bytesReceived_ = 0
            If data IsNot Nothing Then
                Marshal.Copy(data, 0, buffer, data.Length)
                bytesReceived_ = data.Length
            End If
            Return lastError_
        End Function

        Public Function ReadAutoSized(ByVal buffer As IntPtr, ByVal size As Integer, ByVal timeout As Integer) As Integer
            Read(buffer, size, timeout)
            Return bytesReceived_
        End Function

        Public Function Write(ByVal buffer As IntPtr, ByVal size As Integer, ByVal timeout As Integer) As Integer
            Dim data(size - 1) As Byte
            Marshal.Copy(buffer, data, 0, size)
            Return Send(data)
        End Function

        Public Function WriteByteArray(ByVal buffer As Byte(), ByVal size As Integer, ByVal timeout As Integer) As Integer
            Return Send(buffer.Take(size).ToArray())
        End Function

        Public Sub ResetReadPipe()
            Dim s As Splicer = device
            If s IsNot Nothing Then SyncLock s : s.pending = Nothing : End SyncLock
        End Sub

        Public Sub ResetDevice()
            Dim s As Splicer = device
            If s IsNot Nothing Then SyncLock s : s.pending = Nothing : s.awaitKey = Nothing : End SyncLock
        End Sub

        Public Sub StreamingStart()
            Dim id As Integer = Interlocked.Increment(streamId)
            Dim streamer As New Thread(Sub() Stream(id))
            streamer.IsBackground = True
            streamer.Start()
        End Sub

        Public Sub StreamingStop()
            Interlocked.Increment(streamId)
        End Sub

        Private Function Send(ByVal packet As Byte()) As Integer
            Dim s As Splicer = device
            If s Is Nothing Then
                lastError_ = SRRC_DeviceNotResponding
            Else
                SyncLock s
                    s.pending = s.Answer(packet)
                End SyncLock
                lastError_ = SRRC_NoError
            End If
            Return lastError_
        End Function

        ' Waits up to timeout ms for the splicer's answer and takes up to size bytes of it.
        Private Function Take(ByVal size As Integer, ByVal timeout As Integer) As Byte()
            Dim deadline As Date = Date.Now.AddMilliseconds(timeout)
            Do
                Dim s As Splicer = device
                If s Is Nothing Then
                    lastError_ = SRRC_DeviceNotResponding
                    Return Nothing
                End If
                SyncLock s
                    If s.pending IsNot Nothing Then
                        Dim data As Byte() = s.pending.Take(size).ToArray()
                        s.pending = If(data.Length < s.pending.Length, s.pending.Skip(size).ToArray(), Nothing)
                        lastError_ = SRRC_NoError
                        Return data
                    End If
                End SyncLock
                If Date.Now >= deadline Then
                    lastError_ = SRRC_TimeOutExpired
                    Return Nothing
                End If
                Thread.Sleep(5)
            Loop
        End Function

        ' Watches the plug file; Attached and Detached come from this thread.
        Private Sub Poll()
            Do
                Thread.Sleep(100)
                If Not running Then Exit Do
                Dim current As Splicer
                Try
                    current = Plugged()
                Catch ex As IOException
                    Continue Do
                End Try
                If current IsNot device Then
                    If device IsNot Nothing Then
                        device = Nothing
                        RaiseEvent Detached(Me, EventArgs.Empty)
                    End If
                    If current IsNot Nothing Then
                        device = current
                        RaiseEvent Attached(Me, EventArgs.Empty)
                    End If
                End If
            Loop
        End Sub

        Private Function Plugged() As Splicer
            If Not File.Exists(plugFile) Then Return Nothing
            Dim dataFile As String = File.ReadAllText(plugFile).Trim()
            If dataFile = "" Then dataFile = Environment.GetEnvironmentVariable("FSM12_SPLICER")
            If String.IsNullOrEmpty(dataFile) Then dataFile = "splicer.txt"
            dataFile = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(UsbCoreClass).Assembly.Location), dataFile))
            If Not splicers.ContainsKey(dataFile) Then splicers(dataFile) = New Splicer(dataFile)
            If splicers(dataFile).restartUntil > Date.Now Then Return Nothing
            Return splicers(dataFile)
        End Function

        ' Live frames: the fibers close in and part again, two views at a time.
        Private Sub Stream(ByVal id As Integer)
            Dim frame As Integer = 0
            While id = streamId AndAlso device IsNot Nothing
                Dim gap As Integer = Math.Abs(80 - frame Mod 160)
                Dim caption As String = Date.Now.ToString("HH:mm:ss.f")
                RaiseEvent ImageReceived(Picture("X", gap, caption), Picture("Y", gap, caption))
                frame += 4
                Thread.Sleep(100)
            End While
            ' The stream's end is reported when stopped or unplugged, not when a new stream took over.
            If streamId - id <= 1 Then RaiseEvent StreamingTerminated(Me, EventArgs.Empty)
        End Sub

        ' One camera view (portrait, as the program shows it): two fibers gap pixels apart, offset
        ' in the Y view, and a caption.
        Private Shared Function Picture(ByVal view As String, ByVal gap As Integer, ByVal caption As String) As Bitmap
            Dim bmp As New Bitmap(240, 320)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.FromArgb(20, 30, 40))
                Dim shift As Integer = If(view = "Y", 8, 0)
                g.FillRectangle(Brushes.Gainsboro, 100, 0, 40, 160 - gap \ 2)
                g.FillRectangle(Brushes.Gainsboro, 100 + shift, 160 + (gap + 1) \ 2, 40, 160)
                g.DrawString(view & "  " & caption, SystemFonts.DefaultFont, Brushes.Yellow, 4, 4)
            End Using
            Return bmp
        End Function

        ' The splicer: what it stores and how it answers a packet.
        Private Class Splicer
            Public pending As Byte()                ' answer not read yet
            Public awaitKey As String               ' block or sector ("S" & n) the next packet fills
            Public restartUntil As Date
            Private upgrade As Boolean
            Private ReadOnly records As New Dictionary(Of String, Dictionary(Of String, String))
            Private ReadOnly memory As New List(Of String)
            Private ReadOnly images As New Dictionary(Of Integer, String)
            Private ReadOnly blocks As New Dictionary(Of String, Byte())
            Private ReadOnly flash(&H3FFFFF) As Byte
            Private ReadOnly written As New Dictionary(Of Integer, Byte())
            Private Shared ReadOnly keys As String() = {"MENU", "UP", "DOWN", "ESC", "ENT", "ARC", "SET", "HEAT", "RESET", "XY"}

            ' Data file lines: KEY|ID=value|...; MEM lines are memory records in order, SIMG-n
            ' lines the information of stored image n, any other KEY a record read with %KEY and
            ' written with #KEY (INF is the identity, SPL-* how a mode never stored reads).
            Public Sub New(ByVal file As String)
                For Each line As String In IO.File.ReadAllLines(file)
                    If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
                    Dim f As String() = line.Split("|"c)
                    Dim rest As String = line.Substring(f(0).Length).TrimStart("|"c)
                    If f(0) = "MEM" Then
                        memory.Add(rest)
                    ElseIf f(0).StartsWith("SIMG-") Then
                        images(Number(f(0).Substring(5))) = rest
                    Else
                        Store(f(0), f)
                    End If
                Next
                For i As Integer = 0 To flash.Length - 1
                    flash(i) = &HFF
                Next
                Dim model As String = "", version As String = ""
                Record("INF").TryGetValue("MODELNAME", model)
                Record("INF").TryGetValue("FIRMVER", version)
                Dim info(31) As Byte                    ' model and version, 16 bytes each, NUL padded
                Encoding.ASCII.GetBytes(model).CopyTo(info, 0)
                Encoding.ASCII.GetBytes(version).CopyTo(info, 16)
                info.CopyTo(flash, &H3AFFD0)
                Dim names As String() = {"CONFIGSECRET", "CONFIGFLUID", "OFFSETCOMP|X|0", "OFFSETCOMP|X|1", "OFFSETCOMP|X|2", "OFFSETCOMP|Y|0", "OFFSETCOMP|Y|1", "OFFSETCOMP|Y|2"}
                For n As Integer = 0 To names.Length - 1
                    Dim block(If(n < 2, 1024, 10240) - 1) As Byte
                    For i As Integer = 0 To block.Length - 1
                        block(i) = CByte((i * (n + 3)) And &HFF)
                    Next
                    blocks(names(n)) = block
                Next
            End Sub

            Public Function Answer(ByVal p As Byte()) As Byte()
                If awaitKey IsNot Nothing Then Return Fill(p)
                If upgrade Then Return If(p.Length = 8, Frame(p), Nothing)
                If p.Length < 2 OrElse p(0) <> 2 OrElse p(p.Length - 1) <> 0 Then Return Nothing
                Return Command(Encoding.UTF8.GetString(p, 1, p.Length - 2))
            End Function

            Private Function Command(ByVal cmd As String) As Byte()
                Dim f As String() = cmd.Split("|"c)
                Dim head As String = f(0)
                Dim n As Integer
                If head = "=INF" Then
                    Dim reply As String = head
                    For Each key As String In f.Skip(1)
                        Dim value As String = Nothing
                        If key = "FIRMVER" Then
                            value = FlashText(&H3AFFE0)
                        ElseIf Not Record("INF").TryGetValue(key, value) Then
                            Return {NAK}
                        End If
                        reply &= "|" & key & "=" & value
                    Next
                    Return Text(reply)
                ElseIf cmd = "=MEM|COUNT" Then
                    Return Text(cmd & "=" & memory.Count)
                ElseIf head = "=MEM" AndAlso f.Length = 2 AndAlso f(1).StartsWith("DATA-") Then
                    n = Number(f(1).Substring(5))
                    If n >= 1 AndAlso n <= memory.Count Then Return Text(cmd & "|" & memory(n - 1))
                ElseIf head.StartsWith("=SIMGINF-") Then
                    n = Number(head.Substring(9))
                    If images.ContainsKey(n) Then Return Text(images(n))
                ElseIf head.StartsWith("=SIMG-") AndAlso f.Length = 1 Then
                    Dim part As String() = head.Split("-"c)
                    n = Number(part(1))
                    If part.Length = 3 AndAlso (part(2) = "X" OrElse part(2) = "Y") AndAlso images.ContainsKey(n) Then
                        Using bmp As Bitmap = Picture(part(2), 0, "No " & n), png As New MemoryStream()
                            bmp.Save(png, Imaging.ImageFormat.Png)
                            Return png.ToArray()
                        End Using
                    End If
                ElseIf head.StartsWith("%") Then
                    ' Named IDs (all stored ones when none are named); one never stored is left out.
                    Dim rec As Dictionary(Of String, String) = Nothing
                    If Not records.TryGetValue(head.Substring(1), rec) Then rec = Record(Regex.Replace(head.Substring(1), "-\d+$", "-*"))
                    Dim reply As String = head
                    For Each key As String In If(f.Length > 1, f.Skip(1).ToArray(), rec.Keys.ToArray())
                        If rec.ContainsKey(key) Then reply &= "|" & key & "=" & rec(key)
                    Next
                    Return Text(reply)
                ElseIf head.StartsWith("#") AndAlso f.Skip(1).All(Function(x) x.Contains("=")) Then
                    ' A group its data never names (neither KEY nor KEY's -* line) its firmware lacks: refused.
                    If Not records.ContainsKey(head.Substring(1)) AndAlso Not records.ContainsKey(Regex.Replace(head.Substring(1), "-\d+$", "-*")) Then Return {NAK}
                    Store(head.Substring(1), f)
                    Return {ACK}
                ElseIf head = "!BPSLC" Then
                    If f.Length = 2 AndAlso f(1).Length = 40 Then Return {ACK}
                ElseIf head.StartsWith("$") AndAlso f.Length = 1 Then
                    If keys.Contains(head.Substring(1)) Then Return {ACK}
                ElseIf cmd = "?PCUG" Then
                    upgrade = True
                    Return {ACK}
                ElseIf cmd.StartsWith("?GET") AndAlso blocks.ContainsKey(cmd.Substring(4)) Then
                    Return CType(blocks(cmd.Substring(4)).Clone(), Byte())
                ElseIf cmd.StartsWith("?SET") AndAlso blocks.ContainsKey(cmd.Substring(4)) Then
                    awaitKey = cmd.Substring(4)
                    Return {ACK}
                End If
                Return {NAK}
            End Function

            ' The block or sector data a ?SET… or write frame announced.
            Private Function Fill(ByVal p As Byte()) As Byte()
                Dim key As String = awaitKey
                awaitKey = Nothing
                If key.StartsWith("S") Then
                    Dim n As Integer = CInt(key.Substring(1))
                    Dim start As Integer
                    Dim size As Integer = SectorOf(n, start)
                    Dim status As Byte = 1
                    If p.Length = size Then
                        Dim worn As String = Nothing            ' FLASH|WORN=n: sector n takes no more writes
                        Record("FLASH").TryGetValue("WORN", worn)
                        If worn <> CStr(n) Then
                            For i As Integer = 0 To size - 1
                                flash(start + i) = flash(start + i) And p(i)   ' programming only clears bits
                            Next
                        End If
                        written(n) = p
                        status = 0
                    End If
                    Return New Byte() {0, &H20, 0, CByte(n), 0, 0, status, 0}
                End If
                If p.Length <> blocks(key).Length Then Return {NAK}
                blocks(key) = p
                Return {ACK}
            End Function

            Private Function Frame(ByVal p As Byte()) As Byte()
                Dim start As Integer
                Dim size As Integer = SectorOf(p(3), start)
                Dim status As Byte = 0
                Select Case p(1)
                    Case 0                                      ' in upgrade mode?
                    Case &H22                                   ' erase
                        If size = 0 Then status = 1
                        For i As Integer = start To start + size - 1
                            flash(i) = &HFF
                        Next
                    Case &H20                                   ' write; the sector data follows
                        If size = 0 Then status = 1 Else awaitKey = "S" & p(3)
                    Case &H21                                   ' read
                        If size > 0 Then Return Bytes(start, size)
                        status = 1
                    Case &H30                                   ' verify against the data last written
                        If size = 0 OrElse Not written.ContainsKey(p(3)) OrElse Not written(p(3)).SequenceEqual(Bytes(start, size)) Then status = 1
                    Case &H23                                   ' model
                        Return Bytes(&H3AFFD0, 16)
                    Case &H24                                   ' version
                        Return Bytes(&H3AFFE0, 16)
                    Case &HFF                                   ' restart: away a second, back in normal mode
                        upgrade = False
                        restartUntil = Date.Now.AddSeconds(1)
                        Return Nothing
                    Case Else
                        status = 1
                End Select
                Dim reply As Byte() = CType(p.Clone(), Byte())
                reply(6) = status
                Return reply
            End Function

            Private Sub Store(ByVal key As String, ByVal f As String())
                Dim rec As Dictionary(Of String, String) = Record(key)
                For Each field As String In f.Skip(1)
                    Dim eq As Integer = field.IndexOf("="c)
                    rec(field.Substring(0, eq)) = field.Substring(eq + 1)
                Next
                records(key) = rec
            End Sub

            Private Function Record(ByVal key As String) As Dictionary(Of String, String)
                Dim rec As Dictionary(Of String, String) = Nothing
                If records.TryGetValue(key, rec) Then Return rec
                Return New Dictionary(Of String, String)
            End Function

            ' Flash text up to its NUL, at most 16 bytes.
            Private Function FlashText(ByVal address As Integer) As String
                Return New String(Bytes(address, 16).TakeWhile(Function(b) b <> 0).Select(Function(b) ChrW(b)).ToArray())
            End Function

            ' A copy of size bytes of the flash from start.
            Private Function Bytes(ByVal start As Integer, ByVal size As Integer) As Byte()
                Dim part(size - 1) As Byte
                Array.Copy(flash, start, part, 0, size)
                Return part
            End Function

            ' Sector n's start and size: 0-62 are 64 KiB, 63-70 are 8 KiB from &H3F0000.
            Private Shared Function SectorOf(ByVal n As Integer, ByRef start As Integer) As Integer
                If n <= 62 Then
                    start = n * &H10000
                    Return &H10000
                ElseIf n <= 70 Then
                    start = &H3F0000 + (n - 63) * &H2000
                    Return &H2000
                End If
                Return 0
            End Function

            Private Shared Function Number(ByVal s As String) As Integer
                Dim n As Integer = -1
                Integer.TryParse(s, n)
                Return n
            End Function

            Private Shared Function Text(ByVal s As String) As Byte()
                Return Encoding.UTF8.GetBytes(s & Chr(0))
            End Function
        End Class
    End Class

End Namespace
