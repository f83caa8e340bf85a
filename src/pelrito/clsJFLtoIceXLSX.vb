Imports System.IO
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace Global.pelrito
    'Turns JFL files (one JSON feature a line) into .xlsx workbooks
    Public Class clsJFLtoIceXLSX

        'One sheet: a row of all field names, then a row a feature; returns the number of features
        Public Function ConvertJFLtoSimpleXLS(sJFL As String, sXLSX As String, sTemplateName As String) As Integer
            ' The JFL file is read in full before the workbook is built, so a file that is missing
            ' or has a line that is not a JSON object throws here and no output file is written.
            Dim oFeatures As List(Of JObject) = ReadFeatures(sJFL)
            Dim oBook As New XSSFWorkbook
            ' The sheet is named "Features" when sTemplateName is empty; any other value names the
            ' sheet as given.
            WriteFeatureTable(oBook.CreateSheet(If(sTemplateName = "", "Features", sTemplateName)), oFeatures)
            SaveWorkbook(oBook, sXLSX)
            Return oFeatures.Count
        End Function

        'A page a feature, each the template's first sheet filled from it; returns the number of pages
        Public Function ConvertJFLtoPagedXLSTemplate(sJFL As String, sFinalXLSX As String, sTemplate As String) As Integer
            ' The template is read before any feature is read, so an unreadable template fails the
            ' call before the JFL is opened.
            Dim oTemplate As ISheet = ReadTemplateSheet(sTemplate)
            Dim oFeatures As List(Of JObject) = ReadFeatures(sJFL)
            Dim oBook As New XSSFWorkbook
            For i As Integer = 0 To oFeatures.Count - 1
                ' Sheets are numbered from 1, so the third feature (index 2) is filled into "Page
                ' 3". An empty JFL gives a workbook with no sheets.
                FillSheet(oTemplate, oBook.CreateSheet("Page " & (i + 1)), oFeatures(i))
            Next
            SaveWorkbook(oBook, sFinalXLSX)
            Return oFeatures.Count
        End Function

        'The template filled from the first feature, its child forms listed on a second sheet;
        'returns the number of features, -1 where the template or the JFL cannot be read
        Public Function ConvertSingleFeatureJFLtoTemplatedXLS(sJFL As String, sFinalXLS As String, sTemplateXLSX As String) As Integer
            Try
                Dim oTemplate As ISheet = ReadTemplateSheet(sTemplateXLSX)
                Dim oFeatures As List(Of JObject) = ReadFeatures(sJFL)
                Dim oBook As New XSSFWorkbook
                ' The output sheet takes the template sheet's name. An empty JFL makes
                ' oFeatures(0) throw, and the Catch below returns -1 for that case as well.
                FillSheet(oTemplate, oBook.CreateSheet(oTemplate.SheetName), oFeatures(0))
                If oFeatures.Count > 1 Then
                    ' GetRange(1, Count - 1) takes every feature after the first. With three
                    ' features, features 2 and 3 become rows 1 and 2 under a header built only
                    ' from their own fields.
                    WriteFeatureTable(oBook.CreateSheet("Child Forms"), oFeatures.GetRange(1, oFeatures.Count - 1))
                End If
                SaveWorkbook(oBook, sFinalXLS)
                Return oFeatures.Count
            Catch ex As Exception
                Return -1
            End Try
        End Function

        Private Function ReadFeatures(sJFL As String) As List(Of JObject)
            Dim oFeatures As New List(Of JObject)
            For Each sLine As String In File.ReadAllLines(sJFL)
                ' Lines that are empty or hold only whitespace are skipped, so they neither add a
                ' feature nor shift later features to other rows or pages.
                If sLine.Trim <> "" Then oFeatures.Add(ParseJFLLine(sLine))
            Next
            Return oFeatures
        End Function

        Private Function ReadTemplateSheet(sTemplate As String) As ISheet
            Using oStream As FileStream = File.OpenRead(sTemplate)
                ' WorkbookFactory detects the format from the content, so both .xls and .xlsx
                ' templates work. A file that is not a workbook throws here. Only the first sheet
                ' is used.
                Return WorkbookFactory.Create(oStream).GetSheetAt(0)
            End Using
        End Function

        Private Sub SaveWorkbook(oBook As IWorkbook, sXLSX As String)
            ' FileMode.Create replaces any existing file of that name.
            Using oStream As New FileStream(sXLSX, FileMode.Create)
                oBook.Write(oStream)
            End Using
        End Sub

        'Field names in the order first seen, each feature's values below them
        Private Sub WriteFeatureTable(oSheet As ISheet, oFeatures As List(Of JObject))
            Dim sNames As New List(Of String)
            For Each oFeature As JObject In oFeatures
                For Each oField As JProperty In oFeature.Properties
                    ' The header collects fields across all features. For {_FOID,H} followed by
                    ' {Note,_FOID}, the columns come out as _FOID, H, Note.
                    If Not sNames.Contains(oField.Name) Then sNames.Add(oField.Name)
                Next
            Next
            Dim oHeader As IRow = oSheet.CreateRow(0)
            For iCol As Integer = 0 To sNames.Count - 1
                oHeader.CreateCell(iCol).SetCellValue(sNames(iCol))
            Next
            For iRow As Integer = 0 To oFeatures.Count - 1
                Dim oRow As IRow = oSheet.CreateRow(iRow + 1)
                For iCol As Integer = 0 To sNames.Count - 1
                    ' The JObject indexer yields Nothing for a field the feature lacks. No cell is
                    ' then created, so readers find no cell at that position.
                    Dim oValue As JToken = oFeatures(iRow)(sNames(iCol))
                    ' Every value is written as text, so the number 12 becomes the string "12".
                    If oValue IsNot Nothing Then oRow.CreateCell(iCol).SetCellValue(JSONtext(oValue))
                Next
            Next
        End Sub

        'Copies the template sheet, every {FieldName} in its text replaced by the feature's value
        Private Sub FillSheet(oTemplate As ISheet, oSheet As ISheet, oFeature As JObject)
            For Each oRegion In oTemplate.MergedRegions
                ' Merged regions are added before any cells, using the template's own cell
                ' addresses.
                oSheet.AddMergedRegion(oRegion)
            Next
            For Each oTemplateRow As IRow In oTemplate
                ' Each row keeps its template row number, so blank template rows stay as gaps and
                ' cell positions match the template.
                Dim oRow As IRow = oSheet.CreateRow(oTemplateRow.RowNum)
                oRow.Height = oTemplateRow.Height
                For Each oTemplateCell As ICell In oTemplateRow
                    Dim oCell As ICell = oRow.CreateCell(oTemplateCell.ColumnIndex)
                    ' The column width is set again for each cell in the column. The value is
                    ' always copied from the template, so repeating it changes nothing.
                    oSheet.SetColumnWidth(oTemplateCell.ColumnIndex, oTemplate.GetColumnWidth(oTemplateCell.ColumnIndex))
                    Select Case oTemplateCell.CellType
                        Case CellType.String
                            ' A placeholder is any brace pair with no braces inside it. A field
                            ' the feature lacks is replaced by "", so with H=12 the text "{H} m,
                            ' {Missing}." becomes "12 m, .".
                            oCell.SetCellValue(Regex.Replace(oTemplateCell.StringCellValue, "\{([^{}]+)\}", Function(m) JSONtext(oFeature(m.Groups(1).Value))))
                        Case CellType.Numeric
                            oCell.SetCellValue(oTemplateCell.NumericCellValue)
                        Case CellType.Boolean
                            oCell.SetCellValue(oTemplateCell.BooleanCellValue)
                        Case CellType.Formula
                            ' Formulas are copied as text and are not rewritten for the new sheet.
                            oCell.SetCellFormula(oTemplateCell.CellFormula)
                    End Select
                Next
            Next
        End Sub
    End Class
End Namespace
