Imports Microsoft.VisualBasic

Imports Microsoft.Win32
Imports System.Data
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Diagnostics

Imports System.Net.Mail
Imports System.Text
Imports System.Text.RegularExpressions
Imports Chilkat

Public Class Software2_XXX

    Public Shared Function GenerateNinjaEnterpriseZip(ByRef err As String, ByVal brandName As String, ByVal buffAPR As Byte()) As Boolean

        Dim aprName As String
        Dim zipName As String
        Dim zipContainer As Chilkat.Zip
        Dim zipContainerOrg As Chilkat.Zip
        Dim zipBuff As Byte()


        If buffAPR Is Nothing OrElse buffAPR.Length = 0 Then

            err = "APR template is empty"
            Return False
        End If

        Dim zipPath = System.IO.Path.Combine(INI.AppDataFolder, String.Format("{0}.zip", brandName))
        If Not File.Exists(zipPath) Then

            err = "ZIP template does not exists"
            Return False
        End If

        Try
            Dim s As FileStream = File.Open(zipPath, FileMode.Open)
            s.Close()
        Catch ex As Exception

            err = "Cannot open ZIP file"
            Return False
        End Try

        zipContainerOrg = New Chilkat.Zip
        zipContainerOrg.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        zipContainerOrg.OpenZip(zipPath)

        zipContainer = New Chilkat.Zip

        For fileIndex = 0 To zipContainerOrg.NumEntries - 1

            Dim entry As Chilkat.ZipEntry = zipContainerOrg.GetEntryByIndex(fileIndex)
            zipContainer.AppendData(entry.FileName, entry.Inflate()) 'decompress when reading and compress when writing
        Next

        aprName = String.Format("{0}.apr", brandName)
        zipName = String.Format("{0}.zip", brandName)

        zipContainer.AppendData(aprName, buffAPR)

        zipBuff = zipContainer.WriteToMemory()

        zipContainer.CloseZip()

        HelpersBrileVia.HTTP.ResponseBYTE(zipBuff, zipName, HelpersBrileVia.HTTP.ResponseType.Compression, False)

        err = zipContainer.LastErrorHtml

        Return err = ""
    End Function

    Public Shared Function GenerateNinjaEnterprise(ByRef err As String, ByRef tempFilePath As String, ByRef downloadFileName As String, _
                                                   ByVal buffAPR As Byte(), _
                                                   ByVal softwareFolderPath As String, ByVal softwareTemplatePath As String, ByVal createSchemeFolder As Boolean, _
                                                   ByVal schemeGUID As String, ByVal licenseBrandName As String, _
                                                   ByVal isBrand As Boolean, ByVal brandFileName As String, ByVal archiveName As String, ByVal paramList As String, _
                                                   ByVal brandFiles As DataTable) As Boolean

        If buffAPR Is Nothing OrElse buffAPR.Length <= 0 Then
            err = "APR buffer is empty!"
        Else
            If softwareFolderPath = "" Then
                softwareFolderPath = INI.AppDataFolder
            End If
            Dim originalSetupPath As String

            Software.RemoveOldTempFolder(softwareFolderPath)

            Dim guid = HelpersBrileVia.Common.NewGUID(16)


            Dim scenarioPath = Path.Combine(softwareFolderPath, "Temp", guid) & Path.DirectorySeparatorChar

            Software.CreateTempFolder(err, scenarioPath)

            Dim aprName = String.Format("{0}.apr", brandFileName)
            Dim setupFileName = String.Format("{0}.exe", brandFileName)
            Dim enterpriseAppName = String.Format("{0}.exe", archiveName)

            Dim brandFolderName As String = IIf(isBrand, "melvarex", brandFileName)

            brandFolderName = String.Format("%TMP%\{0}\", brandFolderName)

            If err = "" Then

                Dim alternativeSetup = Params.GetParamValue(paramList, "\CompilerValue\AlternativeSetup", Params.paramsListDelimiter.LineBreak)
                Dim gipSetupPath As String = IIf(isBrand, Params.GetParamValue(paramList, "\CompilerValue\SetupTemplate", Params.paramsListDelimiter.LineBreak), "")

                originalSetupPath = ""

                If alternativeSetup > "" Then
                    originalSetupPath = alternativeSetup
                ElseIf gipSetupPath > "" Then
                    originalSetupPath = gipSetupPath
                ElseIf softwareTemplatePath > "" AndAlso File.Exists(softwareTemplatePath) Then
                    originalSetupPath = softwareTemplatePath
                Else
                    originalSetupPath = String.Format("{0}{1}.exe", INI.AppDataFolder, licenseBrandName)
                End If

                If File.Exists(originalSetupPath) Then

                    HelpersBrileVia.InOut.CopyFile(err, originalSetupPath, scenarioPath & setupFileName)

                Else
                    err = String.Format("File ""{0}"" does not exist!", originalSetupPath)
                End If

                If err = "" Then

                    HelpersBrileVia.InOut.BytesToFile(err, buffAPR, scenarioPath & aprName)

                    If err = "" Then

                        Dim zipContainer As Chilkat.Zip

                        zipContainer = New Chilkat.Zip

                        zipContainer.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
                        zipContainer.AppendOneFileOrDir(scenarioPath & aprName, False)
                        zipContainer.AppendOneFileOrDir(scenarioPath & setupFileName, False)

                        Dim fullFileName = ""

                        Dim ico As Byte() = Nothing

                        For Each brandFile As DataRow In brandFiles.Rows

                            Dim fileName As String = brandFile("FileName")
                            Dim fileBuff As Byte() = brandFile("FileBytes")

                            If Not fileBuff Is Nothing AndAlso fileBuff.Length > 0 Then

                                If fileName > "" AndAlso fileName.ToLower.EndsWith(".ico") Then

                                    fullFileName = scenarioPath & fileName

                                    ico = fileBuff

                                    Dim errCopy = ""
                                    HelpersBrileVia.InOut.BytesToFile(errCopy, ico, fullFileName)

                                    If errCopy > "" Then
                                        fullFileName = ""
                                        ico = Nothing
                                    End If
                                End If

                                fileName = String.Format("..\melvarex\{0}", fileName)

                                zipContainer.AppendData(fileName, fileBuff)
                            End If
                        Next

                        If ico Is Nothing OrElse ico.Length = 0 Then

                            fullFileName = Path.Combine(Path.Combine(Web.HttpContext.Current.Request.PhysicalApplicationPath, "App_Data\"), "NinjaEnt.ico")

                            Dim errNoParam As String = ""
                            ico = HelpersBrileVia.InOut.FileToByteArray(errNoParam, fullFileName)

                            Dim zipFileName = String.Format("..\melvarex\{0}", "NinjaEnt.ico")

                            If ico IsNot Nothing AndAlso ico.Length > 0 Then
                                zipContainer.AppendData(zipFileName, ico)
                            End If
                        End If

                        zipContainer.AutoTemp = False
                        zipContainer.ExeSilentProgress = True
                        zipContainer.ExeNoInterface = True
                        zipContainer.ExeFinishNotifier = False
                        zipContainer.ExeWaitForSetup = False
                        zipContainer.TempDir = softwareFolderPath
                        zipContainer.AutoRun = setupFileName
                        zipContainer.ExeUnzipDir = brandFolderName
                        zipContainer.ExeIconFile = fullFileName
                        zipContainer.Comment = "876545612312"
                        Dim brandParams() As String = Nothing
                        Dim params1 As New StringBuilder

                        If isBrand Then
                            brandParams = New String() {"\CompilerValue\Brand", "\CompilerValue\BrandFileName", "\CompilerValue\BrandDesktop", "\CompilerValue\BrandMutex", _
                                                        "\CompilerValue\AppIDBrand", "\CompilerValue\CTIChecked", "\CompilerValue\ShowLicForm", "\CompilerValue\ShowCustomForm1", _
                                                        "\CompilerValue\ShowBuildForm", "\CompilerValue\CheckLic", "\CompilerValue\OTL", "\CompilerValue\TAPI"}
                        Else
                            brandParams = New String() {"\CompilerValue\OTL", "\CompilerValue\TAPI", "\CompilerValue\CTIChecked", "\CompilerValue\ShowLicForm", "\CompilerValue\ShowBuildForm", _
                                                        "\CompilerValue\ShowCustomForm1", "\CompilerValue\Brand", "\CompilerValue\BrandFileName", "\CompilerValue\BrandDesktop"}
                        End If

                        For Each brandE As String In brandParams
                            Dim brandValue = Params.GetParamValue(paramList, brandE, Params.paramsListDelimiter.LineBreak)

                            If brandValue > "" Then

                                Dim brandEN As String = brandE

                                If brandE > "" AndAlso brandEN.IndexOf("\") > -1 Then
                                    brandEN = brandE.Substring(brandE.LastIndexOf("\") + 1)
                                End If

                                params1.AppendFormat(" /{0}=""{1}""", brandEN, brandValue)
                            End If

                        Next

                        Dim brandFN = Params.GetParamValue(paramList, "\CompilerValue\BrandFileName", Params.paramsListDelimiter.LineBreak)

                        If Not isBrand And brandFN > "" Then

                            Dim appIDBrand = "\CompilerValue\AppIDBrand"
                            Dim brandMutex = "\CompilerValue\BrandMutex"

                            If appIDBrand > "" AndAlso appIDBrand.IndexOf("\") > -1 Then
                                appIDBrand = appIDBrand.Substring(appIDBrand.LastIndexOf("\") + 1)
                            End If
                            If brandMutex > "" AndAlso brandMutex.IndexOf("\") > -1 Then
                                brandMutex = brandMutex.Substring(brandMutex.LastIndexOf("\") + 1)
                            End If

                            Dim Part1 = schemeGUID.Substring(0, 8)
                            Dim Part2 = schemeGUID.Substring(8, 4)
                            Dim Part3 = schemeGUID.Substring(12, 4)
                            Dim Part4 = schemeGUID.Substring(16, 4)
                            Dim Part5 = schemeGUID.Substring(20, 12)

                            Dim AplicationIDString As String() = {Part1, Part2, Part3, Part4, Part5}

                            Dim AplicationID = String.Format("{{{0}-{1}-{2}-{3}-{4}}}", AplicationIDString)

                            params1.AppendFormat(" /{0}=""{1}""", appIDBrand, AplicationID)

                            params1.AppendFormat(" /{0}=""{1}""", brandMutex, schemeGUID)
                        End If

                        If params1.Length > 0 Then
                            zipContainer.AutoRunParams = params1.ToString
                        End If


                        If createSchemeFolder Then
                            Dim schemeFolder As DirectoryInfo

                            Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(originalSetupPath)

                            If Not fvi Is Nothing Then

                                Dim productVersion = Replace(fvi.ProductVersion, " ", "")
                                Dim fileVersion = Replace(fvi.FileVersion, " ", "")

                                enterpriseAppName = String.Format("{0}___{1}___{2}.exe", productVersion, fileVersion, archiveName)
                            End If


                            schemeFolder = New DirectoryInfo(String.Format("{0}{1}", softwareFolderPath, schemeGUID))

                            If Not schemeFolder.Exists Then

                                Try

                                    schemeFolder.Create()

                                Catch ex As Exception

                                    err = "Cannot create sub folder in application folder!"
                                End Try
                            End If

                            If err = "" Then

                                Dim setupFN = Path.Combine(schemeFolder.FullName, enterpriseAppName)

                                Dim setupFI As New System.IO.FileInfo(setupFN)

                                If setupFI.Exists Then

                                    Dim enterpriseChangeDate As DateTime = setupFI.LastWriteTime
                                    Dim newFN As String

                                    newFN = setupFN.Substring(0, setupFN.LastIndexOf("."))
                                    newFN = String.Format("{0}_{1}{2}", newFN, Format(enterpriseChangeDate, "yyyyMMddHHmmss"), setupFI.Extension)

                                    setupFI.MoveTo(newFN)
                                End If

                                zipContainer.WriteExe(setupFN)
                            End If
                        Else

                            downloadFileName = enterpriseAppName

                            Dim tempFolder = Path.Combine(softwareFolderPath, "Temp", HelpersBrileVia.Common.NewGUID(16))
                            Dim tempDirInfo As New DirectoryInfo(tempFolder)

                            Try
                                tempDirInfo.Create()
                            Catch ex As Exception
                                err = "Cannot create temp folder!"
                            End Try

                            tempFilePath = Path.Combine(tempFolder, downloadFileName)

                            zipContainer.WriteExe(tempFilePath)
                        End If
                    End If
                End If
            End If
        End If

        Return err = ""
    End Function
End Class

Public Class Contacts

    Public Shared PredefGroups() As String = _
                                        {"{00000000-0000-0000-0001-000000000001}", _
                                         "{00000000-0000-0000-0001-000000000002}", _
                                         "{00000000-0000-0000-0001-000000000003}", _
                                         "{00000000-0000-0000-0001-000000000004}", _
                                         "{00000000-0000-0000-0001-000000000005}", _
                                         "{00000000-0000-0000-0001-000000000006}"}

    Public Class Export
        Public Shared Function XML(ByVal contacts As DataSet, ByVal dmGroups As String, ByVal dmContacts As String) As Byte()
            Dim ms As New MemoryStream
            Dim xmlsettings As New XmlWriterSettings()
            xmlsettings.Indent = True
            xmlsettings.Encoding = System.Text.Encoding.UTF8
            Dim Writer As XmlWriter = XmlWriter.Create(ms, xmlsettings)

            Dim drContacts() As DataRow
            Dim f As String

            With Writer
                .WriteStartDocument()

                .WriteStartElement("Contacts")

                For Each DRGroup As DataRow In contacts.Tables(dmGroups).Select("", "ExternGUID ASC")

                    f = String.Format("GroupGUID='{0}'", DRGroup("GUID"))

                    drContacts = contacts.Tables(dmContacts).Select(f, "Lastname ASC")

                    .WriteStartElement("Group")

                    .WriteAttributeString("ID", DRGroup("ExternGUID"))
                    .WriteAttributeString("Persistent", DRGroup("Persistent"))
                    .WriteAttributeString("ReadOnly", DRGroup("ReadOnly"))

                    .WriteAttributeString("Expanded", IIf(drContacts.Length = 0, 0, 1))

                    .WriteAttributeString("Designation", IIf(Array.IndexOf(PredefGroups, DRGroup("ExternGUID")) < 0, DRGroup("Designation"), ""))

                    For Each DRContact As DataRow In drContacts
                        .WriteStartElement("ContactItem")

                        .WriteAttributeString("ID", DRContact("ExternGUID"))
                        .WriteAttributeString("Persistent", DRContact("Persistent"))
                        .WriteAttributeString("ReadOnly", DRContact("ReadOnly"))

                        .WriteAttributeString("FirstName", DRContact("FirstName"))
                        .WriteAttributeString("LastName", DRContact("LastName"))
                        .WriteAttributeString("Company", DRContact("Company"))
                        .WriteAttributeString("Position", DRContact("Position"))
                        .WriteAttributeString("Email", DRContact("Email"))
                        .WriteAttributeString("WebSite", DRContact("WebSite"))
                        .WriteAttributeString("Street", DRContact("Street"))
                        .WriteAttributeString("Zip", DRContact("Zip"))
                        .WriteAttributeString("City", DRContact("City"))
                        .WriteAttributeString("Country", DRContact("Country"))
                        .WriteAttributeString("SDI", DRContact("SDI"))
                        .WriteAttributeString("Phone1", DRContact("Phone1"))
                        .WriteAttributeString("Phone2", DRContact("Phone2"))
                        .WriteAttributeString("Phone3", DRContact("Phone3"))
                        .WriteAttributeString("Phone4", DRContact("Phone4"))

                        .WriteAttributeString("Remark", Replace(DRContact("Remark"), Environment.NewLine, "\n"))

                        .WriteStartElement("BuddyInfo")
                        .WriteAttributeString("Entity", DRContact("Entity"))
                        .WriteAttributeString("AccountSlot", IIf(DRContact("AccountSlot") < 0, -99, DRContact("AccountSlot")))
                        .WriteAttributeString("IsPresenceRelevant", DRContact("IsPresenceRelevant"))
                        .WriteEndElement()

                        .WriteEndElement()

                    Next

                    .WriteEndElement()

                Next

                .WriteEndElement()

                .WriteEndDocument()

                .Close()
            End With

            Return ms.ToArray
        End Function

    End Class



End Class

Public Class Log

    Public Shared Sub WriteRequestLog(ByVal functionName As String, ByVal respBytes As Byte())
        Try
            Dim logFilePath As String

            logFilePath = Path.Combine(INI.AppDataFolder, "NinjaAutoprovEditor.log")

            DeleteFileIfTooBig(logFilePath)

            Dim respLength As Integer = 0

            If Not respBytes Is Nothing Then
                respLength = respBytes.Length
            End If

            HelpersBrileVia.Log.WriteLine(logFilePath, String.Format("{0}()", functionName), String.Format("Response length: {0} bytes", respLength))
        Catch

        End Try
    End Sub

    Public Shared Sub WritePollLog(ByVal pollError As String, ByVal URI As String, ByVal respPoll As String)
        Try
            Dim logFilePath As String

            logFilePath = Path.Combine(INI.AppDataFolder, "NinjaAutoprovPolls.log")

            DeleteFileIfTooBig(logFilePath)

            Dim respLength As Integer = 0

            Dim respLogText As String = String.Format("{1}{0}{2}", Environment.NewLine, URI, Replace(respPoll, Environment.NewLine, ""))

            HelpersBrileVia.Log.WriteLine(logFilePath, pollError, respLogText)
        Catch

        End Try
    End Sub

    Public Shared Sub WriteLog(ByVal ex As Exception)
        Try
            Dim logFilePath As String

            logFilePath = Path.Combine(INI.AppDataFolder, "NinjaAutoprovEditor.log")

            DeleteFileIfTooBig(logFilePath)

            Dim s As String

            s = String.Format("{0}{1}{2}", Web.HttpContext.Current.Request.Path, Environment.NewLine, ex.ToString)

            HelpersBrileVia.Log.WriteLine(logFilePath, "Error on function", s)
        Catch

        End Try
    End Sub

    Public Shared Sub WriteLog(ByVal functionName As String, ByVal err As String)
        Try
            Dim logFilePath As String

            logFilePath = Path.Combine(INI.AppDataFolder, "NinjaAutoprovEditor.log")

            DeleteFileIfTooBig(logFilePath)

            HelpersBrileVia.Log.WriteLine(logFilePath, String.Format("Error in {0}()", functionName), err)
        Catch

        End Try
    End Sub

    Private Shared Sub DeleteFileIfTooBig(ByVal logFilePath As String)
        Try

            Dim logFile As New FileInfo(logFilePath)
            Dim maxFileSizeBytes As Double = 1024 * 1024 * 1

            If logFile.Exists AndAlso logFile.Length > maxFileSizeBytes Then
                logFile.MoveTo(String.Format("{0}_{1}", Format(Now, "yyyyMMdd_HHmmss"), logFile.Name))
                logFile.Delete()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
