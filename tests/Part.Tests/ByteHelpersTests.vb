''' <summary>
''' Checks the byte helpers of UsbFsm12ServerClass. ReverseTo* reads multi-byte values most
''' significant byte first, and each Convert* writes bytes that the matching ReverseTo* reads back
''' unchanged. Strings are padded with spaces, NULs inside them are skipped, and a packed date comes
''' out as digits in a fixed field order.
''' </summary>
Public Class ByteHelpersTests
    Private ReadOnly server As New UsbFsm12ServerClass()

    <Fact>
    Public Sub ReverseReadsBigEndianValues()
        Dim bytes As Byte() = {&H1, &H2, &H0, &H0, &H1, &H0}
        Assert.Equal(CShort(258), server.ReverseToInt16(bytes, 0))
        ' Bytes 2 to 5 are {0,0,1,0}, which big-endian gives 1*256 = 256, just as bytes {1,2} at
        ' offset 0 give 1*256+2 = 258.
        Assert.Equal(256, server.ReverseToInt32(bytes, 2))
        ' Two Int16 values from offset 0 are {1,2} = 258 and {0,0} = 0.
        Assert.Equal(New Short() {258, 0}, server.ReverseToInt16Array(bytes, 0, 2))
    End Sub

    <Fact>
    Public Sub ConvertWritesWhatReverseReads()
        Dim bytes(15) As Byte
        server.ConvertInt64(-5L, bytes, 0)
        server.ConvertDouble(1.5, bytes, 8)
        Assert.Equal(-5L, server.ReverseToInt64(bytes, 0))
        Assert.Equal(1.5, server.ReverseToDouble(bytes, 8))
        server.ConvertSingle(-2.25F, bytes, 4)
        Assert.Equal(-2.25F, server.ReverseToSingle(bytes, 4))
    End Sub

    <Fact>
    Public Sub StringsArePaddedAndNullsSkipped()
        Dim bytes(4) As Byte
        server.ConvertString("AB", bytes, 0, 5)
        ' Positions 2 and 3 get spaces (&H20) and the fifth of the five bytes is expected to be 0.
        Assert.Equal(New Byte() {&H41, &H42, &H20, &H20, 0}, bytes)
        ' The NUL between A and B is skipped rather than ending the string.
        Assert.Equal("AB", server.ReverseToString(New Byte() {&H41, 0, &H42}, 0, 3))
    End Sub

    <Fact>
    Public Sub ReverseToDateOrdersTheFields()
        ' years 5, minutes 30, hours 12, days 31, months 12, day of week 3, hundredths 99
        Dim bits As String = "000101" & "011110" & "1100" & "11111" & "01100" & "011" & "000" & "1100011" & "0" & "00000000"
        Dim bytes(5) As Byte
        For i As Integer = 0 To 5
            ' Convert.ToByte with base 2 reads each 8-character slice most significant bit first.
            bytes(i) = Convert.ToByte(bits.Substring(i * 8, 8), 2)
        Next
        ' Fields in the output order: hundredths 99, month 12, day 31, hour 12, minute 30, year
        ' 05, weekday 3.
        Assert.Equal("9912311230053", server.ReverseToDate(bytes, 0))
    End Sub
End Class
