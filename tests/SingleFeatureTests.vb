Imports NPOI.HSSF.UserModel

'XLSSHEETS: a report a feature whose _CLASS has a site template
Public Class SingleFeatureTests
    'A site under a new MasterConsoleData folder, with a .xls template for Pole; returns the site's folder
    Private Function MakeSite(ParamArray sSettings() As String) As String
        ' Each call gets a fresh MasterConsoleData folder. The program's config is then pointed at
        ' it, so the program resolves Site1 under it.
        Dim sMasterConsoleData As String = Path.Combine(NewFolder(), "MasterConsoleData")
        Dim sSite As String = Path.Combine(sMasterConsoleData, "Site1")
        Directory.CreateDirectory(Path.Combine(sSite, "Forms", "Templates"))
        Directory.CreateDirectory(Path.Combine(sSite, "TransferQueue", "pushed"))
        Directory.CreateDirectory(Path.Combine(sSite, "TransferQueue", "exports", "day1"))
        ' The template is an .XLS (HSSF) workbook, which tests the older format through
        ' WorkbookFactory.
        WriteTemplate(New HSSFWorkbook, Path.Combine(sSite, "Forms", "Templates", "Pole.XLS"), "Pole {_FOID}")
        ' Each argument becomes one KEY=VALUE line of the site's settings file.
        File.WriteAllLines(Path.Combine(sSite, "Settings.txt"), sSettings)
        SetMasterConsoleData(sMasterConsoleData)
        Return sSite
    End Function

    Private Function RunXLSSheets(sSite As String, ParamArray sLines() As String) As String
        ' The JFL sits under MasterConsoleData\Site1, so the program derives the site "Site1" from
        ' its path.
        Dim sJFL As String = Path.Combine(sSite, "TransferQueue", "pushed", "job.JFL")
        File.WriteAllLines(sJFL, sLines)
        ' The .mrk file beside the JFL is the mark that the second test expects to survive a
        ' successful run and to be removed after a failed one.
        File.WriteAllText(Path.ChangeExtension(sJFL, ".mrk"), "")
        Dim sExports As String = Path.Combine(sSite, "TransferQueue", "exports", "day1")
        ' The command, the JFL and the exports folder are joined by "|".
        RunProgram("XLSSHEETS|" & sJFL & "|" & sExports)
        Return sExports
    End Function

    <Fact>
    Sub EachParentGetsItsReportWithItsChildForms()
        ' With PARENT named as Pole's parent field, D1 (PARENT=P1) becomes a child form of P1
        ' only.
        Dim sExports As String = RunXLSSheets(MakeSite("XLSCHILDFORMPARENTFIELD-Pole=PARENT"),
            "{""_CLASS"":""Pole"",""_FOID"":""P1""}", "{""_CLASS"":""Pole"",""_FOID"":""P2""}",
            "{""_CLASS"":""Defect"",""_FOID"":""D1"",""PARENT"":""P1""}")
        Dim oBook As IWorkbook = ReadWorkbook(Path.Combine(sExports, "P1.xlsx"))
        Assert.Equal("Pole P1", CellText(oBook.GetSheetAt(0), 0, 0))
        ' On the child sheet, _CLASS heads column 0 and D1 sits under _FOID in row 1, column 1.
        Assert.Equal({"_CLASS", "D1"}, {CellText(oBook.GetSheetAt(1), 0, 0), CellText(oBook.GetSheetAt(1), 1, 1)})
        oBook = ReadWorkbook(Path.Combine(sExports, "P2.xlsx"))
        ' P2 has no children, so its workbook has only the filled template sheet.
        Assert.Equal({1, "Pole P2"}, {oBook.NumberOfSheets, CellText(oBook.GetSheetAt(0), 0, 0)})
    End Sub

    <Fact>
    Sub SettingsFilterNameAndCopyTheReportsAndAFailureDropsTheMark()
        ' The assertions check three settings: the Pole whose Note is "skipme" gets no report,
        ' NAME names the file, and a copy is placed in the exports' parent folder.
        Dim sSite As String = MakeSite("XLSFILTER-Pole=-skipme", "XLSFILENAMEFIELD=NAME", "COPYTOPARENT=True")
        File.WriteAllText(Path.Combine(sSite, "Forms", "Templates", "Broken.XLS"), "not a workbook")
        Dim sExports As String = RunXLSSheets(sSite, "{""_CLASS"":""Pole"",""_FOID"":""P1"",""NAME"":""First""}",
            "{""_CLASS"":""Pole"",""_FOID"":""P2"",""Note"":""skipme""}")
        Assert.Equal("Pole P1", CellText(ReadWorkbook(Path.Combine(sExports, "First.xlsx")).GetSheetAt(0), 0, 0))
        Assert.True(File.Exists(Path.Combine(sExports, "..", "First.xlsx")))
        Assert.False(File.Exists(Path.Combine(sExports, "P2.xlsx")))
        Assert.True(File.Exists(Path.Combine(sSite, "TransferQueue", "pushed", "job.mrk")))

        ' A feature whose class template cannot be read makes the run drop the .mrk file.
        RunXLSSheets(sSite, "{""_CLASS"":""Broken"",""_FOID"":""B1""}")
        Assert.False(File.Exists(Path.Combine(sSite, "TransferQueue", "pushed", "job.mrk")))
    End Sub
End Class
