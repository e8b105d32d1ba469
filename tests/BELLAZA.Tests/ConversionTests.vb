Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Groups the CUtils conversion helpers by kind, one fact per kind. Some helpers are instance
''' methods, so those calls create a throwaway CUtils. Helpers that report failure through a message
''' box are run inside a MessageBoxCloser, which closes the box and keeps its text for the
''' assertion.
''' </summary>
Public Class ConversionTests
    ''' <summary>
    ''' Only Low carries a Description. This lets the description test see an attribute text, a
    ''' fallback to the member name, and the text for an undefined value.
    ''' </summary>
    Public Enum Level
        <Description("Lower level")> Low = 1
        High = 2
    End Enum

    <Fact>
    Public Sub BytesAndNumbersConvertBothWays()
        ' These byte holders receive the ByRef results and are reused, so each assertion reads
        ' what the call just before it wrote.
        Dim msb, lsb, b3, b2, b1, b0 As Byte
        CUtils.ConvertUint16ToBytes(&H1234US, msb, lsb)
        ' The split is most significant byte first: &H1234 puts &H12 in msb and &H34 in lsb.
        Assert.Equal({&H12, &H34}, {msb, lsb})
        CUtils.ConvertInt16ToBytes(-2S, msb, lsb)
        ' -2 as a 16-bit two's complement is &HFFFE, so msb gets &HFF and lsb gets &HFE.
        Assert.Equal({&HFF, &HFE}, {msb, lsb})
        CUtils.Int16ToBytes(&H1234, msb, lsb)
        Assert.Equal({&H12, &H34}, {msb, lsb})
        ' BytesToInt16 is expected to give the unsigned 65535 for &HFF,&HFF. ConvertBytesToInt16
        ' reads &HFF,&HFE as the signed -2.
        Assert.Equal(65535US, CUtils.BytesToInt16(&HFF, &HFF))
        Assert.Equal(&H1234US, CUtils.ConvertBytesToUint16(&H12, &H34))
        Assert.Equal(-2S, CUtils.ConvertBytesToInt16(&HFF, &HFE))
        ' Bytes are taken most significant first: 1*16777216 + 2*65536 + 3*256 + 4 = 16909060.
        Assert.Equal(16909060UI, CUtils.ConvertBytesToUint32(1, 2, 3, 4))
        ' The four bytes are the IEEE 754 single bit pattern, most significant byte first;
        ' &H3F800000 is 1.0.
        Assert.Equal(1.0F, CUtils.ConvertBytesToFloat(&H3F, &H80, 0, 0))
        ' With the extra argument 2 the result is expected to equal exactly 3.14F, so that
        ' argument limits the decimals kept.
        Assert.Equal(3.14F, CUtils.ConvertBytesToFloat(&H40, &H49, &HF, &HDB, 2))
        ' The array-returning overload gives the bytes least significant first (1.5F is
        ' &H3FC00000, returned as 0,0,&HC0,&H3F). The ByRef overload below gives them most
        ' significant first.
        Assert.Equal({0, 0, &HC0, &H3F}, CUtils.ConvertFloatToBytes(1.5F))
        CUtils.ConvertFloatToBytes(1.0F, b3, b2, b1, b0)
        Assert.Equal({&H3F, &H80, 0, 0}, {b3, b2, b1, b0})
        CUtils.ConvertUint32ToBytes(&H1020304UI, b3, b2, b1, b0)
        Assert.Equal({1, 2, 3, 4}, {b3, b2, b1, b0})

        ' buf starts as Nothing, and each ByteArray converter is expected to replace it with a new
        ' array of the right length.
        Dim buf As Byte() = Nothing
        CUtils.ConvertUint32ToByteArray(&H1020304UI, buf)
        Assert.Equal({1, 2, 3, 4}, buf)
        Call New CUtils().ConvertULongToByteArray(&H102030405060708UL, buf)
        Assert.Equal({1, 2, 3, 4, 5, 6, 7, 8}, buf)
        ' Bytes are read most significant first, so {1,0} is 256 and {1,2,3} is &H10203.
        Assert.Equal(256UL, CUtils.ConvertHexByteArrayToNumber({1, 0}))
        Assert.Equal(&H10203UL, CUtils.ConvertHexByeArrayToNumber({1, 2, 3}))
        ' Nine bytes do not fit in a UInt64, and the expected result is 0 rather than a truncated
        ' value.
        Assert.Equal(0UL, CUtils.ConvertHexByteArrayToNumber({1, 0, 0, 0, 0, 0, 0, 0, 0}))
        ' Eight hex digits are taken as the raw bits of a Single. The three-digit "3F8" yields NaN
        ' instead of throwing.
        Assert.Equal(1.0F, CUtils.ConvertHexToSingle("3F800000"))
        Assert.True(Single.IsNaN(CUtils.ConvertHexToSingle("3F8")))
        ' ArrayConcat treats Nothing as empty: Nothing plus {1} gives {1}, then {2,3} is appended.
        Assert.Equal({1, 2, 3}, CUtils.ArrayConcat(CUtils.ArrayConcat(Nothing, {1}), {2, 3}))

        ' CopyByteBuffer writes the 2 source bytes starting at index 1 and returns 3, the index
        ' after the last byte written. Untouched slots keep 0.
        buf = New Byte(3) {}
        Assert.Equal(3, CUtils.CopyByteBuffer(buf, 1, 2, {7, 8}, 0))
        Assert.Equal({0, 7, 8, 0}, buf)
    End Sub

    <Fact>
    Public Sub TextIsReadAsValues()
        ' These out targets are shared by the parse calls, and each assertion checks the value the
        ' call just before it wrote.
        Dim u16 As UInt16, i16 As Int16, u32 As UInt32, u64 As UInt64, b As Byte, f As Single
        ' HexStringToInt accepts a 0x prefix and returns -1 on failure, both for a prefix with no
        ' digits and for a non-hex digit.
        Assert.Equal(31, CUtils.HexStringToInt("0x1F"))
        Assert.Equal(-1, CUtils.HexStringToInt("0x"))
        Assert.Equal(-1, CUtils.HexStringToInt("G1"))
        ' Surrounding blanks are ignored and the text is read as hex, so "1A" is 26. Empty text
        ' returns False.
        Assert.True(CUtils.ConvertString2DestAddr(" 1A ", u64))
        Assert.Equal(26UL, u64)
        Assert.False(CUtils.ConvertString2DestAddr("", u64))
        ' The prefix is accepted in either case, "0X10" giving 16. A prefix with no digits fails.
        Assert.True(CUtils.ConvertString2NodeId("0X10", u16))
        Assert.Equal(16US, u16)
        Assert.False(CUtils.ConvertString2NodeId("0x", u16))
        Assert.True(CUtils.ConvertString2Uint16("12", u16))
        Assert.Equal(12US, u16)
        ' Hex text is taken as the raw 16-bit pattern, so "0xFFFF" becomes -1. Decimal "40000" is
        ' out of the Int16 range and is refused.
        Assert.True(CUtils.ConvertString2Int16("0xFFFF", i16))
        Assert.Equal(-1S, i16)
        Assert.False(CUtils.ConvertString2Int16("40000", i16))
        Assert.True(CUtils.ConvertString2Uint32("0x10000", u32))
        Assert.Equal(65536UI, u32)
        Assert.True(CUtils.ConvertString2Uint64("18446744073709551615", u64))
        Assert.Equal(UInt64.MaxValue, u64)

        ' Empty text succeeds and yields 255. "300" does not fit a byte, returns False and leaves
        ' 0.
        Assert.True(CUtils.ConvertStringToByteValue("", b))
        Assert.Equal(255, b)
        Assert.True(CUtils.ConvertStringToByteValue("0x1F", b))
        Assert.Equal(31, b)
        Assert.False(CUtils.ConvertStringToByteValue("300", b))
        Assert.Equal(0, b)
        ' Text with a comma is expected to parse as 1.5. The next assertion builds its expectation
        ' from the current culture because FixGlobalizationChar swaps "." for that culture's
        ' decimal separator.
        Assert.True(CUtils.ConvertStringToFloat("1,5", f))
        Assert.Equal(1.5F, f)
        Assert.Equal("2" & Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator & "5", CUtils.FixGlobalizationChar("2.5"))

        Dim buf As Byte() = Nothing
        ' Tokens are separated by blanks and hold one or two hex digits each: "0A FF 1" gives
        ' 10,255,1. Text of blanks only succeeds but sets buf to Nothing.
        Assert.True(CUtils.ConvertStringToByteArray("0A FF 1", buf))
        Assert.Equal({10, 255, 1}, buf)
        Assert.True(CUtils.ConvertStringToByteArray(" ", buf))
        Assert.Null(buf)
        ' Each character becomes its code. With True and 4, "ABCDE" is cut to four bytes; with
        ' False, the length is the text's own.
        Assert.True(CUtils.ConvertOneStringToByteArray("ABCDE", buf, True, 4))
        Assert.Equal({&H41, &H42, &H43, &H44}, buf)
        Assert.True(CUtils.ConvertOneStringToByteArray("AB", buf, False, 0))
        Assert.Equal({&H41, &H42}, buf)
        ' A string mixing "A" with ChrW(255) is valid, while one made only of ChrW(255) is not.
        Assert.True(CUtils.ValidString("A" & ChrW(255)))
        Assert.False(CUtils.ValidString(ChrW(255) & ChrW(255)))

        ' Each hex digit after the leading v becomes one element ("1A3" gives 1,10,3). A shorter
        ' "12" is padded with 0 to three elements.
        Assert.True(New CUtils().ConvertFWVersionStringToArray("v1A3", buf))
        Assert.Equal({1, 10, 3}, buf)
        Assert.True(New CUtils().ConvertFWVersionStringToArray("12", buf))
        Assert.Equal({1, 2, 0}, buf)
        ' A non-hex digit makes the call return False and show an internal-error message box,
        ' which the closer dismisses and records.
        Using closer As New MessageBoxCloser()
            Assert.False(New CUtils().ConvertFWVersionStringToArray("1G", buf))
            Assert.Contains("[Internal Error]", closer.Texts.Single())
        End Using
    End Sub

    <Fact>
    Public Sub ValuesAreWrittenAsText()
        Dim str As String = Nothing
        Dim idx As Integer = 0
        ' Without a range the bytes are written as two uppercase digits each, with no separators.
        ' With start 1 and count 2 the text gains a "(02 bytes)" count and a space after each
        ' byte.
        Assert.Equal("0A0B", CUtils.ByteArrayToHexString(New Byte() {10, 11}))
        Assert.Equal("(02 bytes) 0B 0C ", CUtils.ByteArrayToHexString({10, 11, 12}, 1, 2))
        ' Ten bytes are cut into rows of four, the last holding the remaining two. Each row is in
        ' the same counted format.
        Assert.Equal({"(04 bytes) 00 01 02 03 ", "(04 bytes) 04 05 06 07 ", "(02 bytes) 08 09 "},
                     CUtils.ByteArrayToHexStrings({0, 1, 2, 3, 4, 5, 6, 7, 8, 9}, 0, 3, 4, True))
        ' The value is padded to four digits. &H12345 needs five digits, so the result is an empty
        ' string rather than a truncated one.
        Assert.Equal("00FF", New CUtils().FormatHexToString(255, 4))
        Assert.Equal("", New CUtils().FormatHexToString(&H12345, 4))
        ' The 64-bit address is written as sixteen zero-padded hex digits.
        CUtils.Convert64BitXbeeAddrToString(&H1AUL, str)
        Assert.Equal("000000000000001A", str)

        ' idx is ByRef and is expected to stop at 4 after a request for 3 characters from index 0,
        ' giving "A B".
        Assert.True(CUtils.ConvertBytesToString({&H20, &H41, 0, &H42, &H43}, idx, 3, str))
        Assert.Equal({"A B", "4"}, {str, idx.ToString()})
        idx = 0
        ' Here idx ends at 3, past the whole buffer, although only 2 characters were asked for.
        Assert.True(CUtils.ConvertBytesToString_2_TIDE({&H41, &H42, &H43}, idx, 2, str))
        Assert.Equal({"AB", "3"}, {str, idx.ToString()})
        ' A request longer than the buffer returns False and sets str to "".
        Assert.False(CUtils.ConvertBytesToString({&H41}, idx, 5, str))
        Assert.Equal("", str)
        ' Only bytes 4 to 7 are used, last byte first, each printed as two hex digits:
        ' &H12,&H34,&H56,&H78 gives "12345678".
        Assert.Equal("12345678", CUtils.ConvertMBUS_ByteToSN({0, 0, 0, 0, &H78, &H56, &H34, &H12}))

        ' Sizes under 1024 stay in bytes. 1536 is 1.5 KB and is shown rounded to "2 KB". 1572864
        ' keeps one decimal as "1.5 MB". The exact byte count follows in parentheses with group
        ' separators.
        Assert.Equal("512 bytes (512 bytes)", CUtils.ConvertSize(512))
        Assert.Equal("1000 bytes (1,000 bytes)", CUtils.ConvertSize(1000))
        Assert.Equal("2 KB (1,536 bytes)", CUtils.ConvertSize(1536))
        Assert.Equal("1.5 MB (1,572,864 bytes)", CUtils.ConvertSize(1572864))
        ' 1125899906842624 is 1024 to the fifth power, and the result is Nothing.
        Assert.Null(CUtils.ConvertSize(1125899906842624))
    End Sub

    <Fact>
    Public Sub DatesAndTimestampsConvert()
        Dim utils As New CUtils()
        Dim d As DateTime
        ' The date text is turned into seconds since the Unix epoch: the day after the epoch is
        ' 86400. Time_tToDate reverses it.
        Assert.Equal(86400UI, CUtils.DateToTime_t("1970/01/02"))
        Assert.Equal(New Date(1970, 1, 2), CUtils.Time_tToDate(86400))
        ' Index 31 lands on the first day of the second month, so index 0 is the first day of the
        ' year.
        Assert.Equal(New Date(2024, 2, 1), CUtils.convertDayOfYearToDate(31, 2024))

        ' The timestamp keeps a two-digit year, read as an offset from 2000, so 24 becomes 2024.
        Dim ts As t_TIMESTAMP = CUtils.ConvertBytesToTimeStamp(24, 3, 5, 10, 20, 30)
        Assert.Equal({24, 3, 5, 10, 20, 30}, {ts.Year, ts.Month, ts.Day, ts.Hour, ts.Minute, ts.Second})
        Assert.True(CUtils.ConvertTimeStampToDate(24, 3, 5, 10, 20, 30, d, False))
        Assert.Equal(New Date(2024, 3, 5, 10, 20, 30), d)
        ' Month 13 cannot form a date, and the call returns False.
        Assert.False(CUtils.ConvertTimeStampToDate(24, 13, 5, 10, 20, 30, d, False))
        Assert.Equal(ts, CUtils.ConvertDateToTimestamp(New Date(2024, 3, 5, 10, 20, 30)))
        Assert.True(CUtils.ConvertTMTCTimeStampToDate2(ts, d))
        Assert.Equal(New Date(2024, 3, 5, 10, 20, 30), d)
        ' The first format is year first with a semicolon before the time. The second is day first
        ' with a space. FormatInizioPeriodo keeps only day and month.
        Assert.Equal("2024/03/05;10:20:30", utils.FormatDateTimeToString(ts))
        Assert.Equal("05/03/2024 10:20:30", utils.FormatDateTimeToString2(ts))
        Assert.Equal("05/03", utils.FormatInizioPeriodo(ts))

        ' Day 0 makes the timestamp invalid. Conversion returns False with DateTime.MinValue, the
        ' long format gives "", and the short format prints both fields as 00 even though the
        ' month is 3.
        ts.Day = 0
        Assert.False(CUtils.ConvertTMTCTimeStampToDate2(ts, d))
        Assert.Equal(DateTime.MinValue, d)
        Assert.Equal("", utils.FormatDateTimeToString2(ts))
        Assert.Equal("00/00", utils.FormatInizioPeriodo(ts))

        ' The first six characters are read as yyMMdd. A string too short for that, or one that
        ' starts with a letter, yields the minimum date.
        Assert.Equal(New Date(2024, 3, 5), CUtils.ConvertInstallDateStringToDate("240305D0001"))
        Assert.Equal(Date.MinValue, CUtils.ConvertInstallDateStringToDate("2403"))
        Assert.Equal(New Date(2024, 3, 5), CUtils.ExtractChInstDateFromString("240305D0001"))
        Assert.Equal(DateTime.MinValue, CUtils.ExtractChInstDateFromString("D0001"))
    End Sub

    <Fact>
    Public Sub DevicesAreNamedFromFamilyTypeAndModel()
        ' Known family, type and model values give a name with a trailing blank. An unknown
        ' combination lists F, T and M as they were passed.
        Assert.Equal("AWARE ", New CUtils().GetModelNameFromDTF(2, 6, 2))
        Assert.Equal("TIDE ", New CUtils().GetModelNameFromDTF(1, 4, 2))
        Assert.Equal("UNKNOWN : F= 9T= 0M= 1", New CUtils().GetModelNameFromDTF(9, 0, 1))
        ' Each is-predicate takes family, type and model. For isMBUS the model decides, 11 passing
        ' and 10 failing with the same family and type.
        Assert.True(CUtils.isDHARMA(5, 6, 99))
        Assert.True(CUtils.isGRADO(1, 3, 0))
        Assert.True(CUtils.isTide(1, 2, 0))
        Assert.True(CUtils.isJUST(1, 1, 0))
        Assert.False(CUtils.isJUST(1, 2, 0))
        Assert.True(CUtils.isMBUS(1, 2, 11))
        Assert.False(CUtils.isMBUS(1, 2, 10))
        ' Within family 1 type 2, model 5 gives 4 and model 7 gives 2. Family 1 type 3 gives 4
        ' even for model 42, and family 2 gives 1.
        Assert.Equal(4, CUtils.FromFamTypeModToKTs(1, 2, 5))
        Assert.Equal(2, CUtils.FromFamTypeModToKTs(1, 2, 7))
        Assert.Equal(4, CUtils.FromFamTypeModToKTs(1, 3, 42))
        Assert.Equal(1, CUtils.FromFamTypeModToKTs(2, 2, 5))
    End Sub

    <Fact>
    Public Sub SerialNumberAndMailAreChecked()
        ' checkDigit starts at -1, so the later assertions show the method overwrote it.
        Dim checkDigit As Integer = -1
        ' Eight digits are checked against a computed check digit, which is returned ByRef: 0 for
        ' "12345670". "00000015" fails and reports 7, so "00000017" passes. Seven digits or a
        ' letter fail.
        Assert.True(CUtils.CheckSerialNumber("12345670", checkDigit))
        Assert.Equal(0, checkDigit)
        Assert.False(CUtils.CheckSerialNumber("00000015", checkDigit))
        Assert.Equal(7, checkDigit)
        Assert.True(CUtils.CheckSerialNumber("00000017"))
        Assert.False(CUtils.CheckSerialNumber("1234567"))
        Assert.False(CUtils.CheckSerialNumber("1234A670"))

        ' Surrounding blanks are tolerated, and dotted names and subdomains pass. A leading dot
        ' fails, and so does the ".info" address.
        Assert.True(CUtils.CheckMail(" first.last@mail.example.com "))
        Assert.False(CUtils.CheckMail("name@example.info"))
        Assert.False(CUtils.CheckMail(".name@example.com"))
    End Sub

    <Fact>
    Public Sub EnumsGiveNamesAndDescriptions()
        ' GetEnumNames keeps declaration order, while GetSortedEnumNames sorts alphabetically. A
        ' type that is not an enum throws ArgumentException.
        Assert.Equal({"Low", "High"}, CUtils.GetEnumNames(GetType(Level)))
        Assert.Equal({"High", "Low"}, New CUtils().GetSortedEnumNames(GetType(Level)))
        Assert.Throws(Of ArgumentException)(Function() CUtils.GetEnumNames(GetType(String)))
        ' The Description text is used when present, the member name otherwise, and "reserved" for
        ' a value with no member such as 7.
        Assert.Equal("Lower level", CUtils.GetDescription(Level.Low))
        Assert.Equal("High", CUtils.GetDescription(Level.High))
        Assert.Equal("reserved", CUtils.GetDescription(CType(7, Level)))
    End Sub

    <Fact>
    Public Sub ExtendedAsciiIsPercentEncodedAndDecoded()
        ' "%" becomes %25 and "é" becomes %E9, its single-byte code. Other ASCII is left as is,
        ' and decoding restores the text.
        Dim encoded As String = CUtils.ExtendedAsciiPercentEncoding("100% café")

        Assert.Equal("100%25 caf%E9", encoded)
        Assert.Equal("100% café", CUtils.ExtendedAsciiPercentDecoding(encoded))
    End Sub

    <Fact>
    Public Sub BytesAreSavedAndReadBack()
        ' GetTempFileName creates an empty file that the save then overwrites.
        Dim filename As String = Path.GetTempFileName()

        Assert.True(CUtils.SaveByteStreamData(filename, {1, 2, 3}))
        ' ReadBinaryData returns at most the requested count. Asking for 10 from a 3-byte file
        ' gives just the 3.
        Assert.Equal({1, 2}, CUtils.ReadBinaryData(filename, 2))
        Assert.Equal({1, 2, 3}, CUtils.ReadBinaryData(filename, 10))
        Assert.Equal({1, 2, 3}, CUtils.FileToMemoryStream(filename).ToArray())
        ' The target folder is really a file, so saving returns False instead of throwing.
        Assert.False(CUtils.SaveByteStreamData(Path.Combine(filename, "x.bin"), {1}))
    End Sub

    <Fact>
    Public Sub WaitTimePumpsMessagesWhileItWaits()
        Dim ticks As Integer = 0
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' The timer runs on the test's thread, so it can only tick if waitTime processes Windows
        ' messages while it waits. A tick count above zero shows that it does.
        Using timer As New Timer With {.Interval = 20}
            AddHandler timer.Tick, Sub() ticks += 1
            timer.Start()
            CUtils.waitTime(200)
        End Using

        Assert.True(watch.ElapsedMilliseconds >= 200)
        Assert.True(ticks > 0)
    End Sub
End Class
