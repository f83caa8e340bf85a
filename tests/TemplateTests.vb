Imports NPOI.XSSF.UserModel

Public Class TemplateTests
    <Fact>
    Sub NamedMasterTemplateGivesAFilledPageAFeature()
        ' MasterTemplate writes into the program's own templates folder, and the command below
        ' names it PoleForm.
        WriteTemplate(New XSSFWorkbook, MasterTemplate("PoleForm"), "Pole {_FOID}", "{H} m, {Missing}.")
        Dim sJFL As String = Path.Combine(NewFolder(), "job.JFL")
        File.WriteAllLines(sJFL, {"{""_FOID"":""P1"",""H"":12}", "{""_FOID"":""P2""}"})
        ' The output is written beside the JFL with its extension changed to .XLSX.
        RunProgram("PoleForm|" & sJFL)
        Dim oBook As IWorkbook = ReadWorkbook(Path.ChangeExtension(sJFL, ".XLSX"))
        Assert.Equal(2, oBook.NumberOfSheets)
        ' Each feature gets its own sheet, and {Missing} becomes empty text.
        Assert.Equal({"Pole P1", "12 m, ."}, {CellText(oBook.GetSheetAt(0), 0, 0), CellText(oBook.GetSheetAt(0), 1, 0)})
        ' P2 has no H, so "{H}" also becomes empty.
        Assert.Equal({"Pole P2", " m, ."}, {CellText(oBook.GetSheetAt(1), 0, 0), CellText(oBook.GetSheetAt(1), 1, 0)})
    End Sub

    <Fact>
    Sub JFLWithoutSuchMasterTemplateGetsTheDefaultReport()
        Dim sJFL As String = Path.Combine(NewFolder(), "job.JFL")
        File.WriteAllLines(sJFL, {"{""_FOID"":""P1""}"})
        ' With no template of that name, the program writes the plain feature table instead.
        RunProgram("NoSuchTemplate|" & sJFL)
        Dim oSheet As ISheet = ReadWorkbook(Path.ChangeExtension(sJFL, ".XLSX")).GetSheetAt(0)
        Assert.Equal({"_FOID", "P1"}, {CellText(oSheet, 0, 0), CellText(oSheet, 1, 0)})
    End Sub
End Class
