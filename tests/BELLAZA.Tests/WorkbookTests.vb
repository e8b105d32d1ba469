Imports System.IO

Public Class WorkbookTests
    ''' <summary>
    ''' SpreadsheetML workbook with two sheets in order, Info then Config; in each sheet the first
    ''' row supplies the column names and later rows become data rows.
    ''' </summary>
    Private Const WORKBOOK As String =
        "<?xml version=""1.0""?><Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">" &
        "<Styles/>" &
        "<Worksheet ss:Name=""Info""><Table><Row><Cell><Data ss:Type=""String"">Label</Data></Cell><Cell><Data ss:Type=""String"">Value</Data></Cell></Row>" &
        "<Row><Cell><Data ss:Type=""String"">Model</Data></Cell><Cell><Data ss:Type=""Number"">7</Data></Cell></Row></Table></Worksheet>" &
        "<Worksheet ss:Name=""Config""><Table><Row><Cell><Data ss:Type=""String"">Offset</Data></Cell></Row>" &
        "<Row><Cell><Data ss:Type=""String"">0010</Data></Cell></Row><Row><Cell><Data ss:Type=""String"">0012</Data></Cell></Row></Table></Worksheet>" &
        "</Workbook>"

    ''' <summary>
    ''' Two public properties of different types, so the ToDataTable test can check that each
    ''' property becomes a column typed like the property.
    ''' </summary>
    Public Class Reading
        Public Property Label As String
        Public Property Count As Integer
    End Class

    <Fact>
    Public Sub WorkbookGivesItsWorksheetsByIndexAndByName()
        ' CWorkbook is built from a path, so the XML is first written to a temporary file.
        Dim filename As String = Path.GetTempFileName()
        File.WriteAllText(filename, WORKBOOK)
        Dim book As New CWorkbook(filename)

        Assert.Equal(2, book.WorksheetsCount)
        ' Index 1 returns Config, the second sheet, so sheet indexes count from zero in document
        ' order.
        Dim config As DataTable = book.GetWorksheet(1)
        Assert.Equal("Config", config.TableName)
        Assert.Equal("Offset", config.Columns(0).ColumnName)
        ' The leading zeros survive because the cells are typed String and come back as strings.
        Assert.Equal({"0010", "0012"}, config.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))

        Dim info As DataTable = book.GetWorksheet("Info")
        Assert.Equal({"Label", "Value"}, info.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' The Number cell is compared with the string "7", so the value is expected back as text,
        ' not as a number.
        Assert.Equal("7", info.Rows(0)("Value"))

        ' Index 2 is past both sheets; the result is expected to be an empty unnamed table rather
        ' than an exception.
        Assert.Equal(0, book.GetWorksheet(2).Columns.Count)
        Assert.Equal("", book.GetWorksheet(2).TableName)
    End Sub

    <Fact>
    Public Sub ToDataTableMakesAColumnPerPublicProperty()
        Dim readings As New List(Of Reading) From {New Reading With {.Label = "A", .Count = 1}, New Reading With {.Label = "B", .Count = 2}}

        ' The second argument becomes the table name.
        Dim dt As DataTable = Extenders.ToDataTable(readings, "Readings")

        Assert.Equal("Readings", dt.TableName)
        Assert.Equal(GetType(String), dt.Columns("Label").DataType)
        Assert.Equal(GetType(Integer), dt.Columns("Count").DataType)
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal(2, dt.Rows(1)("Count"))
        Assert.ThrowsAny(Of Exception)(Function() Extenders.ToDataTable({"text"}))
    End Sub

    <Fact>
    Public Sub CsvSavedWithHeaderLoadsBack()
        Dim dt As New DataTable("Map")
        dt.Columns.Add("Offset")
        dt.Columns.Add("Label")
        dt.Rows.Add("0010", "Name")
        dt.Rows.Add("0012", "")
        Dim filename As String = Path.GetTempFileName()

        ' The expected lines show a header row first, then ';' between fields, with an empty value
        ' leaving a trailing separator.
        Assert.True(CUtils.SaveDataTableToFile(dt, filename))
        Assert.Equal({"Offset;Label", "0010;Name", "0012;"}, File.ReadAllLines(filename))

        Dim loaded As DataTable = Nothing
        Assert.True(CUtils.LoadCSVFileToDataTable(filename, ";", loaded))
        Assert.Equal("Label", loaded.Columns(1).ColumnName)
        Assert.Equal("Name", loaded.Rows(0)("Label"))
        ' Two rows, not three, shows the header line is read back as column names and not as data.
        Assert.Equal(2, loaded.Rows.Count)

        Dim ds As New DataSet()
        ds.Tables.Add(loaded)
        loaded.TableName = "Map"
        Assert.True(CUtils.ExistTableInDataSet(ds, "Map"))
        ' Looking up "map" fails where "Map" succeeds, so the lookup is case-sensitive.
        Assert.False(CUtils.ExistTableInDataSet(ds, "map"))
    End Sub

    <Fact>
    Public Sub CsvStringSkipsBlankAndShortLines()
        Dim dt As DataTable = Nothing

        ' Lines split on vbCr: the blank line is skipped and "4;5" has fewer fields than the three
        ' headers, so only "1;2;3" becomes a row.
        Assert.True(New CUtils().ConvertCSVStringToDataTable("A;B;C" & vbCr & vbCr & "1;2;3" & vbCr & "4;5", ";", dt))

        Assert.Equal(3, dt.Columns.Count)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("3", dt.Rows(0)("C"))
    End Sub

    <Fact>
    Public Sub CsvWithTooManyFieldsOrNoFileFails()
        Dim filename As String = Path.GetTempFileName()
        ' The data line has three fields against two header columns.
        File.WriteAllLines(filename, {"A;B", "1;2;3"})
        Dim dt As DataTable = Nothing

        Using closer As New MessageBoxCloser()
            Assert.False(CUtils.LoadCSVFileToDataTable(filename, ";", dt))
            ' After the field-count failure Texts holds one entry; after the missing-file failure
            ' it still holds only one, so that failure adds no entry.
            Assert.Single(closer.Texts)
            Assert.False(CUtils.LoadCSVFileToDataTable(filename & ".missing", ";", dt))
            Assert.Single(closer.Texts)
        End Using
    End Sub
End Class
