' Converts between a device memory map held in a DataTable and the raw byte packets exchanged with
' the device, and also holds many standalone numeric, text, date, file and table helpers.
' Memory-map rows carry Offset (hex), Size, Format, Pos, Label and Value columns and are loaded
' from a workbook sheet or a semicolon-separated file. MemMap_SearchAddrRow finds the row for an
' address, GetParamFromMemMapRow encodes one parameter, GetPacketDataFromTable joins parameters up
' to a block size, and PopulateRawArrayIntoTable decodes a received packet back into the Value
' cells. In those packets, 16-bit words are stored low byte first, while ConvertBytesToUint32 and
' the ...ToByteArray helpers use big-endian order. The class keeps no state except one constant,
' and many members report failures through message boxes or a False or default result rather than
' by throwing.
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection

Imports System.Security.Cryptography
''' <summary>
''' No member depends on instance state, but the non-Shared ones (for example FormatHexToString,
''' GetModelNameFromDTF and ConvertCSVStringToDataTable) still need an instance to be called.
''' </summary>
Public Class CUtils
    ''' <summary>
    ''' Length that CheckSerialNumber requires: seven digits that feed the weighted sum, followed by
    ''' one trailing check digit.
    ''' </summary>
    Private Const SERIAL_NUMBER_LENGTH As Integer = 8
    ''' <summary>
    ''' Selects which worksheet MemMapPage_Load queries. That method takes a plain Byte, so any
    ''' other value makes it close the connection and return False.
    ''' </summary>
    <Serializable()> _
 Public Enum e_MEMMAP_TYPE As System.Byte
        INFO_TABLE = 1
        CONFIG_TABLE = 2
        DATA_TABLE = 3
    End Enum
    'Conversion
    Public Shared Function PopulateRawArrayIntoTable(ByRef dt As DataTable, ByVal StartAddr As Integer, ByVal PacketSizeByte As Integer, ByVal DataPacket As Byte(), ByVal boShowHex As Boolean) As Boolean
        ' Decodes a raw packet received for StartAddr into the Value column, starting at the row
        ' whose Offset equals StartAddr; it is the reverse of GetParamFromMemMapRow. Two cursors
        ' move together: j indexes the packet and i indexes the table row. Each Format case
        ' consumes its bytes and leaves j on the last byte it used, so that Next j lands on the
        ' first unused byte. Each case also moves i past the rows it filled.
        Dim RowIdx As Integer
        Dim i As Integer
        Dim j As Integer
        Dim MSB As Byte
        Dim LSB As Byte
        Dim myrow As DataRow
        Dim Format As String, Position As String, Label As String
        Dim SizeValue As Integer, RowOffset As String, AsciiValue As String = ""
        Dim NumDec As Integer

        Try
            NumDec = -1
            ' The search shows its own message box on failure, so on this path the user sees two
            ' messages.
            If Not MemMap_SearchAddrRow(dt, StartAddr, RowIdx) Then
                MessageBox.Show("The StartAddress is not part of the MemoryMap", "CSPROD_SetParamConfigToMemMap")
                Return False
            End If

            i = RowIdx

            For j = 0 To PacketSizeByte - 1
                If i > dt.Rows.Count - 1 Then Exit For
                myrow = dt.Rows(i)
                RowOffset = Convert.ToInt16(myrow("Offset").ToString, 16)
                Format = myrow("Format").ToString
                Position = myrow("Pos").ToString
                SizeValue = myrow("Size")
                AsciiValue = myrow("Value").ToString
                Select Case Format
                    ' Each of the Size bytes becomes one character through Chr, which maps codes
                    ' above 127 through the current ANSI code page. A packet that ends early gives
                    ' a shorter string.
                    Case "ASCII"
                        AsciiValue = ""
                        For k As Integer = 0 To SizeValue - 1
                            If j > DataPacket.Length - 1 Then Exit For
                            AsciiValue = AsciiValue & Chr(DataPacket(j))
                            j = j + 1
                        Next
                        myrow("Value") = AsciiValue
                        i = i + 1

                        ' The inner loop left j one past the last character; stepping back keeps
                        ' Next j from skipping a byte.
                        j = j - 1
                    ' The packet holds a 16-bit word low byte first, so DataPacket(j) is the LSB
                    ' and DataPacket(j + 1) the MSB. Both are read before Pos is checked, which
                    ' needs j + 1 to lie inside the packet.
                    Case "BYTE", "BOOL"
                        MSB = DataPacket(j + 1)
                        LSB = DataPacket(j)
                        ' An "MSB" row is followed by its partner row. With packet bytes 0x34,
                        ' 0x12 at j, this row shows 0x12 and the next row shows 0x34. One word
                        ' fills both rows, so i moves by two and j by two.
                        If (Position = "MSB") Then
                            If boShowHex = True Then
                                AsciiValue = "0x" & MSB.ToString("X2")
                            Else
                                AsciiValue = MSB.ToString
                            End If
                            myrow("Value") = Trim(AsciiValue)
                            i = i + 1
                            myrow = dt.Rows(i)
                            If boShowHex = True Then
                                AsciiValue = "0x" & LSB.ToString("X2")
                            Else
                                AsciiValue = LSB.ToString
                            End If
                            j = j + 1
                            myrow("Value") = Trim(AsciiValue)
                            i = i + 1
                        ElseIf Position = "LSB" Then
                            If boShowHex = True Then
                                AsciiValue = "0x" & LSB.ToString("X2")
                            Else
                                AsciiValue = LSB.ToString
                            End If
                            myrow("Value") = Trim(AsciiValue)
                            i = i + 1
                            myrow = dt.Rows(i)
                            If boShowHex = True Then
                                AsciiValue = "0x" & MSB.ToString("X2")
                            Else
                                AsciiValue = MSB.ToString
                            End If
                            j = j + 1
                            myrow("Value") = Trim(AsciiValue)
                            i = i + 1
                        Else
                            If (SizeValue Mod 2 <> 0) Then
                                MessageBox.Show("Something wrong at line " & j.ToString & " Expected MSB")
                                Return False
                            End If
                            AsciiValue = ""
                            For k As Integer = 0 To CInt(SizeValue / 2) - 1
                                If boShowHex = True Then
                                    AsciiValue = AsciiValue & "0x" & DataPacket(j + k * 2).ToString("X2") & " "
                                    AsciiValue = AsciiValue & "0x" & DataPacket(j + k * 2 + 1).ToString("X2") & " "
                                Else
                                    AsciiValue = AsciiValue & DataPacket(j + k * 2).ToString & " "
                                    AsciiValue = AsciiValue & DataPacket(j + k * 2 + 1).ToString & " "
                                End If
                            Next
                            ' The net advance is Size bytes: add Size, then step back one so that
                            ' Next j lands on the next row's first byte.
                            j = j + SizeValue
                            myrow("Value") = Trim(AsciiValue)
                            j = j - 1
                            i = i + 1
                        End If
                    ' An INT row holds Size / 2 words, each read low byte first. Packet bytes
                    ' 0x34, 0x12 give 4660, or 0x1234 in hex mode. Several words are written
                    ' space-separated, with a trailing space.
                    Case "INT"
                        AsciiValue = ""
                        For k As Integer = 0 To CInt(SizeValue / 2) - 1
                            MSB = DataPacket(j + 1)
                            LSB = DataPacket(j)
                            j = j + 1
                            j = j + 1
                            Dim val As Integer = MSB * 256 + LSB
                            If boShowHex = True Then
                                AsciiValue = AsciiValue & "0x" & val.ToString("X4") & " "
                            Else
                                AsciiValue = AsciiValue & val.ToString & " "
                            End If
                        Next
                        j = j - 1
                        myrow("Value") = AsciiValue
                        i = i + 1
                    ' Takes exactly four packet bytes in order and lets BitConverter read them in
                    ' the machine's byte order; the Size column plays no part here.
                    Case "FLOAT"
                        Dim FloatValue As Single
                        Dim ByteIn32(3) As Byte
                        ByteIn32(0) = DataPacket(j)
                        j = j + 1
                        ByteIn32(1) = DataPacket(j)
                        j = j + 1
                        ByteIn32(2) = DataPacket(j)
                        j = j + 1
                        ByteIn32(3) = DataPacket(j)
                        j = j + 1

                        FloatValue = System.BitConverter.ToSingle(ByteIn32, 0)

                        myrow("Value") = FloatValue.ToString
                        ' When the text is not numeric (NaN or an infinity), the cell shows the
                        ' four raw bytes in parentheses followed by that text. Each pass rewrites
                        ' the cell, so after the last pass it holds all four bytes.
                        If IsNumeric(FloatValue.ToString) = False Then
                            AsciiValue = ""
                            For k As Integer = 0 To 3
                                AsciiValue = AsciiValue & "0x" & ByteIn32(k).ToString("X2") & " "
                                myrow("Value") = "(" & AsciiValue & ") " & FloatValue.ToString
                            Next
                        End If
                        ' The four increments left j one past the float; stepping back lets Next j
                        ' land on the next byte.
                        j = j - 1
                        i = i + 1
                End Select
            Next j
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fill MemMap Sheet Failed")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Linear search for the first row whose Offset, read as hex, equals StartAddr; on a hit it
    ''' returns that zero-based row index. The scan stops at the first Offset that does not parse
    ''' (for example a blank cell), so later rows are never found. On a miss it shows a message and
    ''' leaves CurrentRow unchanged. Example: Offsets "0000", "0002", "0004" with StartAddr 4 give
    ''' CurrentRow 2.
    ''' </summary>
    Public Shared Function MemMap_SearchAddrRow(ByVal dt As DataTable, ByVal StartAddr As Integer, ByRef CurrentRow As Integer) As Boolean
        Dim RowAddr As Integer
        Dim RowStart As String
        Dim i As Integer
        Dim boAddrOK As Boolean = False

        For i = 0 To dt.Rows.Count - 1
            RowStart = dt.Rows(i)("Offset").ToString
            Try
                RowAddr = Convert.ToUInt16(RowStart, 16)
            Catch ex As Exception

                Exit For
            End Try
            If StartAddr = RowAddr Then
                boAddrOK = True
                Exit For
            End If
        Next

        If boAddrOK = False Then
            MessageBox.Show("Invalid Offset", "CSPROD_MemMap_SearchAddrRow")
            Return False
        Else
            ' Exit For leaves i on the matching row; a loop that ran to the end would leave i at
            ' Rows.Count.
            CurrentRow = i
            Return True
        End If

    End Function

    ''' <summary>
    ''' Encodes the memory-map row at RowIdx into the bytes sent to the device; it is the inverse of
    ''' PopulateRawArrayIntoTable. NextRowIdx tells the caller where the next parameter starts. That
    ''' is RowIdx + 1 normally, or RowIdx + 2 when an MSB/LSB pair of rows is folded into one word.
    ''' SizeValue returns the number of bytes produced and StartAddr the row's hex Offset. Bytes
    ''' that a case does not write stay 0, the array's default.
    ''' </summary>
    Public Shared Function GetParamFromMemMapRow(ByVal Table As DataTable, ByVal RowIdx As Integer, ByRef NextRowIdx As Integer, ByRef StartAddr As Integer, ByRef SizeValue As Integer, ByRef FinalDataPacket() As Byte) As Boolean
        Dim k As Integer
        Dim IntValue As Integer

        Dim myrow As DataRow
        Dim DataPacket() As Byte = Nothing
        Dim j As Integer
        Dim FormatedValues() As String
        Dim Format As String, Position As String, Value As String
        Dim ByteValue As Byte
        Dim ByteInFloat() As Byte
        Dim valueU16 As UInt16
        Dim MSB As Byte = &HFF
        Dim LSB As Byte = &HFF
        Try
            myrow = Table.Rows(RowIdx)
            ' RowIdx is a ByVal copy, so advancing it only moves the local cursor, which is
            ' reported through NextRowIdx.
            RowIdx = RowIdx + 1
            NextRowIdx = RowIdx
            StartAddr = Convert.ToUInt16(myrow("Offset").ToString, 16)
            SizeValue = myrow("Size")
            Format = myrow("Format").ToString
            Position = myrow("Pos").ToString
            Value = myrow("Value").ToString
            j = 0
            ' The packet is sized from the Size column before the Format switch; only the MSB/LSB
            ' branch resizes it.
            ReDim DataPacket(SizeValue - 1)

            Select Case Format
                Case "ASCII"
                    If IsNothing(Value) = False Then Value = Trim(Value)
                    ' A blank ASCII value fills all Size bytes with 255.
                    If IsNothing(Value) = True Or Value = "" Then
                        For k = 0 To SizeValue - 1
                            DataPacket(j) = 255
                            j = j + 1
                        Next
                        Exit Select
                    End If

                    ' Characters are copied as their ANSI codes and cut off at Size, and any
                    ' remaining bytes are padded with zeros. Size 4 with "AB" gives 0x41, 0x42,
                    ' 0x00, 0x00.
                    Dim DataLen As Integer = Value.Length
                    If DataLen > SizeValue Then DataLen = SizeValue
                    For k = 0 To DataLen - 1
                        DataPacket(j) = Convert.ToByte(Asc(Value(k).ToString))
                        j = j + 1
                    Next
                    For k = DataLen To SizeValue - 1
                        DataPacket(j) = 0
                        j = j + 1
                    Next
                    Exit Select


                Case "BYTE", "BOOL"
                    ' An MSB or LSB row always becomes a two-byte word built from this row and the
                    ' next one, whatever Format the next row has. Both bytes start at 0xFF, so if
                    ' both rows carry the same Pos, the other byte stays 0xFF.
                    If (Position = "MSB") Or (Position = "LSB") Then
                        SizeValue = 2
                        ReDim DataPacket(SizeValue - 1)
                        DataPacket(0) = 255
                        DataPacket(1) = 255
                        ' A blank value means 0xFF. Text longer than two characters with 'x' as
                        ' its second character is read as hex after dropping the first two
                        ' characters. Anything else is decimal, so "12" is twelve and "0x12" is
                        ' eighteen.
                        If Trim(Value) = "" Then
                            Value = "0x" & Hex(255)
                        End If
                        If Value.Length > 2 Then
                            If Value(1) = "x" Then
                                Value = Value.Remove(0, 2)
                                IntValue = Convert.ToByte(Value, 16)
                            Else
                                IntValue = Convert.ToByte(Value, 10)
                            End If
                        Else
                            IntValue = Convert.ToByte(Value, 10)
                        End If
                        If Position = "MSB" Then
                            MSB = IntValue
                        ElseIf Position = "LSB" Then
                            LSB = IntValue
                        End If
                        myrow = Table.Rows(RowIdx)
                        RowIdx = RowIdx + 1
                        NextRowIdx = RowIdx
                        Format = myrow("Format").ToString
                        Position = myrow("Pos").ToString
                        Value = myrow("Value").ToString
                        If Trim(Value) = "" Then
                            Value = "0x" & Hex(255)
                        End If
                        If Value.Length > 1 Then
                            If Value(1) = "x" Then
                                Value = Value.Remove(0, 2)
                                IntValue = Convert.ToByte(Value, 16)
                            Else
                                IntValue = Convert.ToByte(Value, 10)
                            End If
                        Else
                            IntValue = Convert.ToByte(Value, 10)
                        End If
                        If Position = "MSB" Then
                            MSB = IntValue
                        ElseIf Position = "LSB" Then
                            LSB = IntValue
                        End If
                        ' The word is emitted low byte first, matching the decode side. An MSB row
                        ' "0x12" and an LSB row "52" give the bytes 0x34, 0x12.
                        DataPacket(j + 1) = MSB
                        DataPacket(j) = LSB
                        j = j + 1

                    Else
                        ' A plain BYTE or BOOL row carries Size space-separated values, and Size
                        ' must be even, as on the decode side.
                        If (SizeValue Mod 2 <> 0) Then
                            MessageBox.Show("Something wrong at line " & RowIdx.ToString & " Expected MSB")
                            Return False
                        Else
                            Dim Formatedv As String = ""
                            ' A blank value becomes a list of "0xFF" tokens, twice as many as
                            ' needed; only the first Size tokens are read.
                            If Trim(Value) = "" Then
                                For k = 0 To SizeValue - 1
                                    Formatedv = Formatedv & "0x" & Hex(255) & " "
                                    Formatedv = Formatedv & "0x" & Hex(255) & " "
                                Next
                                Value = Formatedv
                            End If
                            FormatedValues = Split(Trim(Value), " ")
                            j = 0


                            ' Values missing from the end of the list are filled with 255. Each
                            ' present token follows the same hex-or-decimal rule as above and must
                            ' fit in a byte, or the call ends in the catch.
                            For k = 0 To SizeValue - 1
                                If k > FormatedValues.GetUpperBound(0) Then
                                    DataPacket(j) = 255
                                    j = j + 1
                                    Continue For
                                End If
                                If FormatedValues(k).Length > 2 Then
                                    If FormatedValues(k)(1) = "x" Then
                                        FormatedValues(k) = FormatedValues(k).Remove(0, 2)
                                        ByteValue = Convert.ToByte(FormatedValues(k), 16)
                                    Else
                                        ByteValue = Convert.ToByte(FormatedValues(k), 10)
                                    End If
                                Else
                                    ByteValue = Convert.ToByte(FormatedValues(k), 10)
                                End If

                                DataPacket(j) = ByteValue
                                j = j + 1
                            Next
                        End If
                    End If

                ' An INT row holds Size / 2 space-separated 16-bit values. A missing value gives
                ' FF FF, and an empty token is taken as 0xFFFF. Each value is split by
                ' ConvertUint16ToBytes and written low byte first, so "0x1234 10" gives 0x34,
                ' 0x12, 0x0A, 0x00.
                Case "INT"
                    FormatedValues = Split(Trim(Value), " ")
                    For k = 0 To CInt(SizeValue / 2) - 1
                        If k > FormatedValues.GetUpperBound(0) Then
                            DataPacket(j) = 255
                            j = j + 1
                            DataPacket(j) = 255
                            j = j + 1
                            Continue For
                        End If
                        If Trim(FormatedValues(k)) = "" Then
                            FormatedValues(k) = "0x" & Hex(65535)
                        End If
                        If FormatedValues(k).Length > 2 Then
                            If FormatedValues(k)(1) = "x" Then
                                FormatedValues(k) = FormatedValues(k).Remove(0, 2)
                                IntValue = Convert.ToUInt16(FormatedValues(k), 16)
                            Else
                                IntValue = Convert.ToUInt16(FormatedValues(k), 10)
                            End If
                        Else
                            IntValue = Convert.ToUInt16(FormatedValues(k), 10)
                        End If
                        ConvertUint16ToBytes(Convert.ToUInt16(IntValue), MSB, LSB)
                        DataPacket(j) = LSB
                        j = j + 1
                        DataPacket(j) = MSB
                        j = j + 1
                    Next
                ' A blank value gives four 0xFF bytes. A numeric value is parsed by
                ' Convert.ToSingle under the current culture, and its BitConverter bytes are
                ' copied in machine order. Non-numeric text returns False without a message. Size
                ' must be at least 4 for these writes.
                Case "FLOAT"
                    If Trim(Value) = "" Then
                        DataPacket(3) = 255
                        DataPacket(2) = 255
                        DataPacket(1) = 255
                        DataPacket(0) = 255
                    Else
                        If IsNumeric(Value) Then
                            ByteInFloat = BitConverter.GetBytes(Convert.ToSingle(Value))
                            DataPacket(0) = ByteInFloat(0)
                            DataPacket(1) = ByteInFloat(1)
                            DataPacket(2) = ByteInFloat(2)
                            DataPacket(3) = ByteInFloat(3)
                        Else
                            Return False
                        End If
                    End If
            End Select


            ' The ByRef output is assigned only on success; after any failure the caller's array
            ' keeps its old value.
            FinalDataPacket = DataPacket
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Finds the first row whose Label equals FieldName and returns that row's Offset parsed as
    ''' hex, its Size as decimal, its Format and its Pos. strRange is always set to an empty string.
    ''' When no row matches, every output keeps its previous value and the result is False.
    ''' </summary>
    Public Shared Function GetInfoFromDataTable(ByVal dt As DataTable, ByVal FieldName As String, ByRef u16ReadStartAddr As UInt16, _
                                        ByRef u16ReadByteSize As UInt16, ByRef strFormat As String, ByRef strRange As String, ByRef strPos As String) As Boolean

        Dim k As Integer
        Dim myRow As DataRow = Nothing
        Dim boFound As Boolean = False

        For k = 0 To dt.Rows.Count - 1
            myRow = dt.Rows.Item(k)
            If myRow.Item("Label").ToString = FieldName Then
                boFound = True
                Exit For
            End If
        Next

        If boFound = True Then
            u16ReadStartAddr = Convert.ToUInt16(myRow.Item("Offset").ToString, 16)
            u16ReadByteSize = Convert.ToUInt16(myRow.Item("Size").ToString, 10)
            strFormat = myRow.Item("Format").ToString
            strRange = ""
            strPos = myRow.Item("Pos").ToString
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reads one worksheet of an Excel 8.0 (.xls) workbook through the Jet OLE DB provider into dt.
    ''' The grid is bound to the same table's DefaultView, so edits in the grid change dt directly.
    ''' HDR=Yes takes the column names from the first sheet row, and IMEX=1 reads mixed-type columns
    ''' as text. An exception shows a message, and the function then ends with the default False.
    ''' </summary>
    Public Shared Function MemMapPage_Load(ByVal MemMapType As Byte, ByVal filename As String, ByRef dt As DataTable, ByRef grid As DataGridView) As Boolean

        Dim oleExcelConnector As OleDbConnection = New OleDbConnection
        Dim adapter As OleDbDataAdapter = New OleDbDataAdapter
        Dim ds1 As DataSet = New DataSet

        If System.IO.File.Exists(filename) = False Then
            MessageBox.Show("The filename: " & filename & " is not existing")
            Return False
        End If
        Try
            Dim connectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & filename & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1"""

            oleExcelConnector = New OleDbConnection(connectString)
            oleExcelConnector.Open()
            If MemMapType = e_MEMMAP_TYPE.INFO_TABLE Then
                adapter = New OleDbDataAdapter("select * from [InfoTable$]", oleExcelConnector)

            ElseIf MemMapType = e_MEMMAP_TYPE.CONFIG_TABLE Then
                adapter = New OleDbDataAdapter("select * from [ConfigTable$]", oleExcelConnector)

            ElseIf MemMapType = e_MEMMAP_TYPE.DATA_TABLE Then
                adapter = New OleDbDataAdapter("select * from [DataTable$]", oleExcelConnector)
            Else
                oleExcelConnector.Close()
                Return False
            End If
            ' Fill places the sheet in a new DataTable at index 0 of the fresh DataSet.
            adapter.Fill(ds1)
            dt = ds1.Tables(0)
            grid.DataSource = ds1.Tables(0).DefaultView
            Return True
        Catch ex As Exception

            MsgBox(ex.Message)
        Finally
            ' Finally runs on every path, including the early return for an unknown type, so the
            ' connection does not stay open.
            oleExcelConnector.Close()
        End Try

    End Function
    ''' <summary>
    ''' Same packet builder as GetPacketDataFromTable, except that the start address is the Offset
    ''' of the row labelled strLabelName, found through GetInfoFromDataTable. Rows are encoded one
    ''' parameter at a time and appended while the running total stays within BlockSizeByte.
    ''' Example: rows of 4, 4 and 4 bytes with BlockSizeByte 10 give an 8-byte packet, because the
    ''' third row would bring the total to 12.
    ''' </summary>
    Public Shared Function GetPacketDataFromTable2(ByVal dt As DataTable, ByVal strLabelName As String, ByVal BlockSizeByte As Integer, ByRef DataPacket() As Byte) As Boolean
        Dim u16ReadStartAddr As UInt16
        Dim u16ReadByteSize As UInt16
        Dim strFormat As String = ""
        Dim strRange As String = ""
        Dim strPos As String = ""
        Dim SizeByte As Integer

        Dim nextRowIdx As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim ByteSize As Integer
        Dim RowDataPacket() As Byte = Nothing
        Dim NotUsed As Integer
        Dim StartRowIdx As Integer

        If GetInfoFromDataTable(dt, strLabelName, u16ReadStartAddr, u16ReadByteSize, strFormat, strRange, strPos) = False Then
            MessageBox.Show("Invalid Info", "GetPacketDataFromTable")
            Return False
        End If

        If MemMap_SearchAddrRow(dt, u16ReadStartAddr, StartRowIdx) = False Then
            MessageBox.Show("The StartAddress is not part of the MemoryMap", "GetPacketDataFromTable")
            Return False
        End If

        SizeByte = 0
        DataPacket = Nothing
        i = StartRowIdx

        For j = StartRowIdx To dt.Rows.Count - 1
            If i > dt.Rows.Count - 1 Then Exit For
            If GetParamFromMemMapRow(dt, i, nextRowIdx, NotUsed, ByteSize, RowDataPacket) = False Then Return False
            SizeByte = SizeByte + ByteSize
            i = nextRowIdx
            ' The row that overflows the block has already been encoded but is dropped. If even
            ' the first row is larger than the block, DataPacket stays Nothing while the result is
            ' True.
            If SizeByte > BlockSizeByte Then
                Exit For
            Else
                If IsNothing(DataPacket) Then
                    DataPacket = RowDataPacket
                Else
                    Dim PrevSize As Integer = DataPacket.Length
                    ' ReDim Preserve allocates a larger array and copies the old bytes into it;
                    ' the new row's bytes are then copied in after them.
                    ReDim Preserve DataPacket(DataPacket.Length + RowDataPacket.Length - 1)
                    For k = 0 To RowDataPacket.Length - 1
                        DataPacket(PrevSize + k) = RowDataPacket(k)
                    Next
                End If
            End If
        Next

        Return True

    End Function
    'Function used to FillUp the Data Packet for Fill the Data Packet from Memory Map
    'Result The DataPacket Should be filled according to the StartAddress
    'This Function is called from:
    'All the Encode routine for the different tasks
    Public Shared Function GetPacketDataFromTable(ByVal dt As DataTable, ByVal u16ReadStartAddr As UInt16, ByVal BlockSizeByte As Integer, ByRef DataPacket() As Byte) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim ByteSize As Integer
        Dim RowDataPacket() As Byte = Nothing
        Dim NotUsed As Integer
        Dim SizeByte As Integer
        Dim StartRowIdx As Integer
        Dim nextRowIdx As Integer

        ' The address must equal some row's Offset exactly; an address that falls inside a
        ' multi-byte parameter is rejected.
        If MemMap_SearchAddrRow(dt, u16ReadStartAddr, StartRowIdx) = False Then
            MessageBox.Show("The StartAddress is not part of the MemoryMap", "GetPacketDataFromTable")
            Return False
        End If

        SizeByte = 0
        DataPacket = Nothing
        i = StartRowIdx

        ' j only bounds the number of iterations. The row actually read is i, which jumps two rows
        ' after an MSB/LSB pair, so the walk ends once i passes the last row.
        For j = StartRowIdx To dt.Rows.Count - 1
            If i > dt.Rows.Count - 1 Then Exit For
            ' A row that fails to encode aborts the walk with False, and DataPacket then holds
            ' only the rows appended so far.
            If GetParamFromMemMapRow(dt, i, nextRowIdx, NotUsed, ByteSize, RowDataPacket) = False Then Return False
            SizeByte = SizeByte + ByteSize
            i = nextRowIdx
            ' Callers must be ready for a packet shorter than the block, or for Nothing when the
            ' first parameter alone exceeds it.
            If SizeByte > BlockSizeByte Then
                Exit For
            Else
                If IsNothing(DataPacket) Then
                    DataPacket = RowDataPacket
                Else
                    Dim PrevSize As Integer = DataPacket.Length
                    ReDim Preserve DataPacket(DataPacket.Length + RowDataPacket.Length - 1)
                    For k = 0 To RowDataPacket.Length - 1
                        DataPacket(PrevSize + k) = RowDataPacket(k)
                    Next
                End If
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Waits timeToWait milliseconds while pumping the message loop, so the UI keeps repainting.
    ''' The loop spins without sleeping, which keeps one core busy. Event handlers such as clicks
    ''' and timers can run inside the wait and re-enter the calling code. A zero or negative wait
    ''' returns at once.
    ''' </summary>
    Public Shared Sub waitTime(ByVal timeToWait As Integer)
        Dim stwatch As New Stopwatch
        stwatch.Start()

        Do While stwatch.ElapsedMilliseconds < timeToWait
            Application.DoEvents()
        Loop

        stwatch.Stop()

    End Sub

    ''' <summary>
    ''' Appends two uppercase hex digits per byte with no separator: 0x0A, 0xFF gives "0AFF", and an
    ''' empty array gives an empty string.
    ''' </summary>
    Public Shared Function ByteArrayToHexString(ByVal array As Byte()) As String
        Dim sBuilder As StringBuilder = New StringBuilder()
        For Each b As Byte In array
            sBuilder.Append(b.ToString("X2"))
        Next
        Return sBuilder.ToString()
    End Function

    ''' <summary>
    ''' Parses hex text with an optional "0x" or "0X" prefix. Empty text, a bare prefix and
    ''' unparsable text all return -1. "FFFFFFFF" also parses to -1, because the parse fills all 32
    ''' bits of a signed Integer.
    ''' </summary>
    Public Shared Function HexStringToInt(ByVal value As String) As Integer
        If value.ToLower.StartsWith("0x") = True Then
            value = value.Substring(2)
        End If
        If String.IsNullOrEmpty(value) Then
            Return -1
        End If
        Try
            Return Integer.Parse(value, System.Globalization.NumberStyles.HexNumber)
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Accepts a trimmed address made of a local part that starts and ends with a letter or digit,
    ''' one '@', and one or more domain labels of at least two characters, each followed by a dot.
    ''' The address must end with a final label of two or three letters, so a four-letter final
    ''' label fails.
    ''' </summary>
    Public Shared Function CheckMail(ByVal stMAil As String) As Boolean
        Dim p As Regex = New Regex("^([0-9a-zA-Z]([-.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,3})$", RegexOptions.IgnoreCase)
        Dim m As Match = p.Match(Trim(stMAil))

        If Not m.Success Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Seconds from the Unix epoch in d0 to the date parsed by CDate under the current culture,
    ''' with no time-zone conversion. Dates before the epoch, or beyond the UInt32 range, make the
    ''' conversion to UInt32 throw.
    ''' </summary>
    Public Shared Function DateToTime_t(ByVal dtDate As String) As UInt32
        Dim d0 As New Date(1970, 1, 1)
        Return DateDiff(DateInterval.Second, d0, CDate(dtDate))

    End Function
    ''' <summary>
    ''' Inverse of DateToTime_t: adds the seconds to the epoch and returns a Date with no time-zone
    ''' conversion.
    ''' </summary>
    Public Shared Function Time_tToDate(ByVal UintTmp As UInt32) As Date
        Dim d0 As New Date(1970, 1, 1)
        Return DateAdd(DateInterval.Second, UintTmp, d0)

    End Function
    ''' <summary>
    ''' Splits the value with integer division and remainder: 0x1234 (4660) gives msb 0x12 and lsb
    ''' 0x34.
    ''' </summary>
    Public Shared Function ConvertUint16ToBytes(ByVal u16value As UInt16, ByRef u8msb As Byte, ByRef u8lsb As Byte) As Boolean


        u8msb = u16value \ 256
        u8lsb = u16value Mod 256
    End Function

    ''' <summary>
    ''' Takes the two's-complement bytes from BitConverter, which returns them in machine order. On
    ''' a little-endian machine, -2 gives msb 0xFF and lsb 0xFE.
    ''' </summary>
    Public Shared Function ConvertInt16ToBytes(ByVal i16value As Int16, ByRef u8msb As Byte, ByRef u8lsb As Byte) As Boolean

        Dim u8tmparray() As Byte
        u8tmparray = BitConverter.GetBytes(i16value)
        u8msb = u8tmparray(1)
        u8lsb = u8tmparray(0)

    End Function

    ''' <summary>
    ''' The 256US literal keeps the arithmetic in UInt16. The largest input, 0xFF and 0xFF, gives
    ''' exactly 65535.
    ''' </summary>
    Public Shared Function ConvertBytesToUint16(ByVal u8msb As Byte, ByVal u8lsb As Byte) As UInt16

        Return u8msb * 256US + u8lsb
    End Function


    ''' <summary>
    ''' Rebuilds a signed value by hand: a high byte of 128 or more marks a negative number, which
    ''' is then moved down by 65536. msb 0xFF with lsb 0xFE gives 65534, then -(65535 - 65534 + 1) =
    ''' -2. msb 0x7F with lsb 0xFF stays 32767.
    ''' </summary>
    Public Shared Function ConvertBytesToInt16(ByVal u8msb As Byte, ByVal u8lsb As Byte) As Int16
        Dim MSB As Integer = u8msb
        Dim LSB As Integer = u8lsb
        Dim i16value As Integer = MSB * 256 + LSB

        If MSB >= 128 And MSB <= 255 Then
            i16value = -(65535 - i16value + 1)
        End If
        If i16value > 32767 Then
            Return 32767
        ElseIf i16value < -32768 Then
            Return (32767)
        Else
            Return Convert.ToInt16(i16value)
        End If

    End Function

    ''' <summary>
    ''' Big-endian assembly: bytes 0x01, 0x02, 0x03, 0x04 give 0x01020304 (16909060). The UI
    ''' literals make each product a UInt32, so no step overflows.
    ''' </summary>
    Public Shared Function ConvertBytesToUint32(ByVal u8msb3 As Byte, ByVal u8mid2 As Byte, ByVal u8mid1 As Byte, ByVal u8lsb As Byte) As UInt32
        Return u8msb3 * 16777216UI + u8mid2 * 65536UI + u8mid1 * 256UI + u8lsb
    End Function
    ''' <summary>
    ''' u8lsb goes first so that, on a little-endian machine, u8msb3 becomes the float's most
    ''' significant byte (sign and exponent). For example, 0x3F, 0x80, 0x00, 0x00 gives 1.0. An
    ''' iDecimal of 0 or below skips rounding; a positive value rounds to that many decimals.
    ''' </summary>
    Public Shared Function ConvertBytesToFloat(ByVal u8msb3 As Byte, ByVal u8mid2 As Byte, ByVal u8mid1 As Byte, ByVal u8lsb As Byte, Optional ByVal iDecimal As Integer = -1) As Single
        Dim ByteIn32(3) As Byte
        Dim Element As Single

        ByteIn32(0) = u8lsb
        ByteIn32(1) = u8mid1
        ByteIn32(2) = u8mid2
        ByteIn32(3) = u8msb3

        Element = BitConverter.ToSingle(ByteIn32, 0)

        If iDecimal > 0 Then
            Element = Math.Round(Element, iDecimal)
        End If
        Return Element

    End Function

    'Convert the number of Days from the beginning of Year to a Date
    Public Shared Function convertDayOfYearToDate(ByVal DaystoAdd As Integer, ByVal year As Integer) As Date
        ' Adds DaystoAdd to the first of January of the year, so 0 gives that day and 31 gives the
        ' first of February. A 1-based day-of-year must be reduced by one before the call.
        Dim d0 As New Date(year, 1, 1)
        Return DateAdd(DateInterval.Day, DaystoAdd, d0)
    End Function

    ''' <summary>
    ''' Returns the four bytes in machine order, the same layout GetParamFromMemMapRow writes for
    ''' FLOAT rows.
    ''' </summary>
    Public Shared Function ConvertFloatToBytes(ByVal f As Single) As Byte()
        Return BitConverter.GetBytes(f)
    End Function
    ''' <summary>
    ''' On a little-endian machine, 0x01020304 gives msb3 0x01, mid2 0x02, mid1 0x03 and lsb 0x04.
    ''' The input is returned unchanged.
    ''' </summary>
    Public Shared Function ConvertUint32ToBytes(ByVal f As UInt32, ByRef u8msb3 As Byte, ByRef u8mid2 As Byte, _
                                                                 ByRef u8mid1 As Byte, ByRef u8lsb As Byte) As UInt32
        Dim ByteIn32() As Byte = BitConverter.GetBytes(f)
        u8lsb = ByteIn32(0)
        u8mid1 = ByteIn32(1)
        u8mid2 = ByteIn32(2)
        u8msb3 = ByteIn32(3)


        Return f
    End Function


    ''' <summary>
    ''' Splits the Single's machine-order bytes into four named outputs, the reverse of
    ''' ConvertBytesToFloat; the input is returned unchanged.
    ''' </summary>
    Public Shared Function ConvertFloatToBytes(ByVal f As Single, ByRef u8msb3 As Byte, ByRef u8mid2 As Byte, _
                                                                 ByRef u8mid1 As Byte, ByRef u8lsb As Byte) As Single
        Dim ByteIn32() As Byte = BitConverter.GetBytes(f)
        u8lsb = ByteIn32(0)
        u8mid1 = ByteIn32(1)
        u8mid2 = ByteIn32(2)
        u8msb3 = ByteIn32(3)


        Return f
    End Function

    ''' <summary>
    ''' Reads au8Buffer from startIdx up to but not including endIdx. Zero bytes become spaces,
    ''' other bytes become characters through Chr, and spaces at both ends are then trimmed.
    ''' startIdx then becomes endIdx + 1, skipping the byte at endIdx: start 0 with end 4 reads
    ''' bytes 0..3 and leaves startIdx at 5. On failure startIdx keeps its value and strValue is
    ''' empty.
    ''' </summary>
    Public Shared Function ConvertBytesToString_2_TIDE(ByVal au8Buffer() As Byte, ByRef startIdx As Integer, ByVal endIdx As Integer, ByRef strValue As String) As Boolean
        Dim i As Integer
        Try
            strValue = ""
            For i = startIdx To endIdx - 1
                If au8Buffer(i) = 0 Then
                    strValue = strValue + " "
                Else
                    strValue = strValue + Chr(au8Buffer(i))
                End If

            Next
            strValue = Trim(strValue)
            startIdx = i + 1
            Return True
        Catch ex As Exception
            strValue = ""
            Return False
        End Try
    End Function
    'Convert the Byte Array in String from the Start Index
    Public Shared Function ConvertBytesToString(ByVal au8Buffer() As Byte, ByRef startIdx As Integer, ByVal endIdx As Integer, ByRef strValue As String) As Boolean
        ' Like ConvertBytesToString_2_TIDE, but endIdx is inclusive: start 0 with end 4 reads
        ' bytes 0..4 and leaves startIdx at 5, the first unread byte. Zeros inside the text stay
        ' as spaces; only leading and trailing ones disappear with Trim.
        Dim i As Integer
        Try
            strValue = ""
            For i = startIdx To endIdx
                If au8Buffer(i) = 0 Then
                    strValue = strValue + " "
                Else
                    strValue = strValue + Chr(au8Buffer(i))
                End If

            Next
            strValue = Trim(strValue)
            startIdx = i
            Return True
        Catch ex As Exception
            strValue = ""
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Left-pads the uppercase hex form of num with zeros to zeropad characters, so 255 with 4
    ''' gives "00FF". If the hex text is already longer than zeropad, the padding count is negative,
    ''' the String constructor throws, and an empty string is returned. A negative num formats as
    ''' eight two's-complement hex digits.
    ''' </summary>
    Public Function FormatHexToString(ByVal num As Integer, ByVal zeropad As Integer) As String
        Try


            Dim hexNumStr As String
            hexNumStr = num.ToString("X")
            Return New String("0"c, zeropad - hexNumStr.Length) & hexNumStr
        Catch ex As Exception
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Builds the big-endian 8-byte form by reversing BitConverter's output, which is little-endian
    ''' on a little-endian machine: 0x0102030405060708 gives 01 02 ... 08. The output array is
    ''' reallocated on every call.
    ''' </summary>
    Public Function ConvertULongToByteArray(ByVal u64addr As UInt64, ByRef au8ArrayByte() As Byte) As Boolean
        Dim i As Integer
        ReDim au8ArrayByte(7)
        Dim tmpBuffer() As Byte = BitConverter.GetBytes(u64addr)
        For i = 0 To tmpBuffer.GetUpperBound(0)
            au8ArrayByte(i) = tmpBuffer(tmpBuffer.GetUpperBound(0) - i)
        Next
    End Function
    ''' <summary>
    ''' Same reversal for 32 bits: on a little-endian machine, 0x01020304 gives {01, 02, 03, 04}.
    ''' </summary>
    Public Shared Function ConvertUint32ToByteArray(ByVal u32addr As UInt32, ByRef au8ArrayByte() As Byte) As Boolean
        Dim i As Integer
        ReDim au8ArrayByte(3)
        Dim tmpBuffer() As Byte = BitConverter.GetBytes(u32addr)
        For i = 0 To tmpBuffer.GetUpperBound(0)
            au8ArrayByte(i) = tmpBuffer(tmpBuffer.GetUpperBound(0) - i)
        Next
        Return True
    End Function
    ''' <summary>
    ''' Reads up to the last three characters of strWords, each as one hex digit, into a three-byte
    ''' array. "1A3" gives {1, 10, 3}, "0123" uses only "123", and "12" gives {1, 2, 0}. A character
    ''' that is not a hex digit sends the exception to g_CTraceLog.TraceException, and the call
    ''' returns False.
    ''' </summary>
    Public Function ConvertFWVersionStringToArray(ByVal strWords As String, ByRef au8FW As Byte()) As Boolean
        Dim i As Integer
        Dim size As Integer
        Try
            ReDim au8FW(2)
            If strWords.Length > au8FW.Length Then
                size = au8FW.Length
            Else
                size = strWords.Length
            End If
            For i = 0 To size - 1
                au8FW(i) = Convert.ToByte(strWords(strWords.Length - size + i), 16)
            Next
            Return True
        Catch ex As Exception
            g_CTraceLog.TraceException(ex, True)
            Return False
        End Try
    End Function
    'Create an Hexa String From a Byte Array
    Public Shared Function ByteArrayToHexString(ByVal buff() As Byte, ByVal startIdx As Integer, ByVal endIdx As Integer) As String
        ' Formats buff from startIdx to endIdx inclusive. The byte count comes first, at least two
        ' digits in parentheses, followed by each byte as two uppercase hex digits with a trailing
        ' space. Three bytes 0A 0B 0C give "(03 bytes) 0A 0B 0C ".
        Dim stResult As String
        Dim i As Integer
        Dim intNumByte As Integer
        intNumByte = endIdx - startIdx + 1
        stResult = "(" & intNumByte.ToString("00") & " bytes) "
        For i = startIdx To endIdx
            stResult = stResult & buff(i).ToString("X2") & " "
        Next
        Return stResult
    End Function
    ''' <summary>
    ''' Copies the inclusive slice and splits it into strings of NumOfBytesPerString bytes, each
    ''' formatted by ByteArrayToHexString; the last string holds any remainder. Ten bytes at four
    ''' per string give three strings covering 4, 4 and 2 bytes. With boEndMulti the slice always
    ''' runs to the end of INbuff, whatever endIdx says.
    ''' </summary>
    Public Shared Function ByteArrayToHexStrings(ByVal INbuff() As Byte, ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal NumOfBytesPerString As Integer, Optional ByVal boEndMulti As Boolean = False) As String()

        Dim buff() As Byte
        Dim NumOfStrings As Integer
        Dim ReminderOfString As Integer
        Dim StartIdx2 As Integer
        Dim EndIdx2 As Integer

        Dim i As Integer
        If boEndMulti = True Then
            endIdx = INbuff.Length - 1
        End If

        ReDim buff(endIdx - startIdx)
        For i = 0 To buff.Length - 1
            buff(i) = INbuff(startIdx + i)
        Next
        ' NumOfBytesPerString must be positive; zero makes this division throw outside the Try,
        ' back to the caller.
        NumOfStrings = (buff.Length) \ NumOfBytesPerString
        ReminderOfString = (buff.Length) Mod NumOfBytesPerString

        Dim ReturnStrings() As String = Nothing

        If ReminderOfString = 0 Then
            ReDim ReturnStrings(NumOfStrings - 1)
        Else
            ReDim ReturnStrings(NumOfStrings)
        End If
        Try
            For i = 0 To (ReturnStrings.Length - 1)
                StartIdx2 = i * NumOfBytesPerString
                EndIdx2 = (i + 1) * NumOfBytesPerString - 1
                If EndIdx2 > buff.Length - 1 Then EndIdx2 = buff.Length - 1
                ReturnStrings(i) = ByteArrayToHexString(buff, StartIdx2, EndIdx2)
            Next
        Catch ex As Exception
            g_CTraceLog.TraceException(ex, False)
        End Try

        Return ReturnStrings
    End Function
    'Convert a UInt64 address (Used for the Xbee Address) into a string without the 0x at the first of address
    Public Shared Function Convert64BitXbeeAddrToString(ByVal XbeeAddr As UInt64, ByRef str As String) As Boolean
        ' Produces uppercase hex left-padded with zeros to exactly 16 digits; the loop adds one
        ' "0" per missing digit, so 0xABC becomes "0000000000000ABC".
        Dim i As Integer
        str = Hex(XbeeAddr)
        For i = str.Length To 15
            str = "0" & str
        Next

        Return True
    End Function

    ''' <summary>
    ''' Reads the array as one big-endian number: {0x01, 0x02} gives 258. More than eight bytes
    ''' cannot be weighted in a UInt64, so the catch returns 0, as it also does for a Nothing array.
    ''' </summary>
    Public Shared Function ConvertHexByteArrayToNumber(ByVal DataArray() As Byte) As UInt64
        Dim IntegerNum As UInt64 = 0
        Dim j As Integer
        Try

            For j = DataArray.GetLowerBound(0) To DataArray.GetUpperBound(0)
                IntegerNum = IntegerNum + DataArray(j) * CULng(256 ^ (DataArray.GetUpperBound(0) - DataArray.GetLowerBound(0) - j))
            Next
            Return (IntegerNum)
        Catch ex As Exception
            Return (0)
        End Try
    End Function
    'Convert String to Byte Value
    Public Shared Function ConvertStringToByteValue(ByVal strValue As String, ByRef ValueByte As Byte) As Boolean
        ' A blank value becomes 0xFF. Only a lowercase "0x" prefix selects hex; "0X1F" is tried as
        ' decimal, fails, and gives False with ValueByte 0. Values above 255 fail the same way.
        Try

            If Trim(strValue) = "" Then strValue = "0x" & Hex(255)
            strValue = Trim(strValue)
            If strValue.Length > 2 Then
                If strValue(1) = "x" Then
                    strValue = strValue.Remove(0, 2)
                    ValueByte = Convert.ToByte(strValue, 16)
                Else
                    ValueByte = Convert.ToByte(strValue, 10)
                End If
            Else
                ValueByte = Convert.ToByte(strValue, 10)
            End If

            Return True
        Catch ex As Exception
            ValueByte = 0
            Return False
        End Try
    End Function
    'Convert String to FLoat
    Public Shared Function ConvertStringToFloat(ByVal strValue As String, ByRef fvalue As Single) As Boolean
        ' Both '.' and ',' become the culture's decimal separator before parsing, so "3.5" and
        ' "3,5" read alike. Text with grouping separators, such as "1,234.5", ends up with two
        ' decimal separators and fails, leaving fvalue unchanged.
        Try
            strValue = FixGlobalizationChar(strValue)
            fvalue = Convert.ToSingle(strValue)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Splits on single spaces and parses each token as hex, so "01 A0 ff" gives {1, 160, 255}.
    ''' Blank input returns True with Buffer left as Nothing. A doubled space produces an empty
    ''' token, which fails the parse and returns False.
    ''' </summary>
    Public Shared Function ConvertStringToByteArray(ByVal str As String, ByRef Buffer() As Byte) As Boolean
        Try
            Dim i As Integer = 0
            Buffer = Nothing
            Dim stVect() As String
            stVect = Split(Trim(str), " ")
            If stVect.Length = 1 Then
                If Trim(stVect(0)) = "" Then
                    Return True
                End If
            End If
            ReDim Buffer(stVect.Length - 1)
            For i = 0 To stVect.Length - 1
                Buffer(i) = Convert.ToByte(stVect(i), 16)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' With boForceSize, the buffer is replaced by a zero-filled array of arraySizeByte bytes and
    ''' at most that many characters are copied; "ABC" with size 5 gives 41 42 43 00 00. Without it,
    ''' the buffer is resized to the string's length and every character is written. Each character
    ''' is stored as its ANSI code from Asc.
    ''' </summary>
    Public Shared Function ConvertOneStringToByteArray(ByVal str As String, ByRef au8Buffer() As Byte, ByVal boForceSize As Boolean, ByVal arraySizeByte As Integer) As Boolean
        Dim i As Integer
        Dim size As Integer
        Try
            If boForceSize = True Then
                ReDim au8Buffer(arraySizeByte - 1)
                If arraySizeByte >= str.Length Then
                    size = str.Length
                Else
                    size = arraySizeByte
                End If
            Else
                ReDim Preserve au8Buffer(str.Length - 1)
                size = str.Length
            End If
            For i = 0 To size - 1
                au8Buffer(i) = Convert.ToByte(Asc(str(i).ToString))

            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    'Check if a String contains at least one char different from 255 ( Default value)
    Public Shared Function ValidString(ByVal str As String) As Boolean
        ' An empty string returns False, because the flag starts False and no character is there
        ' to set it.
        Dim i As Integer
        Dim BoOK As Boolean = False
        Try
            BoOK = False
            For i = 0 To str.Length - 1
                If Convert.ToByte(Asc(str(i).ToString)) <> 255 Then BoOK = True
            Next
            Return BoOK
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The Val test passes any non-blank text, since Val always yields a number. The text is then
    ''' always parsed as hex, so "1234" gives 0x1234, and text that is not hex lands in the catch
    ''' with 0.
    ''' </summary>
    Public Shared Function ConvertString2DestAddr(ByVal strDestAddr As String, ByRef DestinationAddress As UInt64) As Boolean
        Try
            strDestAddr = Trim(strDestAddr)
            If IsNumeric(Val(strDestAddr)) = True And Trim(strDestAddr) <> "" Then
                DestinationAddress = Convert.ToUInt64(strDestAddr, 16)
                Return True
            Else
                DestinationAddress = 0
                Return False
            End If
        Catch ex As Exception
            DestinationAddress = 0
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Accepts "0x"/"0X" hex or decimal; text of two characters or fewer is always read as decimal.
    ''' "0x10" gives 16 and "10" gives 10. Anything unparsable or out of range gives False and 0.
    ''' </summary>
    Public Shared Function ConvertString2NodeId(ByVal strNode As String, ByRef u16Value As UInt16) As Boolean
        Try
            strNode = Trim(strNode)
            If strNode.Length > 2 Then
                If strNode(1) = "x" Or strNode(1) = "X" Then
                    strNode = strNode.Remove(0, 2)
                    u16Value = Convert.ToUInt16(strNode, 16)
                Else
                    u16Value = Convert.ToUInt16(strNode, 10)
                End If
            Else
                u16Value = Convert.ToUInt16(strNode, 10)
            End If
            Return True
        Catch ex As Exception
            u16Value = 0
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Follows the same parsing rule as ConvertString2NodeId.
    ''' </summary>
    Public Shared Function ConvertString2Uint16(ByVal strNode As String, ByRef u16Value As UInt16) As Boolean
        Try
            strNode = Trim(strNode)
            If strNode.Length > 2 Then
                If strNode(1) = "x" Or strNode(1) = "X" Then
                    strNode = strNode.Remove(0, 2)
                    u16Value = Convert.ToUInt16(strNode, 16)
                Else
                    u16Value = Convert.ToUInt16(strNode, 10)
                End If
            Else
                u16Value = Convert.ToUInt16(strNode, 10)
            End If
            Return True
        Catch ex As Exception
            u16Value = 0
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same prefix rule for a signed 16-bit value. Hex input is read as two's complement, so
    ''' "0xFFFF" gives -1, while decimal "65535" fails as out of range.
    ''' </summary>
    Public Shared Function ConvertString2Int16(ByVal strNode As String, ByRef i16Value As Int16) As Boolean
        Try
            strNode = Trim(strNode)
            If strNode.Length > 2 Then
                If strNode(1) = "x" Or strNode(1) = "X" Then
                    strNode = strNode.Remove(0, 2)
                    i16Value = Convert.ToInt16(strNode, 16)
                Else
                    i16Value = Convert.ToInt16(strNode, 10)
                End If
            Else
                i16Value = Convert.ToInt16(strNode, 10)
            End If
            Return True
        Catch ex As Exception
            i16Value = 0
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same prefix rule for 32 bits. Text of two characters or fewer goes through the 16-bit
    ''' converter, which covers every such decimal value.
    ''' </summary>
    Public Shared Function ConvertString2Uint32(ByVal strNode As String, ByRef u32Value As UInt32) As Boolean
        Try
            strNode = Trim(strNode)
            If strNode.Length > 2 Then
                If strNode(1) = "x" Or strNode(1) = "X" Then
                    strNode = strNode.Remove(0, 2)
                    u32Value = Convert.ToUInt32(strNode, 16)
                Else
                    u32Value = Convert.ToUInt32(strNode, 10)
                End If
            Else
                u32Value = Convert.ToUInt16(strNode, 10)
            End If
            Return True
        Catch ex As Exception
            u32Value = 0
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same prefix rule for 64 bits.
    ''' </summary>
    Public Shared Function ConvertString2Uint64(ByVal strU64value As String, ByRef u64value As UInt64) As Boolean
        Try
            strU64value = Trim(strU64value)
            If strU64value.Length > 2 Then
                If strU64value(1) = "x" Or strU64value(1) = "X" Then
                    strU64value = strU64value.Remove(0, 2)
                    u64value = Convert.ToUInt64(strU64value, 16)
                Else
                    u64value = Convert.ToUInt64(strU64value, 10)
                End If
            Else
                u64value = Convert.ToUInt64(strU64value, 10)
            End If
            Return True
        Catch ex As Exception
            u64value = 0
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Performs the same big-endian computation as ConvertHexByteArrayToNumber, with the same 0
    ''' result on failure.
    ''' </summary>
    Public Shared Function ConvertHexByeArrayToNumber(ByVal DataArray() As Byte) As UInt64
        Dim IntegerNum As UInt64 = 0
        Dim j As Integer

        Try


            For j = DataArray.GetLowerBound(0) To DataArray.GetUpperBound(0)
                IntegerNum = IntegerNum + DataArray(j) * CULng(256 ^ (DataArray.GetUpperBound(0) - DataArray.GetLowerBound(0) - j))
            Next
            Return (IntegerNum)
        Catch ex As Exception
            Return (0)
        End Try
    End Function
    ''' <summary>
    ''' Copies each byte into the matching field of a t_TIMESTAMP without checking the calendar. An
    ''' exception is passed to g_CTraceLog.TraceException, and whatever fields were set before it
    ''' are returned.
    ''' </summary>
    Public Shared Function ConvertBytesToTimeStamp(ByVal Year As Byte, ByVal Month As Byte, ByVal Day As Byte, ByVal Hour As Byte, ByVal Minute As Byte, ByVal Second As Byte, Optional ByVal boShowException As Boolean = True) As t_TIMESTAMP
        Dim dt As t_TIMESTAMP
        Try
            dt.Year = Year
            dt.Month = Month
            dt.Day = Day
            dt.Hour = Hour
            dt.Minute = Minute
            dt.Second = Second
        Catch ex As Exception

            g_CTraceLog.TraceException(ex, boShowException)
        End Try

        Return dt
    End Function
    ''' <summary>
    ''' Builds hex from bytes 7 down to 4, each padded to two digits, so bytes 4..7 holding 78 56 34
    ''' 12 give "12345678". The array needs at least eight elements.
    ''' </summary>
    Public Shared Function ConvertMBUS_ByteToSN(ByVal byteArray() As Byte) As String
        Dim HexStr As String = ""
        For j As Integer = 7 To 4 Step -1
            If Hex(byteArray(j)).ToCharArray.Length = 1 Then
                HexStr = HexStr & "0" & Hex(byteArray(j))
            Else
                HexStr = HexStr & Hex(byteArray(j))
            End If
        Next
        Return HexStr
    End Function
    'Convert a DateTime in 6 8 bit bytes
    Public Shared Function ConvertTimeStampToDate(ByVal Year As Byte, ByVal Month As Byte, ByVal Day As Byte, ByVal Hour As Byte, ByVal Minute As Byte, ByVal Second As Byte, ByRef DateValue As DateTime, ByVal boShowException As Boolean) As Boolean
        ' Year counts from 2000. The parts are joined as "yyyy/MM/dd HH:mm:ss" and parsed by CDate
        ' under the current culture. Out-of-range parts, such as month 13, raise an exception that
        ' is traced, and the result is False.
        Dim formatdate As String = "00"
        Try
            Dim da As String = (Year + 2000).ToString & _
                               "/" & Month.ToString(formatdate) & _
                               "/" & Day.ToString(formatdate) & _
                               " " & Hour.ToString(formatdate) & _
                                ":" & Minute.ToString(formatdate) & _
                                ":" & Second.ToString(formatdate)
            DateValue = CDate(da)
            Return True
        Catch ex As Exception

            g_CTraceLog.TraceException(ex, boShowException)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores Year as an offset from 2000, the reverse of ConvertTMTCTimeStampToDate2. Any
    ''' exception is swallowed and the partly filled structure is returned.
    ''' </summary>
    Public Shared Function ConvertDateToTimestamp(ByVal da As Date) As t_TIMESTAMP
        Dim dt As New t_TIMESTAMP
        Try
            dt.Day = da.Day
            dt.Month = da.Month
            dt.Year = da.Year - 2000
            dt.Second = da.Second
            dt.Minute = da.Minute
            dt.Hour = da.Hour
        Catch ex As Exception
        End Try
        Return dt
    End Function
    'Convert a DateTime in 6 8 bit bytes
    Public Shared Function ConvertTMTCTimeStampToDate2(ByVal d As t_TIMESTAMP, ByRef DateValue As DateTime) As Boolean
        ' A zero day or month means "no date": DateValue becomes DateTime.MinValue and the
        ' function ends without a Return, so the result is False. A parse failure also returns
        ' False but leaves DateValue as it was.
        Dim formatdate As String = "00"

        Try
            If d.Day > 0 And d.Month > 0 Then

                Dim da As String = (d.Year + 2000).ToString & _
                                   "/" & d.Month.ToString(formatdate) & _
                                   "/" & d.Day.ToString(formatdate) & _
                                   " " & d.Hour.ToString(formatdate) & _
                                    ":" & d.Minute.ToString(formatdate) & _
                                    ":" & d.Second.ToString(formatdate)
                DateValue = CDate(da)
                Return True
            End If

            DateValue = DateTime.MinValue
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Joins the date and time with ';': the year as 2000 + Year, then month, day, hours, minutes
    ''' and seconds, each as two digits. Zero fields are not checked here.
    ''' </summary>
    Public Function FormatDateTimeToString(ByVal d As t_TIMESTAMP) As String
        Dim datestring As String = "InvalidDate"
        Dim formatdate As String = "00"
        Try

            datestring = (d.Year + 2000).ToString & _
                               "/" & d.Month.ToString(formatdate) & _
                               "/" & d.Day.ToString(formatdate) & _
                               ";" & d.Hour.ToString(formatdate) & _
                                ":" & d.Minute.ToString(formatdate) & _
                                ":" & d.Second.ToString(formatdate)
        Catch ex As Exception
            datestring = "InvalidDate"
        End Try
        Return datestring
    End Function
    ''' <summary>
    ''' Builds the day-first form "dd/MM/yyyy HH:mm:ss"; a zero day or month gives an empty string
    ''' instead.
    ''' </summary>
    Public Function FormatDateTimeToString2(ByVal d As t_TIMESTAMP) As String
        Dim datestring As String = "InvalidDate"
        Dim formatdate As String = "00"
        Try
            If d.Day = 0 Or d.Month = 0 Then
                datestring = ""
            Else
                datestring = (d.Day).ToString(formatdate) _
                    & "/" & (d.Month).ToString(formatdate) _
                    & "/" & (d.Year + 2000).ToString _
                    & " " & (d.Hour).ToString(formatdate) _
                    & ":" & (d.Minute).ToString(formatdate) _
                    & ":" & (d.Second).ToString(formatdate)
            End If
        Catch ex As Exception
            datestring = "Invalid Date"
        End Try
        Return datestring
    End Function

    ''' <summary>
    ''' Splits a value in 0..65535 the same way ConvertUint16ToBytes does; values outside that range
    ''' do not fit in a Byte and raise.
    ''' </summary>
    Public Shared Function Int16ToBytes(ByVal u16value As Integer, ByRef u8msb As Byte, ByRef u8lsb As Byte) As Boolean


        u8msb = u16value \ 256
        u8lsb = u16value Mod 256
    End Function
    ''' <summary>
    ''' Reads a big-endian pair as an unsigned value in 0..65535, despite the name.
    ''' </summary>
    Public Shared Function BytesToInt16(ByVal u8msb As Byte, ByVal u8lsb As Byte) As UInt16
        Return Convert.ToUInt16(u8msb * 256 + u8lsb)
    End Function


    ''' <summary>
    ''' Maps a known family/type/model triple to a fixed label with a trailing space. Any other
    ''' triple yields "UNKNOWN : F= " followed by the three numbers; for example, 3, 2, 1 gives
    ''' "UNKNOWN : F= 3T= 2M= 1".
    ''' </summary>
    Public Function GetModelNameFromDTF(ByVal DeviceFamily As Byte, ByVal DeviceType As Byte, ByVal DeviceModel As Byte) As String


        If DeviceFamily = 2 And DeviceType = 6 And DeviceModel = 2 Then
            Return ("AWARE ")
        ElseIf DeviceFamily = 2 And DeviceType = 6 And DeviceModel = 1 Then
            Return ("OFFSTAGE ")
        ElseIf DeviceFamily = 2 And DeviceType = 6 And DeviceModel = 3 Then
            Return ("AWARE+ ")
        ElseIf DeviceFamily = 2 And DeviceType = 6 And DeviceModel = 4 Then
            Return ("OFFSTAGE+ ")
        ElseIf DeviceFamily = 1 And DeviceType = 1 And DeviceModel = 1 Then
            Return ("JUST ")
        ElseIf DeviceFamily = 1 And DeviceType = 1 And DeviceModel = 2 Then
            Return ("JUST EXT ")
        ElseIf DeviceFamily = 1 And DeviceType = 1 And DeviceModel = 3 Then
            Return ("JUST868 ")
        ElseIf DeviceFamily = 1 And DeviceType = 1 And DeviceModel = 4 Then
            Return ("JUST868 EXT ")
        ElseIf DeviceFamily = 1 And DeviceType = 4 And DeviceModel = 2 Then
            Return ("TIDE ")
        ElseIf DeviceFamily = 4 And DeviceType = 0 And DeviceModel = 1 Then
            Return ("REPEATER ")
        Else
            Return ("UNKNOWN : F= " & DeviceFamily.ToString & "T= " & DeviceType.ToString & "M= " & DeviceModel.ToString)
        End If

    End Function
    'Get the public name in enum
    Public Function GetSortedEnumNames(ByVal t As Type) As String()
        ' Any type whose direct base is not System.Enum gets an ArgumentException. The names are
        ' sorted with the default string comparison (current culture), not by value.
        If (t.BaseType.FullName = "System.Enum") Then
            Dim vt As String() = [Enum].GetNames(t)
            Array.Sort(vt)
            Return vt
        Else
            Throw New ArgumentException("Must be an enum", "t")
        End If
    End Function
    ''' <summary>
    ''' Writes dt as semicolon-separated text: a header line of column captions, then one line per
    ''' row with each value's ToString. Nothing is quoted or escaped, so a value containing ';' adds
    ''' a column when LoadCSVFileToDataTable reads the file back. An existing file is deleted first.
    ''' </summary>
    Public Shared Function SaveDataTableToFile(ByVal dt As DataTable, ByVal filename As String, Optional grid As DataGridView = Nothing) As Boolean

        Dim stRow As String = ""
        Try



            If System.IO.File.Exists(filename) = True Then
                System.IO.File.Delete(filename)
            End If

            Dim i As Integer
            Dim j As Integer
            Using writer As System.IO.StreamWriter = System.IO.File.CreateText(filename)
                stRow = ""
                For i = 0 To dt.Columns.Count - 2


                    stRow = stRow & dt.Columns(i).Caption.ToString
                    stRow = stRow & ";"
                Next
                stRow = stRow & dt.Columns(i).Caption.ToString  ' ultimo caso senza separatore

                writer.WriteLine(stRow)

                For j = 0 To dt.Rows.Count - 1
                    stRow = ""

                    For i = 0 To dt.Columns.Count - 2


                        stRow = stRow & dt.Rows(j)(i).ToString
                        stRow = stRow & ";"
                    Next
                    stRow = stRow & dt.Rows(j)(i).ToString  'caso senza separatore

                    writer.WriteLine(stRow)
                Next
                writer.Close()
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Parses CSV text held in memory. Lines are split at carriage returns and trimmed of spaces,
    ''' and blank lines are skipped. The first non-blank line supplies the column names, all typed
    ''' String. A later line with fewer fields than columns is skipped; one with more fields raises,
    ''' and the result is False.
    ''' </summary>
    Public Function ConvertCSVStringToDataTable(ByVal strCSVTable As String, ByVal strSeparator As String, ByRef dt As DataTable) As Boolean


        Try

            dt = New DataTable()
            Dim i As Integer
            Dim Num As Integer = 0
            Dim stRow As String
            Dim myStringCol() As String
            Dim vector() As String, k As Integer
            vector = Split(strCSVTable, vbCr)
            If IsNothing(vector) Then
                MessageBox.Show("Inernal Error Opening Taylor Serie", "Internal Error")
                Return False
            End If
            For k = 0 To vector.Length - 1

                stRow = Trim(vector(k))


                If Trim(stRow).Length = 0 Then
                Else


                    myStringCol = Split(stRow, strSeparator)
                    If Num = 0 Then
                        For i = 0 To myStringCol.Length - 1
                            dt.Columns.Add(myStringCol(i), GetType(System.String))
                        Next
                    Else
                        If myStringCol.Length < dt.Columns.Count Then
                            Continue For
                        End If
                        Dim row As DataRow = dt.NewRow()
                        For i = 0 To myStringCol.Length - 1
                            row(i) = myStringCol(i)
                        Next   ' Fill 
                        dt.Rows.Add(row)
                    End If
                    Num = Num + 1
                End If
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Reads up to lengthFile bytes from the start of the file; a shorter file yields a shorter
    ''' array. lengthFile is narrowed to Integer for ReadBytes, and failures to open the file
    ''' propagate to the caller.
    ''' </summary>
    Public Shared Function ReadBinaryData(ByVal path As String, ByVal lengthFile As Long) As Byte()
        Dim mystream As System.IO.FileStream
        mystream = New System.IO.FileStream(path, System.IO.FileMode.Open)
        Dim br As System.IO.BinaryReader
        br = New System.IO.BinaryReader(mystream)

        Dim data() As Byte
        data = br.ReadBytes(lengthFile)

        mystream.Close()
        br.Close()

        Return data
    End Function
    'Load a CSV Table in a DataTable:
    Public Shared Function LoadCSVFileToDataTable(ByVal filename As String, ByVal strSeparator As String, ByRef dt As DataTable) As Boolean


        ' Reads the file line by line. The first line gives the column names, all typed String,
        ' and every later line becomes a row. A blank line still becomes a row with an empty first
        ' field. A line with more fields than the header raises, shows the message, and returns
        ' False. A missing file is passed to g_CTraceLog.TraceLogMessage and returns False.
        Try
            If System.IO.File.Exists(filename) = False Then
                g_CTraceLog.TraceLogMessage(System.DateTime.Now, "LOAD MEMMAP", "filename: " & filename & " is missing", Color.Red, True, Color.Chartreuse, 0, False, Nothing)
                Return False
            End If


            dt = New DataTable()
            Dim i As Integer
            Dim Num As Integer = 0
            Dim stRow As String
            Dim myStringCol() As String

            Using reader As System.IO.StreamReader = New System.IO.StreamReader(filename)
                Do Until reader.EndOfStream()
                    stRow = reader.ReadLine()


                    myStringCol = Split(stRow, strSeparator)
                    If Num = 0 Then
                        For i = 0 To myStringCol.Length - 1
                            dt.Columns.Add(myStringCol(i), GetType(System.String))
                        Next
                    Else
                        Dim row As DataRow = dt.NewRow()
                        For i = 0 To myStringCol.Length - 1
                            row(i) = myStringCol(i)
                        Next   ' Fill 
                        dt.Rows.Add(row)
                    End If
                    Num = Num + 1
                Loop
                reader.Close()
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Returns the TABLE_NAME of every entry in the OLE DB tables schema, in schema order. Errors
    ''' opening the file are not caught here. LoadExcelToDataTable accepts a name with or without a
    ''' trailing "$".
    ''' </summary>
    Public Shared Function GetExcelSheetNames(ByVal excelFileName As String) As String()
        Dim connString As String, table As DataTable = Nothing
        connString = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & excelFileName & ";Extended Properties=Excel 8.0;"
        Dim conn As OleDbConnection = New OleDbConnection(connString)
        conn.Open()
        table = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
        conn.Close()
        If table Is Nothing Then Return Nothing
        Dim ActualSheetNames(table.Rows.Count - 1) As String


        Dim i As Integer = 0
        For Each row As DataRow In table.Rows
            ActualSheetNames(i) = row("TABLE_NAME").ToString

            i = i + 1
        Next
        Return ActualSheetNames
    End Function
    ''' <summary>
    ''' Compares names with the VB = operator, so case sensitivity follows the project's Option
    ''' Compare setting.
    ''' </summary>
    Public Shared Function ExistTableInDataSet(ByRef m_dsBuilding As DataSet, ByVal stNomeTabella As String) As Boolean
        'Loading the Database:
        'Controllo se la tabella del database è già presente
        For Each val As DataTable In m_dsBuilding.Tables
            If val.TableName = stNomeTabella Then
                Return True
            End If
        Next

        'Non trovata la tabella allora procedo
        Return False
    End Function

    'Check if a Sheet exist in the Excel File
    Public Shared Function ExistExcelTable(ByRef con As OleDbConnection, ByVal SheetName As String) As Boolean


        ' The connection must already be open. SheetName is compared with the schema's TABLE_NAME
        ' as it stands, so it must include any suffix the provider reports; LoadExcelToDataTable
        ' passes the name with "$" appended.
        Dim table As DataTable = con.GetSchema("Tables")
        For Each row As DataRow In table.Rows
            If row("TABLE_NAME").ToString = SheetName Then
                Return True
            End If
        Next
        Return False


    End Function

    'Load a An Excel Sheet In A Table


    Public Shared Function LoadExcelToDataTable(ByVal filename As String, ByVal SheetName As String, ByRef dt As DataTable, Optional ByVal useHeader As Boolean = True) As Boolean
        ' Loads one named sheet. A trailing "$" is removed and then added back, so either spelling
        ' works. A missing sheet sets dt to Nothing and returns False. useHeader maps to HDR=Yes
        ' or HDR=No. An exception shows a message, and the function ends with the default False.
        ' Finally closes the connection on every path.
        Dim oleExcelConnector As OleDbConnection = New OleDbConnection

        Dim ds1 As DataSet = New DataSet
        If System.IO.File.Exists(filename) = False Then
            MessageBox.Show("The filename: " & filename & " is not existing")
            Return False
        End If
        Try
            Dim connectString As String
            Dim strHdr As String = ""
            If useHeader = True Then strHdr = "Yes" Else strHdr = "No"
            connectString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                 filename & _
                 ";Extended Properties=""Excel 8.0;HDR=" & strHdr & ";IMEX=1"""

            oleExcelConnector = New OleDbConnection(connectString)
            oleExcelConnector.Open()
            If SheetName(SheetName.Length - 1) = "$" Then SheetName = SheetName.Remove(SheetName.Length - 1, 1)

            If ExistExcelTable(oleExcelConnector, SheetName & "$") = False Then
                dt = Nothing

                Return False
            End If


            Dim adapter As OleDbDataAdapter = New OleDbDataAdapter("select * from [" & SheetName & "$]", oleExcelConnector)

            adapter.Fill(ds1)
            dt = ds1.Tables(0)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            oleExcelConnector.Close()
        End Try

    End Function

    'Convert a DateTime in 2 8 bit bytes
    Public Function FormatInizioPeriodo(ByVal d As t_TIMESTAMP) As String
        ' Formats only day and month, as "dd/MM"; a zero day or month gives "00/00".
        Dim datestring As String = "InvalidDate"
        Dim formatdate As String = "00"
        Try
            If d.Day = 0 Or d.Month = 0 Then
                datestring = "00/00"
            Else
                datestring = (d.Day).ToString(formatdate) _
                    & "/" & (d.Month).ToString(formatdate)
            End If
        Catch ex As Exception
            datestring = "Invalid Date"
        End Try
        Return datestring
    End Function
    ''' <summary>
    ''' Replaces both '.' and ',' with the current culture's decimal separator, so with ',' as the
    ''' separator, "3.5" becomes "3,5". Grouping separators are replaced as well.
    ''' </summary>
    Public Shared Function FixGlobalizationChar(ByVal str As String) As String

        Dim cultureSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        str = str.Replace(".", cultureSeparator)
        str = str.Replace(",", cultureSeparator)

        Return str
    End Function
    ' Copy a number of Byte ( Len)begin from start of a number au8Data in a Byte buffer au8Buffer at Index Idx 
    ' Return the new value of the Idx
    Public Shared Function CopyByteBuffer(ByRef au8Buffer As Byte(), ByVal idx As Integer, ByVal len As Integer, ByVal au8Data() As Byte, ByVal start As Integer) As Integer
        ' Copies au8Data from index start to its end into au8Buffer, beginning at idx, and returns
        ' the index after the last byte written. Four bytes from start 0 at idx 10 fill positions
        ' 10..13 and return 14. len does not limit the copy; it only triggers a debugger break
        ' when it differs from the data length. If the buffer is too short, the exception is
        ' traced and the function ends with the default 0.
        Dim i As Integer
        Try

            If len <> au8Data.Length AndAlso Debugger.IsAttached Then
                Debugger.Break() ' Stop here in DEBUG !!!
            End If
            For i = start To au8Data.Length - 1
                au8Buffer(idx) = au8Data(i)
                idx = idx + 1
            Next
            Return idx
        Catch ex As Exception

            g_CTraceLog.TraceException(ex, False)
        End Try

    End Function
    'Controlla se il numero di Serie passato è Formalmente corretto
    ' Il Cklecksum su bus locale è i primi sei numeri a Destra del numero ( Non include l'ultima Cifra )
    ' La somma delle cifre pari + 3 * la somma delle cifre dispari fornisce un numero che va completato
    ' portandolo al decina immediatamente superiore per ottenere la Checksum __________________T____Td= Td-T
    'Se la somma delle cifre pari + 3 * la somma delle cifre dispari è un multiplo di 10 allora la Checksum è 0 Td=0 e si mette 0 __________;__________T____T0= T-T=0
    'Chieck serial Number check if the Serial number is consistent and returns the checksum in checkDigit                               
    Public Shared Function CheckSerialNumber(ByVal serialNumber As String, Optional ByRef checkDigit As Integer = Nothing) As Boolean
        ' Digits at even positions 0, 2, 4 and 6 are summed and tripled, and the digits at
        ' positions 1, 3 and 5 are added. The check digit is the amount that lifts this total to
        ' the next multiple of ten. For "12345670": 3 × (1+3+5+7) = 48, plus 2+4+6 gives 60, so
        ' the check digit is 0. That matches the last character, so the result is True. checkDigit
        ' is set only when the first seven characters are digits.
        If String.IsNullOrEmpty(serialNumber) Then Return False

        If serialNumber.Length <> SERIAL_NUMBER_LENGTH Then Return False

        Dim iDigit As Integer
        Dim chrs As Char() = serialNumber.ToCharArray()
        Dim sum As Integer = 0
        ' The bound chrs.Count - 1 - 1 keeps the last character, the check digit itself, out of
        ' both sums.
        For t As Integer = 0 To chrs.Count - 1 - 1 Step 2
            Try
                If Not Integer.TryParse(chrs(t), iDigit) Then
                    Throw New Exception("not a number")
                End If
                sum = sum + iDigit
            Catch ex As Exception
                Return False
            End Try
        Next



        sum = sum * 3
        For t As Integer = 1 To chrs.Count - 1 - 1 Step 2
            Try
                If Not Integer.TryParse(chrs(t), iDigit) Then
                    Throw New Exception("not a number")
                End If
                sum = sum + iDigit

            Catch ex As Exception
                Return False
            End Try
        Next

        ' Math.Ceiling rounds sum / 10 up, so a total of 57 gives 60 - 57 = 3, and an exact
        ' multiple of ten gives 0.
        checkDigit = (Math.Ceiling(sum / 10) * 10) - sum


        If Not Integer.TryParse(chrs.Last(), iDigit) Then
            Return False
        End If
        If checkDigit = iDigit Then Return True

        Return False
    End Function
    'Convert a String like yyMMddDnnnn in a Date
    Public Shared Function ConvertInstallDateStringToDate(ByVal INST_DATE As String) As Date
        ' Only the first six characters are used. Val yields 0 for non-digits, so an invalid month
        ' or day makes the Date constructor raise, and the result is Date.MinValue. Strings
        ' shorter than six characters end the same way.
        Try


            Dim yy As Integer = 2000 + Val(INST_DATE(0) & INST_DATE(1))
            Dim MM As Integer = Val(INST_DATE(2) & INST_DATE(3))
            Dim dd As Integer = Val(INST_DATE(4) & INST_DATE(5))

            Return New Date(yy, MM, dd)
        Catch ex As Exception

            Return Date.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Returns the names in the order Enum.GetNames gives them, which is by underlying value rather
    ''' than alphabetical.
    ''' </summary>
    Public Shared Function GetEnumNames(ByVal t As Type) As String()
        If (t.BaseType.FullName = "System.Enum") Then
            Return [Enum].GetNames(t)
        Else
            Throw New ArgumentException("Must be an enum", "t")
        End If
    End Function



    ''' <summary>
    ''' Looks up the field named by the value's ToString. A value without its own member, such as an
    ''' undefined number or a combination of flags, finds no field and gives "reserved". Otherwise
    ''' it returns the first DescriptionAttribute's text, or the member name when there is no such
    ''' attribute.
    ''' </summary>
    Public Shared Function GetDescription(EnumConstant As [Enum]) As String
        Dim fi As FieldInfo = EnumConstant.GetType().GetField(EnumConstant.ToString())
        If IsNothing(fi) = True Then Return "reserved"
        Dim attributes As DescriptionAttribute() = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
        If (attributes.Length > 0) Then
            Return attributes(0).Description
        Else
            Return EnumConstant.ToString()
        End If
    End Function

    ''' <summary>
    ''' Parses the text before the first 'D' exactly as yyMMdd with the invariant culture. Empty
    ''' leading text returns Nothing, which for DateTime is DateTime.MinValue, and a failed parse
    ''' also leaves MinValue.
    ''' </summary>
    Public Shared Function ExtractChInstDateFromString(ByVal stTmpDate As String) As DateTime
        Dim parts() As String = stTmpDate.Split("D"c)
        If Not (parts.Length > 0 AndAlso Not String.IsNullOrEmpty(parts(0))) Then
            Return Nothing
        End If

        Dim parsedDate As DateTime = DateTime.MinValue
        DateTime.TryParseExact(parts(0), "yyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate)
        Return parsedDate
    End Function

    ''' <summary>
    ''' Hashes the UTF-16 little-endian bytes of SourceText with SHA-256 and returns the 32-byte
    ''' digest as a 44-character Base64 string.
    ''' </summary>
    Private Shared Function GenerateHash(ByVal SourceText As String) As String
        Dim Ue As New UnicodeEncoding()
        Dim ByteSourceText() As Byte = Ue.GetBytes(SourceText)
        Using Sha As New SHA256Managed()
            Dim ByteHash() As Byte = Sha.ComputeHash(ByteSourceText)
            Return Convert.ToBase64String(ByteHash)
        End Using
    End Function

    ''' <summary>
    ''' Divides by 1024 raised to the enum's numeric value, so 2048 bytes as KB gives 2. An
    ''' undefined enum value returns -1, which ConvertSize turns into Nothing.
    ''' </summary>
    Private Shared Function ConvertBytes(ByVal bytes As Long, ByVal convertTo As convTo) As Double
        If [Enum].IsDefined(GetType(convTo), convertTo) Then
            Return bytes / Math.Pow(1024, CInt(convertTo))
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Picks the largest unit not above the size. B and KB are rounded to whole numbers and MB to
    ''' TB to one decimal, and the exact byte count follows with current-culture grouping. 1536
    ''' gives "2 KB (1,536 bytes)", since Math.Round takes 1.5 to the even 2, and 1572864 gives "1.5
    ''' MB (1,572,864 bytes)". Sizes of 1024 TB or more return Nothing, and negative sizes fall into
    ''' the bytes branch.
    ''' </summary>
    Public Shared Function ConvertSize(ByVal fileSize As Long) As String
        Dim sizeOfKB As Long = 1024
        Dim sizeOfMB As Long = 1048576
        Dim sizeOfGB As Long = 1073741824
        Dim sizeOfTB As Long = 1099511627776
        Dim sizeofPB As Long = 1125899906842624

        Dim tempFileSize As Double
        Dim tempFileSizeString As String

        If fileSize < sizeOfKB Then
            tempFileSize = ConvertBytes(fileSize, convTo.B)
            If tempFileSize = -1 Then
                Return Nothing
            Else
                tempFileSizeString = Format(fileSize, "N0")
                Return Math.Round(tempFileSize) & " bytes (" & tempFileSizeString & " bytes)"
            End If
        ElseIf fileSize >= sizeOfKB And fileSize < sizeOfMB Then
            tempFileSize = ConvertBytes(fileSize, convTo.KB)
            If tempFileSize = -1 Then
                Return Nothing
            Else
                tempFileSizeString = Format(fileSize, "N0")
                Return Math.Round(tempFileSize) & " KB (" & tempFileSizeString & " bytes)"
            End If
        ElseIf fileSize >= sizeOfMB And fileSize < sizeOfGB Then
            tempFileSize = ConvertBytes(fileSize, convTo.MB)
            If tempFileSize = -1 Then
                Return Nothing
            Else
                tempFileSizeString = Format(fileSize, "N0")
                Return Math.Round(tempFileSize, 1) & " MB (" & tempFileSizeString & " bytes)"
            End If
        ElseIf fileSize >= sizeOfGB And fileSize < sizeOfTB Then
            tempFileSize = ConvertBytes(fileSize, convTo.GB)
            If tempFileSize = -1 Then
                Return Nothing
            Else
                tempFileSizeString = Format(fileSize, "N0")
                Return Math.Round(tempFileSize, 1) & " GB (" & tempFileSizeString & " bytes)"
            End If
        ElseIf fileSize >= sizeOfTB And fileSize < sizeofPB Then
            tempFileSize = ConvertBytes(fileSize, convTo.TB)
            If tempFileSize = -1 Then
                Return Nothing
            Else
                tempFileSizeString = Format(fileSize, "N0")
                Return Math.Round(tempFileSize, 1) & " TB (" & tempFileSizeString & " bytes)"
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' First escapes every '%' as "%25", so percent signs added afterwards are not escaped again.
    ''' Then each character whose ANSI code from Asc is above 127 is replaced with '%' and its
    ''' uppercase hex code, so a character with code 233 becomes "%E9". The first Replace for a
    ''' repeated character already covers all its occurrences.
    ''' </summary>
    Public Shared Function ExtendedAsciiPercentEncoding(ByVal stString As String) As String
        Dim i As Integer = 0
        Dim iAsc As Integer = 0
        Dim stChar As String
        Dim stChars() As String = Nothing
        Dim stHex() As String = Nothing
        Dim count As Integer = 0

        stString = stString.Replace("%", "%25")
        For i = 0 To stString.Length - 1
            stChar = stString(i)
            iAsc = Asc(stChar)
            If iAsc > 127 Then
                ReDim Preserve stChars(count)
                ReDim Preserve stHex(count)
                stChars(stChars.Count - 1) = stChar
                stHex(stHex.Count - 1) = iAsc.ToString("X")
                count = count + 1
            End If
        Next
        If Not IsNothing(stChars) Then
            For i = 0 To stChars.Count - 1
                stString = stString.Replace(stChars(i), "%" & stHex(i))
            Next
        End If
        Return stString
    End Function

    ''' <summary>
    ''' Every '%' must be followed by two hex digits or the call throws. "%25" turns back into '%',
    ''' last, so that a restored '%' starts no new escape.
    ''' </summary>
    Public Shared Function ExtendedAsciiPercentDecoding(ByVal stString As String) As String
        ' Collects each '%' plus the next two characters and decodes them as a hex character code.
        ' Each escape except "%25" is then replaced everywhere, so "%E9%25" gives the character
        ' with code 233 followed by '%'.
        Dim i As Integer = 0
        Dim stChars() As String = Nothing
        Dim stHex() As String = Nothing
        Dim count As Integer = 0

        For i = 0 To stString.Length - 1
            If stString(i) = "%" Then
                ReDim Preserve stHex(count)
                ReDim Preserve stChars(count)
                stHex(count) = stString(i + 1) & stString(i + 2)
                stChars(count) = Chr(Convert.ToInt32(stHex(count), 16))
                count = count + 1
            End If
        Next
        If Not IsNothing(stHex) Then
            For i = 0 To stHex.Count - 1
                If stHex(i) <> "25" Then stString = stString.Replace("%" & stHex(i), stChars(i))
            Next
            stString = stString.Replace("%25", "%")
        End If
        Return stString
    End Function

    ''' <summary>
    ''' True for family 5 and type 6, whatever the model; iModel is not read.
    ''' </summary>
    Public Shared Function isDHARMA(ByVal iFamily As Integer, ByVal iType As Integer, ByVal iModel As Integer) As Boolean
        If iFamily = 5 AndAlso iType = 6 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True for family 1 and type 3; iModel is not read.
    ''' </summary>
    Public Shared Function isGRADO(ByVal iFamily As Integer, ByVal iType As Integer, ByVal iModel As Integer) As Boolean
        If iFamily = 1 AndAlso iType = 3 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True for family 1 and type 2; iModel is not read.
    ''' </summary>
    Public Shared Function isTide(ByVal iFamily As Integer, ByVal iType As Integer, ByVal iModel As Integer) As Boolean
        If iFamily = 1 AndAlso iType = 2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True for family 1 and type 1; iModel is not read.
    ''' </summary>
    Public Shared Function isJUST(ByVal iFamily As Integer, ByVal iType As Integer, ByVal iModel As Integer) As Boolean
        If iFamily = 1 AndAlso iType = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True only for family 1, type 1 or 2, and model 9, 11 or 12.
    ''' </summary>
    Public Shared Function isMBUS(ByVal iFamily As Integer, ByVal iType As Integer, ByVal iModel As Integer) As Boolean
        If iFamily = 1 Then
            If iType = 2 OrElse iType = 1 Then
                Select Case iModel
                    Case 9, 11, 12
                        Return True
                End Select
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns 1, 2 or 4 from the triple. For family 1 type 2, models 2, 4 and 7 give 2, models 5
    ''' and 8 give 4, and every other model gives 1. Family 1 type 3 gives 4, and anything else
    ''' gives 1.
    ''' </summary>
    Public Shared Function FromFamTypeModToKTs(ByVal iFamily As Integer, ByVal iType As Integer, ByVal iModel As Integer) As Integer
        If iFamily = 1 Then
            If iType = 2 Then
                Select Case iModel
                    Case 1
                        Return 1
                    Case 2
                        Return 2
                    Case 3
                        Return 1
                    Case 4
                        Return 2
                    Case 5
                        Return 4
                    Case 6
                        Return 1
                    Case 7
                        Return 2
                    Case 8
                        Return 4
                    Case Else
                        Return 1
                End Select
            ElseIf iType = 3 Then
                Return 4
            End If
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Reads the first eight hex characters as four bytes, taken from the right. "3F800000" becomes
    ''' 00 00 80 3F, which BitConverter reads as 1.0 on a little-endian machine. Short or non-hex
    ''' input returns NaN.
    ''' </summary>
    Public Shared Function ConvertHexToSingle(ByVal hexValue As String) As Single
        Try
            Dim iOutputIndex As Integer = 0
            Dim bArray(3) As Byte
            For iInputIndex As Integer = 6 To 0 Step -2
                bArray(iOutputIndex) = Byte.Parse(hexValue.Substring(iInputIndex, 2), NumberStyles.HexNumber)
                iOutputIndex = iOutputIndex + 1
            Next
            Return BitConverter.ToSingle(bArray, 0)
        Catch ex As Exception
        End Try
        Return Single.NaN
    End Function

    ''' <summary>
    ''' x is ByVal, so ReDim Preserve builds a new array and the caller's x is left as it was. A
    ''' Nothing x yields a copy of y; y itself must not be Nothing.
    ''' </summary>
    Public Shared Function ArrayConcat(ByVal x() As Byte, ByVal y() As Byte) As Byte()
        Dim oldLen As Integer
        If IsNothing(x) Then
            oldLen = 0
        Else
            oldLen = x.Length
        End If
        ReDim Preserve x(oldLen + y.Length - 1)
        y.CopyTo(x, oldLen)
        Return x
    End Function

    ''' <summary>
    ''' Creates the file, or overwrites an existing one. A Nothing Data writes an empty file, and
    ''' any failure returns False.
    ''' </summary>
    Public Shared Function SaveByteStreamData(ByVal FileName As String, ByVal Data() As Byte) As Boolean
        Dim bw As BinaryWriter = Nothing
        Try
            bw = New BinaryWriter(File.Create(FileName))
            If Data IsNot Nothing Then
                bw.Write(Data)
            End If
            bw.Flush()
            bw.Close()
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Loads the whole file into the stream's buffer with one Read and returns the stream with
    ''' Position still at 0, ready to be read from the start.
    ''' </summary>
    Public Shared Function FileToMemoryStream(ByVal filename As String) As MemoryStream
        Dim ms As New MemoryStream()
        Using fs As FileStream = File.OpenRead(filename)
            ms.SetLength(fs.Length)
            fs.Read(ms.GetBuffer(), 0, CInt(fs.Length))
        End Using
        Return ms
    End Function

    ''' <summary>
    ''' Each member's value is the power of 1024 that ConvertBytes divides by; ConvertSize uses only
    ''' B through TB.
    ''' </summary>
    Public Enum convTo As Integer
        B = 0
        KB = 1
        MB = 2
        GB = 3
        TB = 4
        PB = 5
        EB = 6
        ZI = 7
        YI = 8
    End Enum
End Class
