Imports pelrito

Public Class FullDumpTests
    <Fact>
    Sub FullDumpCommandWritesTheNamedWorkbookInTheTempFolder()
        Dim sTemp As String = NewFolder()
        ' The JFL goes in the folder that RunProgram passes as TMPDIR, because that folder becomes
        ' the program's temp folder.
        File.WriteAllText(Path.Combine(sTemp, "FullDump.JFL"), "{""_CLASS"":""Pole"",""_FOID"":""P1""}" & vbLf & "{""_CLASS"":""Pole"",""_FOID"":""P2""}" & vbLf)
        ' The name after the hyphen names both the workbook and its sheet, as the assertions below
        ' check.
        RunProgram("FULLDUMP-Poles", sTemp)
        Dim oSheet As ISheet = ReadWorkbook(Path.Combine(sTemp, "Poles.XLSX")).GetSheet("Poles")
        ' _FOID is in column 1 because _CLASS was seen first.
        Assert.Equal("_FOID", CellText(oSheet, 0, 1))
        Assert.Equal("P2", CellText(oSheet, 2, 1))
    End Sub

    <Fact>
    Sub FieldsLineUpUnderTheirNamesWhateverTheLinesHold()
        Dim sFolder As String = NewFolder()
        Dim sJFL As String = Path.Combine(sFolder, "mixed.JFL")
        ' The empty middle line is skipped, so there are two features and B lands in row 2.
        File.WriteAllLines(sJFL, {"{""_FOID"":""A"",""H"":12}", "", "{""Note"":""2017-11-20"",""_FOID"":""B""}"})
        Assert.Equal(2, New clsJFLtoIceXLSX().ConvertJFLtoSimpleXLS(sJFL, Path.Combine(sFolder, "mixed.xlsx"), ""))
        Dim oSheet As ISheet = ReadWorkbook(Path.Combine(sFolder, "mixed.xlsx")).GetSheetAt(0)
        Assert.Equal({"_FOID", "H", "Note"}, {CellText(oSheet, 0, 0), CellText(oSheet, 0, 1), CellText(oSheet, 0, 2)})
        ' The number 12 comes back as the text "12". A's missing Note has no cell, so it reads as
        ' Nothing.
        Assert.Equal({"A", "12", Nothing}, {CellText(oSheet, 1, 0), CellText(oSheet, 1, 1), CellText(oSheet, 1, 2)})
        Assert.Equal({"B", Nothing, "2017-11-20"}, {CellText(oSheet, 2, 0), CellText(oSheet, 2, 1), CellText(oSheet, 2, 2)})
        ' No row exists past the last feature.
        Assert.Null(oSheet.GetRow(3))
    End Sub
End Class
