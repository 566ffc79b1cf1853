' Writes report result items to a CSV file or an Excel workbook, with one column per included
' attribute in that list's order. Each cell value is looked up in the item's Properties by the
' attribute's UniqueId. Missing or null values become blank cells, and multi-valued attributes are
' joined into one cell. The CSV path checks Cancelled as it goes, while the Excel path always runs
' to the end and then saves. Any other format value, such as Unknown, writes nothing.
Imports System.IO
Imports C1.WPF.Excel
Imports System.Windows.Media
Imports Prinovan.ActiveDirectory

Public Class ResultsExporter
    Public Enum ExportFormat
        Unknown
        Csv
        Excel
    End Enum

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Cancelled is read only by the CSV path, before each row and each cell. Export never clears
    ''' it, so once it is set, later CSV exports on the same instance stop at once.
    ''' </summary>
    Public Property Cancelled As Boolean = False

    Public Sub Export(ByVal results As List(Of ReportResultItem), ByVal FilterName As String, ByVal IncludedAttributes As List(Of ActiveDirectory.AdAttribute), ByVal Format As ExportFormat, ByVal FilePath As String)
        If Format = ExportFormat.Csv Then
            ' False overwrites any existing file. UTF8 writes a byte-order mark, which lets
            ' spreadsheet programs detect the encoding.
            Using output As New StreamWriter(FilePath, False, System.Text.Encoding.UTF8)
                For col = 0 To IncludedAttributes.Count - 1
                    output.Write("""" & IncludedAttributes(col).DisplayName & """")
                    If col <> IncludedAttributes.Count - 1 Then output.Write(",")
                Next
                output.Write(Environment.NewLine)
                Dim r, a As Integer
                For r = 0 To results.Count - 1
                    ' Leaving here disposes the writer through Using, so the file keeps the header
                    ' and the rows finished so far.
                    If Me.Cancelled Then
                        Exit Sub
                    End If
                    Dim result As ReportResultItem = results(r)
                    For a = 0 To IncludedAttributes.Count - 1
                        ' Stopping mid-row still writes the newline below, and the next row's
                        ' check then leaves the method. The file ends with a partial row.
                        If Me.Cancelled Then
                            Exit For
                        End If
                        Try
                            Dim objAttribute As AdAttribute = IncludedAttributes(a)
                            Dim value As String = String.Empty
                            ' A missing key or a null value leaves value empty, and the check
                            ' below turns that into a single space.
                            If result.Properties.ContainsKey(objAttribute.UniqueId) AndAlso Not result.Properties(objAttribute.UniqueId) Is Nothing Then
                                If objAttribute.IsMultiValued Then
                                    ' Null entries are skipped, and each entry is followed by ";
                                    ' ". For example, entries "a" and "b" give "a; b; ", with the
                                    ' trailing separator included.
                                    For Each entry In result.Properties(objAttribute.UniqueId)
                                        If entry IsNot Nothing Then value = value & CStr(entry) & "; "
                                    Next
                                Else
                                    ' A single value is converted implicitly from Object to
                                    ' String.
                                    value = result.Properties(objAttribute.UniqueId)
                                End If
                            End If
                            ' Empty or whitespace values are written as a single space, so
                            ' every field is a quoted value. A quote inside a value is doubled.
                            If String.IsNullOrWhiteSpace(value) Then value = " "
                            value = value.Replace("""", """""")
                            ' Only the last column omits the comma after its closing quote.
                            If a = IncludedAttributes.Count - 1 Then
                                output.Write("""" & value & """")
                            Else
                                output.Write("""" & value & """,")
                            End If
                        Catch ex As Exception
                            ' A failure in any cell is rethrown with the column's display name and
                            ' the account's distinguished name, so the failing value can be found.
                            Throw New ApplicationException("Error export value of column " & IncludedAttributes(a).DisplayName & " for account " & result.DistinguishedName & " : " & ex.Message)
                        End Try
                    Next
                    output.Write(Environment.NewLine)
                Next
            End Using
        ElseIf Format = ExportFormat.Excel Then
            Try
                Using bk As New C1XLBook
                    bk.CompatibilityMode = CompatibilityMode.Excel2007
                    ' Layout by sheet index: title at row 1 merged over columns 1 to 3, filter,
                    ' time and user at rows 3 to 5, headers at row 7, and data from row 8. Column
                    ' 0 is left empty.
                    Dim Sht As XLSheet = bk.Sheets(0)
                    Sht(1, 1).Value = "AD Tidy Results Export"
                    Sht(1, 1).Style = New XLStyle(bk) With {.Font = New XLFont("Arial", 13)}
                    Sht.MergedCells.Add(New XLCellRange(1, 1, 1, 3))
                    Sht(3, 1).Value = "Filter: " & FilterName
                    ' Uses local time in the current culture's short date and time formats.
                    Sht(4, 1).Value = "Exported at:  " & Now.ToShortDateString & " " & Now.ToShortTimeString
                    Sht(5, 1).Value = "Exported by:  " & System.Environment.UserName
                    Sht.MergedCells.Add(New XLCellRange(3, 3, 1, 3))
                    Sht.MergedCells.Add(New XLCellRange(4, 4, 1, 3))
                    Sht.MergedCells.Add(New XLCellRange(5, 5, 1, 3))
                    Dim xlsHeaderStyle As XLStyle = New XLStyle(bk) With {.Font = New XLFont("Arial", 10, True, False), .BackColor = ColorConverter.ConvertFromString("#FFC1D5EB"), .BorderBottom = XLLineStyleEnum.Thin, .BorderLeft = XLLineStyleEnum.Thin, .BorderRight = XLLineStyleEnum.Thin, .BorderTop = XLLineStyleEnum.Thin}
                    Dim xlsStyle As XLStyle = New XLStyle(bk) With {.WordWrap = False, .Font = New XLFont("Arial", 10), .AlignVert = XLAlignVertEnum.Top, .BorderBottom = XLLineStyleEnum.Thin, .BorderLeft = XLLineStyleEnum.Thin, .BorderRight = XLLineStyleEnum.Thin, .BorderTop = XLLineStyleEnum.Thin}
                    Dim xlsMultiStyle As XLStyle = New XLStyle(bk) With {.WordWrap = True, .Font = New XLFont("Arial", 10), .BorderBottom = XLLineStyleEnum.Thin, .BorderLeft = XLLineStyleEnum.Thin, .BorderRight = XLLineStyleEnum.Thin, .BorderTop = XLLineStyleEnum.Thin}
                    ' Widths are keyed by UniqueId. Two included attributes with the same UniqueId
                    ' make Add throw, and the outer catch turns that into an ApplicationException.
                    Dim widths As New Dictionary(Of String, Integer)
                    ' Estimated column width is characters times a factor: 140 for text under 10
                    ' characters, 110 otherwise. So "Username" (8) gives 1120, and a 20-character
                    ' value gives 2200. Because of the threshold, 9 characters (1260) get more
                    ' width than 10 (1100).
                    Dim singleValueWidthFactor As Integer = 140
                    Dim multiValueWidthFactor As Integer = 110
                    For i = 0 To IncludedAttributes.Count - 1
                        Dim label As String = IncludedAttributes.Item(i).DisplayName
                        Sht(7, i + 1).Value = label
                        If label.Length < 10 Then
                            widths.Add(IncludedAttributes(i).UniqueId, (label.Length * singleValueWidthFactor))
                        Else
                            widths.Add(IncludedAttributes(i).UniqueId, (label.Length * multiValueWidthFactor))
                        End If
                        Sht(7, i + 1).Style = xlsHeaderStyle
                        Sht.Columns(i + 1).Width = widths(IncludedAttributes(i).UniqueId)
                    Next

                    ' Result r goes to sheet row r + 8, directly below the header row.
                    For r As Integer = 0 To results.Count - 1
                        Dim result As ReportResultItem = results(r)
                        For a = 0 To IncludedAttributes.Count - 1
                            Dim objAttribute As AdAttribute = IncludedAttributes(a)
                            Dim value As String = String.Empty
                            If result.Properties.ContainsKey(objAttribute.UniqueId) AndAlso Not result.Properties(objAttribute.UniqueId) Is Nothing Then
                                If objAttribute.IsMultiValued Then
                                    ' Multi-valued cells wrap text and put each non-null entry on
                                    ' its own line through CRLF. The column grows to fit the
                                    ' longest single entry, not the joined text.
                                    Sht(r + 8, a + 1).Style = xlsMultiStyle
                                    For Each entry In result.Properties(objAttribute.UniqueId)
                                        If entry IsNot Nothing Then
                                            value = value & CStr(entry) & vbCrLf
                                            ' Widths only ever grow, so each column ends at the
                                            ' widest estimate among its header and every value.
                                            If (CStr(entry)).Length < 10 Then
                                                If (CStr(entry).Length * singleValueWidthFactor) > widths(objAttribute.UniqueId) Then
                                                    widths(objAttribute.UniqueId) = CStr(entry).Length * singleValueWidthFactor
                                                    Sht.Columns(a + 1).Width = widths(objAttribute.UniqueId)
                                                End If
                                            Else
                                                If (CStr(entry).Length * multiValueWidthFactor) > widths(objAttribute.UniqueId) Then
                                                    widths(objAttribute.UniqueId) = CStr(entry).Length * multiValueWidthFactor
                                                    Sht.Columns(a + 1).Width = widths(objAttribute.UniqueId)
                                                End If
                                            End If
                                        End If
                                    Next
                                Else
                                    ' Single values use the non-wrapping, top-aligned style.
                                    Sht(r + 8, a + 1).Style = xlsStyle
                                    Dim tempValue As Object
                                    tempValue = result.Properties(objAttribute.UniqueId)
                                    If tempValue IsNot Nothing Then
                                        value = result.Properties(objAttribute.UniqueId)
                                        If (value).Length < 10 Then
                                            If (value.Length * singleValueWidthFactor) > widths(objAttribute.UniqueId) Then
                                                widths(objAttribute.UniqueId) = value.Length * singleValueWidthFactor
                                                Sht.Columns(a + 1).Width = widths(objAttribute.UniqueId)
                                            End If
                                        Else
                                            If (value.Length * multiValueWidthFactor) > widths(objAttribute.UniqueId) Then
                                                widths(objAttribute.UniqueId) = value.Length * multiValueWidthFactor
                                                Sht.Columns(a + 1).Width = widths(objAttribute.UniqueId)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' Unlike the CSV path, blank values are stored as an empty string, and
                            ' missing values stay empty.
                            If String.IsNullOrWhiteSpace(value) Then value = String.Empty
                            Sht(r + 8, a + 1).Value = value
                        Next
                    Next
                    ' The file is written only here, after every row is filled, so a failure
                    ' earlier leaves no workbook on disk.
                    bk.Save(FilePath, FileFormat.OpenXml)
                End Using
            Catch ex As Exception
                ' Every failure in the Excel path, including the save, surfaces as one
                ' ApplicationException that carries the original message.
                Throw New ApplicationException("Error exporting to Excel file: " & ex.Message)
            End Try
        End If
    End Sub
End Class
