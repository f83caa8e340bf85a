Imports System.Configuration
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Global.pelrito
    'The helpers of Form1
    Public Module modPelrito
        ''' <summary>
        ''' The name of the file read from each site's folder by GetConfigSettingMasterConsole.
        ''' </summary>
        Private Const SITE_SETTINGS_FILE As String = "Settings.txt"

        Public Function getCSVField(iIndex As Integer, sText As String, sDelimiter As String) As String
            Dim sFields() As String = Split(sText, sDelimiter)
            ' An index past the last field gives "" instead of throwing. For example, index 2 of
            ' "a,b" split on "," returns "".
            If iIndex < sFields.Length Then Return sFields(iIndex)
            Return ""
        End Function

        Friend Function ParseJFLLine(sLine As String) As JObject
            ' With DateParseHandling.None, date-like strings stay as strings, so "2017-11-20"
            ' keeps exactly that text and is not turned into a DateTime and reformatted later.
            Return JsonConvert.DeserializeObject(Of JObject)(sLine, New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None})
        End Function

        'A JSON value as the text a cell shows; "" for a missing field
        Friend Function JSONtext(oToken As JToken) As String
            If oToken Is Nothing Then Return ""
            ' Scalars are converted with the invariant culture, so 1.5 always gives "1.5" and true
            ' gives "True". A JSON null has a Nothing value and gives "".
            If TypeOf oToken Is JValue Then Return Convert.ToString(CType(oToken, JValue).Value, Globalization.CultureInfo.InvariantCulture)
            ' Objects and arrays are written as compact JSON, so [1, 2] becomes "[1,2]".
            Return oToken.ToString(Formatting.None)
        End Function

        Public Function ExtractJSONfield(sFieldName As String, sLine As String) As String
            ' The ?( ) operator gives Nothing when the line parses to no object, and JSONtext
            ' turns that into "".
            Return JSONtext(ParseJFLLine(sLine)?(sFieldName))
        End Function

        '...\MasterConsoleData\<site>\TransferQueue\pushed\job.JFL gives <site>
        Public Function ExtractMasterCompanyName(sPath As String) As String
            Dim sFolders() As String = sPath.Split("\"c, "/"c)
            ' The loop stops one element before the end so that a following folder always exists.
            ' A path ending in MasterConsoleData returns "".
            For i As Integer = 0 To sFolders.Length - 2
                If sFolders(i).Equals("MasterConsoleData", StringComparison.OrdinalIgnoreCase) Then Return sFolders(i + 1)
            Next
            Return ""
        End Function

        Public Function GetMyMasterConsoleRootFolder(sSiteName As String) As String
            Dim sMasterConsoleData As String = ConfigurationManager.AppSettings("MasterConsoleData")
            ' An app setting that is absent or empty falls back to the default root.
            If String.IsNullOrEmpty(sMasterConsoleData) Then sMasterConsoleData = "C:\daldarix\MasterConsoleData"
            Return sMasterConsoleData & "\" & sSiteName
        End Function

        'One KEY=VALUE a line in the site's settings file
        Public Function GetConfigSettingMasterConsole(sSiteName As String, sKey As String) As String
            Dim sSettingsFile As String = GetMyMasterConsoleRootFolder(sSiteName) & "\" & SITE_SETTINGS_FILE
            If Not File.Exists(sSettingsFile) Then Return ""
            For Each sLine As String In File.ReadAllLines(sSettingsFile)
                ' The first line that starts with "KEY=" wins, and the rest of that line is the
                ' value, equals signs included. So "XLSFILTER-Pole=-skipme" gives "-skipme" for
                ' the key XLSFILTER-Pole. A missing settings file gives "".
                If sLine.StartsWith(sKey & "=") Then Return sLine.Substring(sKey.Length + 1)
            Next
            Return ""
        End Function

        Public Function GetTempFolder() As String
            ' The trailing separator is trimmed so that callers can append "\name".
            Return Path.GetTempPath().TrimEnd("\"c, "/"c)
        End Function

        Public Function GetFormFilePath(sRelativePath As String) As String
            ' StartupPath has no trailing separator, so sRelativePath must begin with one.
            Return Application.StartupPath & sRelativePath
        End Function

        Public Sub pauseForSecs(iSecs As Integer)
            Dim dEnd As Date = Now.AddSeconds(iSecs)
            Do While Now < dEnd
                ' Messages are pumped during the wait so the UI keeps responding. A count of zero
                ' or less returns at once.
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
        End Sub

        Public Function ReadAllLines(sFile As String) As List(Of String)
            Return New List(Of String)(File.ReadAllLines(sFile))
        End Function

        Public Sub CopyFile(sSource As String, sTarget As String)
            ' An existing target file is overwritten.
            File.Copy(sSource, sTarget, True)
        End Sub

        Public Sub DeleteFile(sFile As String)
            ' A file that does not exist is ignored instead of raising an error.
            If File.Exists(sFile) Then File.Delete(sFile)
        End Sub
    End Module
End Namespace
