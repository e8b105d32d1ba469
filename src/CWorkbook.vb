' Loads an XML workbook file in the constructor and turns one worksheet element into a DataTable.
' Worksheets are the root's direct children whose local tag name is 'worksheet', ignoring case and
' namespace. Lookup by position turns the index into the sheet's Name attribute and then uses
' lookup by name, where the first row gives the column names.
Imports System.Xml.Linq

Public Class CWorkbook

  Private m_Document As XElement

  ''' <summary>
  ''' Returns the value of the first attribute whose local name matches, ignoring case, or an empty
  ''' string when none matches.
  ''' </summary>
  Private Function GetAttributeValue(ByVal node As XElement, ByRef name As String) As String
    Dim strRetValue As String = ""
    For Each attribute As XAttribute In node.Attributes
      If attribute.Name.LocalName.ToLower = name.ToLower Then
        strRetValue = attribute.Value
        Exit For
      End If
    Next
    Return strRetValue
  End Function

  Public ReadOnly Property WorksheetsCount() As Integer
    Get
      Dim nr As Integer = 0

      For Each element As XElement In m_Document.Elements
        If element.Name.LocalName.ToLower = "worksheet" Then
          nr += 1
        End If
      Next
      Return nr
    End Get
  End Property

  Public Function GetWorksheet(ByVal worksheetNumber As Integer) As DataTable
    Dim dt1 As New DataTable
    Dim cont As Integer = 0
    For Each element As XElement In m_Document.Elements
      If element.Name.LocalName.ToLower = "worksheet" Then
        ' The index is zero-based and counts worksheet children only: with sheets A, B, C, index 1
        ' stops at B. An index out of range returns an empty, unnamed table.
        If cont = worksheetNumber Then
          dt1 = GetWorksheet(GetAttributeValue(element, "Name"))
          Exit For
        End If
        cont += 1
      End If
    Next
    Return dt1
  End Function

  Public Function GetWorksheet(ByVal worksheetName As String) As DataTable
    Dim dt1 As New DataTable
    Dim firstrow As Boolean
    dt1.TableName = worksheetName

    For Each element As XElement In m_Document.Elements
      If element.Name.LocalName.ToLower = "worksheet" Then
        ' The sheet name must match exactly, case included; with no match the table stays empty
        ' but keeps the requested name.
        If GetAttributeValue(element, "Name") = worksheetName Then
          firstrow = False
          ' Rows are read from the worksheet's first child node, which must be an element that
          ' holds them.
          For Each row As XElement In CType(element.FirstNode, XElement).Elements
            If row.Name.LocalName.ToLower = "row" Then
              If firstrow = False Then
                'la prima riga crea le colonne
                For Each cell As XElement In row.Elements
                  ' Header texts become column names, so duplicate texts make Columns.Add throw.
                  dt1.Columns.Add(cell.Value)
                Next
                firstrow = True
              Else
                'le righe successive si inseriscono nelle colonne già create
                Dim NewRow As DataRow
                NewRow = dt1.NewRow()
                Dim cells As IEnumerable(Of XElement) = row.Elements()
                Dim numcel As Integer = cells.Count()
                ' Cells fill columns by position; columns past the row's last cell keep their
                ' default value.
                For i = 0 To numcel - 1
                  NewRow(i) = cells(i).Value
                Next
                dt1.Rows.Add(NewRow)
              End If
            End If
          Next
        End If
      End If
    Next
    Return dt1
  End Function

  Public Sub New(ByVal filename As String)
    m_Document = XElement.Load(filename)
  End Sub

End Class
