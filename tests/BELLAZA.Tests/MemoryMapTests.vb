''' <summary>
''' Checks the CUtils memory-map routines against a DataTable whose rows give Offset, Size, Format,
''' Pos, Value and Label for a 14-byte block. The block holds four ASCII characters, an MSB/LSB byte
''' pair, a 16-bit INT, a FLOAT and a two-byte raw BYTE row. PopulateRawArrayIntoTable decodes a
''' packet into the Value column. GetPacketDataFromTable, GetPacketDataFromTable2 and
''' GetParamFromMemMapRow encode values back into bytes, and MemMap_SearchAddrRow and
''' GetInfoFromDataTable find rows. PACKET is the shared encoded form, so decoding and encoding meet
''' the same bytes. MemMap builds a fresh table for each test because tests overwrite cells.
''' </summary>
Public Class MemoryMapTests
    Private Shared Function MemMap() As DataTable
        Dim dt As New DataTable()
        For Each col As String In {"Offset", "Size", "Format", "Pos", "Value", "Label"}
            dt.Columns.Add(col)
        Next
        ' Value cells mix hex text ("0x12") and decimal text ("52", which is &H34). The encoder
        ' reads both, as the round trip to PACKET shows.
        dt.Rows.Add("0000", "4", "ASCII", "", "ABCD", "Name")
        dt.Rows.Add("0004", "1", "BYTE", "MSB", "0x12", "High")
        dt.Rows.Add("0005", "1", "BYTE", "LSB", "52", "Low")
        dt.Rows.Add("0006", "2", "INT", "", "0x1234", "Count")
        dt.Rows.Add("0008", "4", "FLOAT", "", "1.5", "Gain")
        ' A BYTE row of size 2 holds one value per byte, separated by blanks.
        dt.Rows.Add("000C", "2", "BYTE", "", "0x0A 11", "Raw")
        Return dt
    End Function

    Private Shared Function Values(dt As DataTable) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) r("Value").ToString()).ToArray()
    End Function

    Private Shared ReadOnly PACKET As Byte() = {&H41, &H42, &H43, &H44, &H34, &H12, &H34, &H12, 0, 0, &HC0, &H3F, &HA, &HB}

    <Fact>
    Public Sub PacketIsDecodedIntoTheValueColumn()
        Dim dt As DataTable = MemMap()

        ' The last argument picks hex output. The MSB/LSB pair and the INT are read least
        ' significant byte first, so &H34,&H12 gives 0x12 to the MSB row and 0x34 to the LSB row.
        ' The INT text ends with a blank.
        Assert.True(CUtils.PopulateRawArrayIntoTable(dt, 0, PACKET.Length, PACKET, True))
        Assert.Equal({"ABCD", "0x12", "0x34", "0x1234 ", "1.5", "0x0A 0x0B"}, Values(dt))

        ' Decimal output over offsets 4 to 7 touches only the pair and the INT: 18, 52, and 65535
        ' for &HFF,&HFF.
        Assert.True(CUtils.PopulateRawArrayIntoTable(dt, 4, 4, {&H34, &H12, &HFF, &HFF}, False))
        Assert.Equal({"18", "52", "65535 "}, Values(dt).Skip(1).Take(3))
    End Sub

    <Fact>
    Public Sub LsbFirstPairAndShortAsciiAreDecoded()
        Dim dt As DataTable = MemMap()
        dt.Rows(1)("Pos") = "LSB"
        dt.Rows(2)("Pos") = "MSB"

        ' Swapping the Pos labels swaps the rows' bytes, so the MSB mark, not the row order, picks
        ' the high byte.
        Assert.True(CUtils.PopulateRawArrayIntoTable(dt, 0, 6, {&H41, &H42, &H43, &H44, &H34, &H12}, True))
        Assert.Equal({"ABCD", "0x34", "0x12"}, Values(dt).Take(3))

        ' Two bytes against a four-character ASCII row give "AB" rather than a failure.
        Assert.True(CUtils.PopulateRawArrayIntoTable(dt, 0, 2, {&H41, &H42}, True))
        Assert.Equal("AB", Values(dt)(0))
    End Sub

    <Fact>
    Public Sub DecodingFailsOnAnUnknownAddressOrAnOddRawSize()
        Dim dt As DataTable = MemMap()
        Using closer As New MessageBoxCloser()
            ' Offset 2 lies inside the ASCII row. The call shows two messages, invalid offset and
            ' then not part of the map, and returns False.
            Assert.False(CUtils.PopulateRawArrayIntoTable(dt, 2, 4, PACKET, True))
            Assert.Contains("Invalid Offset", closer.Texts(0))
            Assert.Contains("not part of the MemoryMap", closer.Texts(1))

            ' With the raw row's size made odd, a three-byte decode at &HC fails with the
            ' "Expected MSB" message.
            dt.Rows(5)("Size") = "3"
            Assert.False(CUtils.PopulateRawArrayIntoTable(dt, &HC, 3, PACKET, True))
            Assert.Contains("Expected MSB", closer.Texts(2))
        End Using
    End Sub

    <Fact>
    Public Sub RowsAreEncodedIntoAPacket()
        Dim dt As DataTable = MemMap()
        Dim packet As Byte() = Nothing

        ' The end offset of 100 lies past the map, and encoding stops after the last row, giving
        ' exactly the 14 bytes of PACKET.
        Assert.True(CUtils.GetPacketDataFromTable(dt, 0, 100, packet))
        Assert.Equal(PACKET, packet)

        Assert.True(CUtils.GetPacketDataFromTable(dt, 4, 7, packet))
        Assert.Equal({&H34, &H12, &H34, &H12}, packet)

        ' Encoding starts at the row labelled Count and takes 6 bytes, the INT and then the FLOAT.
        Assert.True(CUtils.GetPacketDataFromTable2(dt, "Count", 6, packet))
        Assert.Equal({&H34, &H12, 0, 0, &HC0, &H3F}, packet)

        ' "fast" cannot be read as a FLOAT, so both encoders return False.
        dt.Rows(4)("Value") = "fast"
        Assert.False(CUtils.GetPacketDataFromTable(dt, 0, 100, packet))
        Assert.False(CUtils.GetPacketDataFromTable2(dt, "Count", 6, packet))
    End Sub

    <Fact>
    Public Sub EmptyValuesAreEncodedAsErasedBytes()
        Dim dt As DataTable = MemMap()
        For Each row As DataRow In dt.Rows
            row("Value") = ""
        Next
        dt.Rows(0)("Value") = "AB"
        Dim packet As Byte() = Nothing

        Assert.True(CUtils.GetPacketDataFromTable(dt, 0, 100, packet))

        ' The empty ASCII value "AB" is padded with zero bytes to its size of 4. Every other empty
        ' value becomes &HFF bytes.
        Assert.Equal({&H41, &H42, 0, 0, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}, packet)
    End Sub

    <Fact>
    Public Sub OneRowGivesItsParameter()
        Dim dt As DataTable = MemMap()
        Dim nextRow, startAddr, size As Integer
        Dim packet As Byte() = Nothing

        ' The MSB row is joined with the LSB row into one 2-byte parameter at offset 4. nextRow
        ' therefore skips to 3.
        Assert.True(CUtils.GetParamFromMemMapRow(dt, 1, nextRow, startAddr, size, packet))
        Assert.Equal({3, 4, 2}, {nextRow, startAddr, size})
        Assert.Equal({&H34, &H12}, packet)

        dt.Rows(4)("Value") = "fast"
        Assert.False(CUtils.GetParamFromMemMapRow(dt, 4, nextRow, startAddr, size, packet))
    End Sub

    <Fact>
    Public Sub LookupsFindRowsByOffsetAndByLabel()
        Dim dt As DataTable = MemMap()
        Dim row As Integer = -1
        Dim addr, size As UInt16
        Dim format As String = "", range As String = "x", pos As String = ""

        ' GetInfoFromDataTable matches the label case-sensitively. range starts as "x" so the
        ' assertion shows it is overwritten with "".
        Assert.True(CUtils.MemMap_SearchAddrRow(dt, 6, row))
        Assert.Equal(3, row)
        Assert.True(CUtils.GetInfoFromDataTable(dt, "Low", addr, size, format, range, pos))
        Assert.Equal({5US, 1US}, {addr, size})
        Assert.Equal({"BYTE", "", "LSB"}, {format, range, pos})
        Assert.False(CUtils.GetInfoFromDataTable(dt, "low", addr, size, format, range, pos))

        Dim packet As Byte() = Nothing
        ' The offset &H8000 is above Int16.MaxValue. The lookup still finds the row and the
        ' encoder writes the INT least significant byte first.
        dt.Rows.Add("8000", "2", "INT", "", "0x5678", "Top")
        Using closer As New MessageBoxCloser()
            Assert.True(CUtils.MemMap_SearchAddrRow(dt, &H8000, row))
            Assert.Equal(6, row)
            Assert.True(CUtils.GetPacketDataFromTable2(dt, "Top", 2, packet))
            Assert.Equal({&H78, &H56}, packet)
        End Using
    End Sub
End Class
