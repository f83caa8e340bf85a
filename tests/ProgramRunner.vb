Imports System.Xml.Linq

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Runs the built synoTec.exe as the program that starts it does, and reads its workbooks back
Module ProgramRunner
    ReadOnly ProgramFolder As String = AppDomain.CurrentDomain.BaseDirectory

    Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "synoTecTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    'The program's master templates folder
    Function MasterTemplate(sName As String) As String
        Directory.CreateDirectory(Path.Combine(ProgramFolder, "templates"))
        Return Path.Combine(ProgramFolder, "templates", sName & ".xlsx")
    End Function

    Sub SetMasterConsoleData(sFolder As String)
        Dim sConfig As String = Path.Combine(ProgramFolder, "synoTec.exe.config")
        Dim oConfig As XDocument = XDocument.Load(sConfig)
        oConfig.Root.Element("appSettings").Element("add").SetAttributeValue("value", sFolder)
        oConfig.Save(sConfig)
    End Sub

    'Starts synoTec.exe with the command, its temp folder at sTempFolder, and waits until it closes
    Sub RunProgram(sCommand As String, Optional sTempFolder As String = Nothing)
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(ProgramFolder, "synoTec.exe") & """ " & sCommand) With {.UseShellExecute = False}
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        If sTempFolder IsNot Nothing Then oStart.EnvironmentVariables("TMPDIR") = sTempFolder
        Using oProgram As Process = Process.Start(oStart)
            Assert.True(oProgram.WaitForExit(120000), "synoTec did not close")
            Assert.Equal(0, oProgram.ExitCode)
        End Using
    End Sub

    Function ReadWorkbook(sFile As String) As IWorkbook
        Using oStream As FileStream = File.OpenRead(sFile)
            Return WorkbookFactory.Create(oStream)
        End Using
    End Function

    Function CellText(oSheet As ISheet, iRow As Integer, iCol As Integer) As String
        Return oSheet.GetRow(iRow)?.GetCell(iCol)?.StringCellValue
    End Function

    'A template whose first sheet holds the cells given, a row each
    Sub WriteTemplate(oBook As IWorkbook, sFile As String, ParamArray sCells() As String)
        Dim oSheet As ISheet = oBook.CreateSheet("Form")
        For i As Integer = 0 To sCells.Length - 1
            oSheet.CreateRow(i).CreateCell(0).SetCellValue(sCells(i))
        Next
        Using oStream As New FileStream(sFile, FileMode.Create)
            oBook.Write(oStream)
        End Using
    End Sub
End Module
