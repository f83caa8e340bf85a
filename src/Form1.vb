Imports System.IO
Imports pelrito
Public Class Form1
    ''' <summary>
    ''' Holds the command line read at load, or the built-in XLSSHEETS default when none was given;
    ''' the timer tick chooses a conversion by its prefix, so it must be set before the timer fires.
    ''' </summary>
    Private _sCommand As String
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' An empty template name makes the output keep the FullDump base name, giving
        ' FullDump.XLSX in the temp folder.
        StartFullDumpConversion("")
        MsgBox("Complete")
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Command() returns the program's command-line arguments as one string; when it is empty a
        ' fixed XLSSHEETS command is used, so the timer has a command to act on.
        _sCommand = Command()
        If _sCommand = "" Then
            _sCommand = "XLSSHEETS|C:\daldarix\MasterConsoleData\Dalrano DaldaRix\TransferQueue\pushed\myfirstjob2.JFL|C:\daldarix\MasterConsoleData\Dalrano DaldaRix\TransferQueue\exports\13Nov17"
            _sCommand = "XLSSHEETS|C:\daldarix\MasterConsoleData\Ralvozo DaldaRix\TransferQueue\pushed\SingleDefect.jfl|C:\daldarix\MasterConsoleData\Ralvozo DaldaRix\TransferQueue\exports\20Nov17"
        End If
        txtCommand.Text = _sCommand

        ' Starting the work from the timer lets the form appear first; the tick handler disables
        ' the timer straight away so the work runs once.
        TimerAutoStart.Enabled = True
    End Sub

    ''' <summary>
    ''' Converts FullDump.JFL in the temp folder into a simple XLSX beside it. With sTemplateName
    ''' "Roads" the output is &lt;temp&gt;\Roads.XLSX; with "" it is &lt;temp&gt;\FullDump.XLSX. The
    ''' same name is also passed on to the converter.
    ''' </summary>
    Private Sub StartFullDumpConversion(sTemplateName As String)
        Dim sFullDumpJFL As String = ""
        lblStatus.Text = "Converting To ESB XLSX:" & sTemplateName
        pauseForSecs(2)
        sFullDumpJFL = GetTempFolder() & "\FullDump.JFL"
        Dim sFinalXLSX As String = Path.ChangeExtension(sFullDumpJFL, ".XLSX")
        If sTemplateName <> "" Then
            sFinalXLSX = Path.GetDirectoryName(sFinalXLSX) & "\" & sTemplateName & ".XLSX"
        End If
        Dim oConverter As New pelrito.clsJFLtoIceXLSX
        oConverter.ConvertJFLtoSimpleXLS(sFullDumpJFL, sFinalXLSX, sTemplateName)
        Beep()
        lblStatus.Text = "ESB Complete"
        pauseForSecs(2)
    End Sub

    ''' <summary>
    ''' Input is either a plain JFL path or "TemplateName|path": "POI|C:\x\a.JFL" gives template
    ''' "POI" and output C:\x\a.XLSX, while a plain path uses "Master Template". With no matching
    ''' template file a simple untemplated XLSX is written instead; the converter's integer result
    ''' is returned.
    ''' </summary>
    Private Function StartMasterTemplateConversion(sJFL As String) As Integer
        Dim sTemplateName As String = "Master Template"
        If sJFL.Contains("|") Then
            sTemplateName = getCSVField(0, sJFL, "|")
            sJFL = getCSVField(1, sJFL, "|")
        End If
        Dim sFinalXLSX As String = Path.ChangeExtension(sJFL, ".XLSX")

        ' ChangeExtension appends .xlsx to a name without a dot, but replaces anything after a
        ' last dot, so a template named "Form.v2" is looked up as Form.xlsx.
        Dim sTemplate As String = Path.ChangeExtension(GetFormFilePath("\templates\" & sTemplateName), ".xlsx")
        ' Only the extension is swapped here; whether the .xls file exists is checked again below
        ' to choose the branch.
        If Not File.Exists(sTemplate) Then sTemplate = Path.ChangeExtension(sTemplate, ".xls")

        Dim oConverter As New pelrito.clsJFLtoIceXLSX
        Dim iReturn As Integer = 0
        If File.Exists(sTemplate) Then
            lblStatus.Text = "Converting To Paged Templated XLSX:" & sTemplateName
            pauseForSecs(1)
            iReturn = oConverter.ConvertJFLtoPagedXLSTemplate(sJFL, sFinalXLSX, sTemplate)
        Else
            lblStatus.Text = "Converting To Default XLSX"
            pauseForSecs(1)
            sFinalXLSX = Path.ChangeExtension(sFinalXLSX, ".XLSX")
            iReturn = oConverter.ConvertJFLtoSimpleXLS(sJFL, sFinalXLSX, "")
        End If
        Beep()
        lblStatus.Text = "Complete"
        pauseForSecs(2)
        Return iReturn
    End Function

    ''' <summary>
    ''' Prefixes are tested before the ".JFL"/".exported" substring test because an XLSSHEETS
    ''' command also contains a JFL path. Each conversion branch closes the form when done.
    ''' </summary>
    Private Sub TimerAutoStart_Tick(sender As Object, e As EventArgs) Handles TimerAutoStart.Tick
        TimerAutoStart.Enabled = False
        Beep()
        If _sCommand.StartsWith("FULLDUMP") Then
            ' "FULLDUMP-Roads" gives template name "Roads"; a bare "FULLDUMP" has no "FULLDUMP-"
            ' to remove, so the name stays "FULLDUMP" and the output is FULLDUMP.XLSX.
            StartFullDumpConversion(_sCommand.Replace("FULLDUMP-", ""))
            Close()
        ElseIf _sCommand.StartsWith("XLSSHEETS") Then
            StartSingleFeatureXLSProductionFromFullURL(_sCommand)
            Close()
        ElseIf _sCommand.Contains(".JFL") Or _sCommand.Contains(".exported") Then
            StartMasterTemplateConversion(_sCommand)
            Close()
        ElseIf _sCommand = "" Then
            ' With no command, a sample is only placed in the textbox and the form stays open for
            ' Button2.
            txtCommand.Text = "POI|C:\Users\demouser\Documents\Daldarix\DesktopData\Exports\Trees~7917-POI.JFL"
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' An empty textbox falls back to CBA.JFL in the temp folder; the converter's return value
        ' is shown before the form closes.
        If txtCommand.Text = "" Then
            txtCommand.Text = GetTempFolder() & "\CBA.JFL"
        End If
        MessageBox.Show(StartMasterTemplateConversion(txtCommand.Text).ToString & " Completed")
        Close()
    End Sub

    ''' <summary>
    ''' Returns False when the template file is missing or the converter returns -1; any other
    ''' return value counts as success.
    ''' </summary>
    Private Function StartSingleFeatureXLSProduction(sJFL As String, sTemplateXLSX As String, sFinalXLS As String) As Boolean
        If Not File.Exists(sTemplateXLSX) Then Return False
        Dim oConverter As New pelrito.clsJFLtoIceXLSX
        lblStatus.Text = "Converting To Single Feature Templated XLSX:" & sTemplateXLSX
        pauseForSecs(1)
        If oConverter.ConvertSingleFeatureJFLtoTemplatedXLS(sJFL, sFinalXLS, sTemplateXLSX) = -1 Then
            Return False
        Else
            lblStatus.Text = "Complete OK:" & sFinalXLS
            pauseForSecs(1)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Builds a per-feature job named &lt;FOID&gt;.JFL in the temp folder: the parent line first,
    ''' then every line of the whole job whose configured parent-FOID property equals this FOID.
    ''' With an empty property name only the parent is written. StreamWriter(path) overwrites an
    ''' existing file of the same name.
    ''' </summary>
    Private Function MakeSingleAssetJob(sParentLine As String, sFoid As String, sChildformParentFOID As String, sLines As List(Of String), sTempFolder As String) As String
        Dim sSingleAssetJFL As String = sTempFolder & "\" & sFoid & ".JFL"

        Dim oWriteFile As New System.IO.StreamWriter(sSingleAssetJFL)

        'Write Parent Asset First
        oWriteFile.WriteLine(sParentLine)

        '+Lookup Any Children Based On Passed Parent FOID Property
        If Not sChildformParentFOID = "" Then
            For Each sLine As String In sLines
                If ExtractJSONfield(sChildformParentFOID, sLine) = sFoid Then
                    oWriteFile.WriteLine(sLine)
                End If
            Next
        End If
        oWriteFile.Close()
        Return sSingleAssetJFL
    End Function

    Private Sub CopyToParentFolder(sFile As String)
        ' Moves the file up one folder level by name: C:\out\batch\X.xlsx is copied to
        ' C:\out\X.xlsx.
        Dim sStartFolder As String = Path.GetDirectoryName(Path.GetDirectoryName(sFile)) & "\" & Path.GetFileName(sFile)
        CopyFile(sFile, sStartFolder)
    End Sub

    ''' <summary>
    ''' "-text" rejects the asset when the text appears anywhere in its single-asset file, "+text"
    ''' requires it, and a filter with neither prefix always passes. The match is a case-sensitive
    ''' substring search over all lines, child lines included.
    ''' </summary>
    Private Function DoesSingleMatchFilter(sTempSingleAssetJFL As String, sFilter As String) As Boolean
        Dim sall As String = File.ReadAllText(sTempSingleAssetJFL)
        If sFilter.StartsWith("-") Then
            sFilter = sFilter.Substring(1)
            If sall.Contains(sFilter) Then
                Return False
            End If
        ElseIf sFilter.StartsWith("+") Then
            sFilter = sFilter.Substring(1)
            If Not sall.Contains(sFilter) Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Expects "XLSSHEETS|&lt;job JFL&gt;|&lt;output folder&gt;". Each job line with both _CLASS
    ''' and _FOID, and a &lt;class&gt;.XLS template in the site's Forms\Templates folder, becomes
    ''' one xlsx built from its own single-asset job. Nothing happens when no site name can be taken
    ''' from the job path.
    ''' </summary>
    Private Sub StartSingleFeatureXLSProductionFromFullURL(sCommand As String)
        Dim sFullURL As String = getCSVField(1, sCommand, "|")
        Dim sFinalXLSFolder As String = getCSVField(2, sCommand, "|")
        Dim sSiteName As String = ExtractMasterCompanyName(sFullURL)
        Dim bCopyToParentFolder As Boolean = False
        If Not sSiteName = "" Then
            Dim sTempFolder As String = GetMyMasterConsoleRootFolder(sSiteName) & "\Temp"
            Directory.CreateDirectory(sTempFolder)
            If GetConfigSettingMasterConsole(sSiteName, "COPYTOPARENT") = "True" Then
                bCopyToParentFolder = True
            End If
            Dim sTemplateMasterFolder As String = GetMyMasterConsoleRootFolder(sSiteName) & "\Forms\Templates"
            Dim sLines As List(Of String) = ReadAllLines(sFullURL)
            For Each sLine As String In sLines
                Dim sClassifier As String = ExtractJSONfield("_CLASS", sLine)
                Dim sFoid As String = ExtractJSONfield("_FOID", sLine)
                ' Lines missing either field, such as lines with no class, are not treated as
                ' parents here, though they can still be written as children.
                If Not (sClassifier = "" Or sFoid = "") Then
                    Dim sSingleFeatureTemplateXLS As String =
                        sTemplateMasterFolder & "\" & sClassifier & ".XLS"
                    If File.Exists(sSingleFeatureTemplateXLS) Then
                        Dim sChildformParentFOIDProp As String = GetConfigSettingMasterConsole(sSiteName, "XLSCHILDFORMPARENTFIELD-" & sClassifier)
                        Dim sFilter As String = GetConfigSettingMasterConsole(sSiteName, "XLSFILTER-" & sClassifier)
                        Dim sCustomNamePropName As String = GetConfigSettingMasterConsole(sSiteName, "XLSFILENAMEFIELD")
                        ' All lines of the job are passed so children can sit anywhere in the
                        ' file; each parent rescans the whole list.
                        Dim sTempSingleAssetJFL As String = MakeSingleAssetJob(sLine, sFoid, sChildformParentFOIDProp, sLines, sTempFolder)
                        If sFilter = "" Or (sFilter <> "" And DoesSingleMatchFilter(sTempSingleAssetJFL, sFilter) = True) Then
                            Dim sXLSFilename As String = sFoid
                            ' The file is named after the configured field when the asset has a
                            ' value for it, else after the FOID; two assets with the same value
                            ' get the same output path.
                            If Not sCustomNamePropName = "" Then
                                If Not ExtractJSONfield(sCustomNamePropName, sLine) = "" Then
                                    sXLSFilename = ExtractJSONfield(sCustomNamePropName, sLine)
                                End If
                            End If
                            Dim sFinalXLS As String = sFinalXLSFolder & "\" & sXLSFilename & ".xlsx"

                            If StartSingleFeatureXLSProduction(sTempSingleAssetJFL, sSingleFeatureTemplateXLS, sFinalXLS) = True Then
                                If bCopyToParentFolder = True Then
                                    CopyToParentFolder(sFinalXLS)
                                End If

                            Else
                                ' A failed conversion deletes the job's .mrk file, which shares
                                ' the job path with a .mrk extension; successes leave it in place.
                                DeleteFile(Path.ChangeExtension(sFullURL, ".mrk"))
                            End If

                        End If
                    End If
                End If
            Next
        End If

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Runs one single-feature conversion with fixed paths and then closes; sJFL is reassigned
        ' before it is used.
        Dim sTemplate As String = "C:\daldarix\MasterConsoleData\BELMETO DaldaRix\Forms\Templates\Signal Inspection.xls"
        Dim sJFL As String = "C:\daldarix\MasterConsoleData\BELMETO DaldaRix\TransferQueue\exports\Job123.JFL"
        Dim sXLS As String = "C:\daldarix\MasterConsoleData\BELMETO DaldaRix\TransferQueue\exports\MMMdd\Signal ABC.xlsx"
        sJFL = "C:\daldarix\MasterConsoleData\BELMETO DaldaRix\TransferQueue\Inbox\Dalrano1.JFL"
        StartSingleFeatureXLSProduction(sJFL, sTemplate, sXLS)
        Close()
    End Sub
End Class
