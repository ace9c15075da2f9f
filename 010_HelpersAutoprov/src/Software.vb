Imports System.Web
Imports HelpersBrileVia

''' <summary>
''' Groups Shared helpers that build an APR settings buffer and package it, with a setup executable
''' and brand files, into self-extracting executables or ZIP archives. No instance state is kept, so
''' every method works from its arguments, the INI folders and, in some methods, the current
''' HttpContext.
''' </summary>
Public Class Software

#Region " TEMP GUID FOLDER "

    ''' <summary>
    ''' Ensures the folder exists. err is written only when creation throws, so callers must pass
    ''' err as "" and test it afterwards. An existing folder leaves err untouched.
    ''' </summary>
    Public Shared Sub CreateTempFolder(ByRef err As String, ByVal tempFolderPath As String)
        Dim dir As New IO.DirectoryInfo(tempFolderPath)
        If (Not dir.Exists) Then
            Try
                dir.Create()
            Catch ex As Exception
                err = "Cannot create TEMP folder!"
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Cleans the "Temp" subfolder under the software folder, or under INI.AppDataFolder when the
    ''' path is empty. In each job subfolder, files last written over 60 minutes ago are deleted.
    ''' The subfolder itself is removed only when it was created over 60 minutes ago and all of its
    ''' files were old.
    ''' </summary>
    Public Shared Sub RemoveOldTempFolder(ByVal softwareFolderPath As String)
        If (softwareFolderPath = "") Then softwareFolderPath = INI.AppDataFolder
        Dim strTempDirPath As String = IO.Path.Combine(softwareFolderPath, "Temp")
        Dim dirTemp As New IO.DirectoryInfo(strTempDirPath)
        If (dirTemp.Exists) Then
            For Each dir As IO.DirectoryInfo In dirTemp.GetDirectories()
                ' Starting from the folder's own age means a freshly created folder with no files
                ' is kept. The And below then also requires every file to be old.
                Dim allFilesOlderThan1hour As Boolean = (dir.CreationTime < Now.AddMinutes(-60))
                For Each file As IO.FileInfo In dir.GetFiles()
                    ' Each file is tested against Now at the moment of the check, so the flag and
                    ' the delete on the next line agree for that file.
                    allFilesOlderThan1hour = allFilesOlderThan1hour And (file.LastWriteTime < Now.AddMinutes(-60))
                    If (file.LastWriteTime < Now.AddMinutes(-60)) Then file.Delete()
                Next
                ' DirectoryInfo.Delete without the recursive flag needs an empty folder. When the
                ' flag holds, the loop above has deleted every file it listed.
                If (allFilesOlderThan1hour) Then dir.Delete()
            Next
        End If
    End Sub

#End Region

#Region " GENERATE NINJA ENTERPRISE "

    ''' <summary>
    ''' Builds a self-extracting EXE in memory from the APR buffer, a setup executable and the
    ''' scheme files. It returns Nothing when the buffer is empty or any step fails. The error text
    ''' stays local, so callers cannot tell why it failed.
    ''' </summary>
    Public Shared Function ___OBSOLETE___GenerateNinjaEnterprise(ByVal buffAPR As Byte(), _
                                                                 ByVal softwareFolderPath As String, _
                                                                 ByVal softwareTemplatePath As String, _
                                                                 ByVal schemeGUID As String, _
                                                                 ByVal schemeFiles As DataTable, _
                                                                 ByVal licenseBrandName As String, _
                                                                 ByVal isBrand As Boolean, _
                                                                 ByVal brandName As String, _
                                                                 ByVal archiveName As String, _
                                                                 ByVal setupTemplate As String, _
                                                                 ByVal altSetupPath As String) As Byte()
        Dim exeBuff As Byte() = Nothing
        Dim err As String = ""
        If (buffAPR IsNot Nothing AndAlso buffAPR.Length > 0) Then
            If (softwareFolderPath = "") Then softwareFolderPath = INI.AppDataFolder
            ' Stale job folders are purged before a new GUID-named job folder is made, so the Temp
            ' folder does not grow with each build.
            RemoveOldTempFolder(softwareFolderPath)
            Dim strTempDirSubfolder As String = HelpersBrileVia.Common.NewGUID(16)
            ' The trailing separator matters because later paths are built by plain concatenation,
            ' e.g. strTempDirPath & "Brand.exe".
            Dim strTempDirPath As String = IO.Path.Combine(softwareFolderPath, "Temp", strTempDirSubfolder) & IO.Path.DirectorySeparatorChar
            CreateTempFolder(err, strTempDirPath)
            Dim aprName As String = String.Format("{0}.apr", brandName)
            Dim exeName As String = String.Format("{0}.exe", brandName)
            ' %TMP% is left unexpanded in the string so the extractor can resolve it on the target
            ' machine. Brand builds always extract into a folder named melvarex instead of the
            ' brand name.
            Dim unzipDir As String = String.Format("%TMP%\{0}\", brandName)
            If (isBrand) Then unzipDir = String.Format("%TMP%\{0}\", "melvarex")
            If (err = "") Then
                ' The setup executable is chosen in this order: an explicit alternative path, then
                ' the setup template (brand builds only), then the software template if it exists
                ' on disk, then INI.AppDataFolder plus licenseBrandName plus ".exe". Only the
                ' chosen path's existence is checked below.
                Dim setupPath As String = ""
                If (altSetupPath > "") Then
                    setupPath = altSetupPath
                ElseIf (isBrand And setupTemplate > "") Then
                    setupPath = setupTemplate
                ElseIf (softwareTemplatePath > "" AndAlso IO.File.Exists(softwareTemplatePath)) Then
                    setupPath = softwareTemplatePath
                Else
                    ' INI.AppDataFolder is concatenated without a separator, so it must already
                    ' end with one for this path to resolve.
                    setupPath = String.Format("{0}{1}.exe", INI.AppDataFolder, licenseBrandName)
                End If
                If (IO.File.Exists(setupPath)) Then
                    ' The setup is copied under the brand name, which is the name AutoRun launches
                    ' after extraction.
                    InOut.CopyFile(err, setupPath, strTempDirPath & exeName)
                Else
                    err = String.Format("File ""{0}"" does not exist!", setupPath)
                End If
                If (err = "") Then
                    InOut.BytesToFile(err, buffAPR, strTempDirPath & aprName)
                    If (err = "") Then
                        Dim zip As New Chilkat.Zip()
                        zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
                        ' The APR and the setup are added as single files without their directory
                        ' path, so both sit at the archive root.
                        zip.AppendOneFileOrDir(strTempDirPath & aprName, False)
                        zip.AppendOneFileOrDir(strTempDirPath & exeName, False)
                        Dim fileName, fileNameFull, iconPath As String
                        iconPath = ""
                        For Each schemeFile As DataRow In schemeFiles.Rows
                            fileName = schemeFile("FileName")
                            Dim fileBytes As Byte() = schemeFile("FileBytes")
                            ' The last .ico row becomes the extractor icon. If writing it to disk
                            ' fails, iconPath is cleared so no icon is set, but its bytes are
                            ' still added to the archive.
                            If (fileName.ToLower.EndsWith(".ico")) Then
                                iconPath = strTempDirPath & fileName
                                Dim errInOut As String = ""
                                InOut.BytesToFile(errInOut, fileBytes, iconPath)
                                If (errInOut > "") Then iconPath = ""
                            End If
                            ' Brand files go under "..\melvarex\". With an unzip dir of
                            ' %TMP%\melvarex\ (brand builds) that resolves back to the same
                            ' folder. With %TMP%\X\ it resolves to the sibling %TMP%\melvarex\.
                            fileNameFull = String.Format("{0}{1}", "..\melvarex\", fileName)
                            zip.AppendData(fileNameFull, fileBytes)
                        Next
                        ' AutoTemp off plus an explicit ExeUnzipDir fixes where the files land.
                        ' ExeNoInterface hides the extractor UI, and AutoRun starts the copied
                        ' setup.
                        zip.AutoTemp = False
                        zip.ExeWaitForSetup = False
                        zip.ExeNoInterface = True
                        zip.ExeFinishNotifier = False
                        zip.TempDir = softwareFolderPath
                        zip.AutoRun = exeName
                        zip.ExeUnzipDir = unzipDir
                        zip.ExeIconFile = iconPath
                        zip.WriteExeToMemory()
                        ' The returned bytes are the whole self-extracting executable; nothing is
                        ' written to disk here.
                        exeBuff = zip.WriteExeToMemory()
                    End If
                End If
            End If
        Else
            err = "APR buffer is empty!"
        End If
        Return exeBuff
    End Function

    ''' <summary>
    ''' Builds brandName.zip from a template ZIP plus the APR buffer and streams it to the HTTP
    ''' response. It returns True only if err is still "" afterwards, so err must be "" on entry.
    ''' </summary>
    Public Shared Function GenerateNinjaEnterpriseZip(ByRef err As String, _
                                                      ByVal brandName As String, _
                                                      ByVal buffAPR As Byte()) As Boolean
        If (buffAPR Is Nothing OrElse buffAPR.Length = 0) Then
            err = "APR template is empty"
            Return False
        End If

        ' The template is looked up as brandName plus ".zip" in INI.AppDataFolder.
        Dim templateZipPath As String = IO.Path.Combine(INI.AppDataFolder, String.Format("{0}.zip", brandName))
        If (Not IO.File.Exists(templateZipPath)) Then
            err = "ZIP template does not exists"
            Return False
        End If

        Try
            ' Opening with FileMode.Open (default read-write access) and closing at once is a
            ' probe. A locked, read-only or unreadable template fails here with a clear message
            ' rather than inside the ZIP library.
            Dim fs As IO.FileStream = IO.File.Open(templateZipPath, IO.FileMode.Open)
            fs.Close()
        Catch ex As Exception
            err = "Cannot open ZIP file"
            Return False
        End Try

        Dim ZIPtemplate As New Chilkat.Zip()
        ZIPtemplate.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        ZIPtemplate.OpenZip(templateZipPath)

        ' A new archive is filled with inflated copies of every template entry. The template file
        ' on disk is never changed, and the APR can be added in memory.
        Dim ZIP As New Chilkat.Zip()
        For I As Integer = 0 To ZIPtemplate.NumEntries - 1
            Dim zipEntry As Chilkat.ZipEntry = ZIPtemplate.GetEntryByIndex(I)
            ZIP.AppendData(zipEntry.FileName, zipEntry.Inflate())
        Next
        ZIPtemplate.CloseZip()
        ' The template is closed before the APR is added, since the new archive no longer depends
        ' on it.
        ZIPtemplate.Dispose()

        Dim aprName As String = String.Format("{0}.apr", brandName)
        Dim zipName As String = String.Format("{0}.zip", brandName)
        ' The APR sits at the archive root as brandName.apr, e.g. brandName "Demo" gives Demo.apr
        ' inside Demo.zip.
        ZIP.AppendData(aprName, buffAPR)

        Dim archiveBuff As Byte() = ZIP.WriteToMemory
        ZIP.CloseZip()

        ' The response is sent before the buffer is checked, so an empty archive still reaches
        ' HTTP.ResponseBYTE. err only records the library's error afterwards.
        HTTP.ResponseBYTE(archiveBuff, zipName, HTTP.ResponseType.ZIP, False)
        If (archiveBuff Is Nothing OrElse archiveBuff.Length = 0) Then err = ZIP.LastErrorHtml

        Return (err = "")
    End Function

    ''' <summary>
    ''' Builds the full self-extracting installer. It copies the chosen setup and the APR into a
    ''' GUID job folder, adds brand files and an icon, and turns compilerParams into setup switches.
    ''' It then either returns the EXE bytes in buffSoftware or writes the EXE under
    ''' softwareFolderPath plus schemeGUID. Returns True when err stays "", so err must be "" on
    ''' entry.
    ''' </summary>
    Public Shared Function GenerateNinjaEnterprise_FULL(ByRef err As String, _
                                                        ByRef tempFilePath As String, _
                                                        ByRef downloadFileName As String, _
                                                        ByVal buffAPR As Byte(), _
                                                        ByVal softwareFolderPath As String, _
                                                        ByVal softwareTemplatePath As String, _
                                                        ByVal schemeGUID As String, _
                                                        ByVal licenseBrandName As String, _
                                                        ByVal isBrand As Boolean, _
                                                        ByVal brandFileName As String, _
                                                        ByVal archiveName As String, _
                                                        ByVal compilerParams As String, _
                                                        ByVal brandFiles As DataTable, _
                                                        ByVal fillSoftwareBuffer As Boolean, _
                                                        ByRef buffSoftware As Byte()) As Boolean

        Dim unzipDirFolderName As String
        Dim unzipDirTemp As String

        Dim aprName As String
        Dim setupFileName As String

        ' An empty or missing APR buffer is the only up-front check; every later step runs only
        ' while err is still "".
        If (buffAPR IsNot Nothing AndAlso buffAPR.Length > 0) Then
            If (softwareFolderPath = "") Then softwareFolderPath = INI.AppDataFolder
            RemoveOldTempFolder(softwareFolderPath)
            Dim strTempDirSubfolder As String = HelpersBrileVia.Common.NewGUID(16)
            Dim strTempDirPath As String = IO.Path.Combine(softwareFolderPath, "Temp", strTempDirSubfolder) & IO.Path.DirectorySeparatorChar
            CreateTempFolder(err, strTempDirPath)
            aprName = String.Format("{0}.apr", brandFileName)
            setupFileName = String.Format("{0}.exe", brandFileName)
            ' The default output name is archiveName plus ".exe"; the disk branch below may prefix
            ' it with version numbers.
            Dim zipFileName As String = String.Format("{0}.exe", archiveName)
            ' Brand builds extract into %TMP%\melvarex\, other builds into %TMP%\<brandFileName>\.
            ' Brand files are still placed relative to that folder as ..\melvarex\.
            unzipDirFolderName = IIf(isBrand, "melvarex", brandFileName)
            unzipDirTemp = String.Format("%TMP%\{0}\", unzipDirFolderName)
            If (err = "") Then

                ' Values are read from compilerParams as line-break separated entries. The setup
                ' template is looked up only for brand builds; otherwise it stays "" and is
                ' skipped in the chain below.
                Dim altSetupPath As String = Params.GetParamValue(compilerParams, "\CompilerValue\AlternativeSetup", Params.paramsListDelimiter.LineBreak)
                Dim setupTemplate As String = IIf(isBrand, Params.GetParamValue(compilerParams, "\CompilerValue\SetupTemplate", Params.paramsListDelimiter.LineBreak), "")
                ' The order is alternative setup, setup template, existing software template, then
                ' INI.AppDataFolder & licenseBrandName & ".exe". Only the chosen path's existence
                ' decides success.
                Dim setupPath As String = ""
                If (altSetupPath > "") Then
                    setupPath = altSetupPath
                ElseIf (setupTemplate > "") Then
                    setupPath = setupTemplate
                ElseIf (softwareTemplatePath > "" AndAlso IO.File.Exists(softwareTemplatePath)) Then
                    setupPath = softwareTemplatePath
                Else
                    setupPath = String.Format("{0}{1}.exe", INI.AppDataFolder, licenseBrandName)
                End If
                If (IO.File.Exists(setupPath)) Then
                    ' The setup is copied as brandFileName.exe, the name later given to AutoRun.
                    InOut.CopyFile(err, setupPath, strTempDirPath & setupFileName)
                Else
                    err = String.Format("File ""{0}"" does not exist!", setupPath)
                End If

                If (err = "") Then
                    InOut.BytesToFile(err, buffAPR, strTempDirPath & aprName)

                    If (err = "") Then
                        Dim zip As New Chilkat.Zip()
                        zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
                        zip.AppendOneFileOrDir(strTempDirPath & aprName, False)
                        zip.AppendOneFileOrDir(strTempDirPath & setupFileName, False)
                        Dim fileNameFull As String
                        Dim iconPath As String = ""
                        Dim iconBuff As Byte() = Nothing
                        ' brandFiles needs FileName and FileBytes columns, and rows with no bytes
                        ' are skipped entirely. An .ico row also becomes the extractor icon, with
                        ' the last one written successfully winning.
                        For Each schemeFile As DataRow In brandFiles.Rows
                            Dim fileName As String = schemeFile("FileName")
                            Dim fileBytes As Byte() = schemeFile("FileBytes")
                            If (fileBytes IsNot Nothing AndAlso fileBytes.Length > 0) Then
                                If (fileName > "" AndAlso fileName.ToLower.EndsWith(".ico")) Then
                                    iconPath = strTempDirPath & fileName
                                    iconBuff = fileBytes
                                    Dim errInOut As String = ""
                                    InOut.BytesToFile(errInOut, iconBuff, iconPath)
                                    ' A failed icon write clears both the path and the buffer, so
                                    ' the default icon below is used instead.
                                    If (errInOut > "") Then
                                        iconPath = ""
                                        iconBuff = Nothing
                                    End If
                                End If
                                fileNameFull = String.Format("{0}{1}", "..\melvarex\", fileName)
                                zip.AppendData(fileNameFull, fileBytes)
                            End If
                        Next

                        ' When no brand icon was written, the default NinjaEnt.ico is read from
                        ' the web app's App_Data folder and added under ..\melvarex\. iconPath
                        ' points at it even if the read failed. This path needs
                        ' HttpContext.Current, so it requires a live web request.
                        If (iconBuff Is Nothing OrElse iconBuff.Length = 0) Then
                            iconPath = IO.Path.Combine(IO.Path.Combine(HttpContext.Current.Request.PhysicalApplicationPath, "App_Data\"), "NinjaEnt.ico")
                            Dim errInOut As String = ""
                            iconBuff = InOut.FileToByteArray(errInOut, iconPath)
                            fileNameFull = String.Format("{0}{1}", "..\melvarex\", "NinjaEnt.ico")
                            If (iconBuff IsNot Nothing AndAlso iconBuff.Length > 0) Then
                                zip.AppendData(fileNameFull, iconBuff)
                            End If
                        End If

                        ' ExeSilentProgress and ExeNoInterface keep the extractor quiet, and
                        ' ExeWaitForSetup off lets it exit without waiting for the setup. AutoRun
                        ' names the copied setup.
                        With zip
                            .AutoTemp = False
                            .ExeSilentProgress = True
                            .ExeNoInterface = True
                            .ExeFinishNotifier = False
                            .ExeWaitForSetup = False
                            .TempDir = softwareFolderPath
                            .AutoRun = setupFileName
                            .ExeUnzipDir = unzipDirTemp
                            .ExeIconFile = iconPath
                        End With
                        Dim params1 As String() = Nothing
                        Dim sbAutoRunParams As New System.Text.StringBuilder()

                        ' The two lists choose which compilerParams are forwarded to the setup as
                        ' switches. Brand builds forward BrandMutex and AppIDBrand from the
                        ' params. Non-brand builds derive both from schemeGUID further down, so
                        ' neither is passed twice.
                        If (isBrand) Then
                            params1 = {
                                        "\CompilerValue\Brand",
                                        "\CompilerValue\BrandFileName",
                                        "\CompilerValue\BrandDesktop",
                                        "\CompilerValue\BrandMutex",
                                        "\CompilerValue\AppIDBrand",
                                        "\CompilerValue\CTIChecked",
                                        "\CompilerValue\ShowLicForm",
                                        "\CompilerValue\ShowCustomForm1",
                                        "\CompilerValue\ShowBuildForm",
                                        "\CompilerValue\CheckLic",
                                        "\CompilerValue\OTL",
                                        "\CompilerValue\TAPI",
                                        "\CompilerValue\StartSoft",
                                        "\CompilerValue\Dir"
                                      }
                        Else
                            params1 = {
                                        "\CompilerValue\OTL",
                                        "\CompilerValue\TAPI",
                                        "\CompilerValue\CTIChecked",
                                        "\CompilerValue\ShowLicForm",
                                        "\CompilerValue\ShowBuildForm",
                                        "\CompilerValue\ShowCustomForm1",
                                        "\CompilerValue\Brand",
                                        "\CompilerValue\BrandFileName",
                                        "\CompilerValue\BrandDesktop",
                                        "\CompilerValue\StartSoft",
                                        "\CompilerValue\Dir"
                                      }
                        End If
                        ' Only non-empty values are forwarded, each as a switch named after the
                        ' last path segment, e.g. "\CompilerValue\OTL" with value 1 gives
                        ' /OTL="1". The array order decides the switch order.
                        For Each param As String In params1
                            Dim paramValue As String = Params.GetParamValue(compilerParams, param, Params.paramsListDelimiter.LineBreak)
                            If (paramValue > "") Then
                                Dim paramName As String = param
                                ' Every list entry starts with a backslash, so this branch always
                                ' strips the path down to the final segment.
                                If (paramName > "" AndAlso paramName.IndexOf("\") > -1) Then
                                    paramName = paramName.Substring(paramName.LastIndexOf("\") + 1)
                                End If
                                sbAutoRunParams.AppendFormat(" /{0}=""{1}""", paramName, paramValue)
                            End If
                        Next

                        ' Deployment "1" adds /silent and "2" adds /verysilent; any other value,
                        ' including empty, adds no switch.
                        Dim deploymentMode As String = Params.GetParamValue(compilerParams, "\CompilerValue\Deployment", Params.paramsListDelimiter.LineBreak)
                        If (deploymentMode = "1") Then
                            sbAutoRunParams.Append(" /silent")
                        ElseIf (deploymentMode = "2") Then
                            sbAutoRunParams.Append(" /verysilent")
                        End If

                        ' Task exclusions collect into one switch, e.g. with both flags set the
                        ' result is /mergetasks="!desktopicon, !quicklaunchicon,
                        ' !createwinstartgroup".
                        Dim desktopIconsPos As New ArrayList()
                        Dim noDesktopIcons As String = Params.GetParamValue(compilerParams, "\CompilerValue\NoDesktopICOs", Params.paramsListDelimiter.LineBreak)
                        If (noDesktopIcons = "1") Then
                            desktopIconsPos.Add("!desktopicon")
                            desktopIconsPos.Add("!quicklaunchicon")
                        End If
                        Dim noWinStartGroup As String = Params.GetParamValue(compilerParams, "\CompilerValue\NoWinStartGroup", Params.paramsListDelimiter.LineBreak)
                        If (noWinStartGroup = "1") Then
                            desktopIconsPos.Add("!createwinstartgroup")
                        End If
                        If (desktopIconsPos.Count > 0) Then sbAutoRunParams.AppendFormat(" /mergetasks=""{0}""", HelpersBrileVia.Common.ArrayToString(desktopIconsPos, ", "))

                        Dim brandFileNameParam As String = Params.GetParamValue(compilerParams, "\CompilerValue\BrandFileName", Params.paramsListDelimiter.LineBreak)
                        ' For non-brand builds that carry a BrandFileName, the app ID and mutex
                        ' switches are derived from schemeGUID. The two constant names are reduced
                        ' to AppIDBrand and BrandMutex the same way as in the loop above.
                        If ((Not isBrand) And brandFileNameParam > "") Then
                            Dim AppIDBrand As String = "\CompilerValue\AppIDBrand"
                            Dim BrandMutex As String = "\CompilerValue\BrandMutex"
                            If (AppIDBrand > "" AndAlso AppIDBrand.IndexOf("\") > -1) Then
                                AppIDBrand = AppIDBrand.Substring(AppIDBrand.LastIndexOf("\") + 1)
                            End If
                            If (BrandMutex > "" AndAlso BrandMutex.IndexOf("\") > -1) Then
                                BrandMutex = BrandMutex.Substring(BrandMutex.LastIndexOf("\") + 1)
                            End If
                            ' schemeGUID must be at least 32 characters long, or Substring throws.
                            ' It is cut into groups of 8, 4, 4, 4 and 12 characters.
                            Dim P1 As String = schemeGUID.Substring(0, 8)
                            Dim P2 As String = schemeGUID.Substring(8, 4)
                            Dim P3 As String = schemeGUID.Substring(12, 4)
                            Dim P4 As String = schemeGUID.Substring(16, 4)
                            Dim P5 As String = schemeGUID.Substring(20, 12)
                            Dim params2 As String() = {P1, P2, P3, P4, P5}
                            ' In the format string "{{" yields one opening brace and "}}" one
                            ' closing brace. The result is therefore two opening braces, the five
                            ' groups joined by dashes, and one closing brace, e.g.
                            ' "{{AAAAAAAA-BBBB-CCCC-DDDD-EEEEEEEEEEEE}".
                            Dim schemeGUID2 As String = String.Format("{{{{{0}-{1}-{2}-{3}-{4}}}", params2)
                            sbAutoRunParams.AppendFormat(" /{0}=""{1}""", AppIDBrand, schemeGUID2)
                            ' The mutex switch takes the raw schemeGUID without dashes.
                            sbAutoRunParams.AppendFormat(" /{0}=""{1}""", BrandMutex, schemeGUID)
                        End If
                        ' AutoRunParams is set only when at least one switch was built; otherwise
                        ' the library default stays.
                        If (sbAutoRunParams.Length > 0) Then zip.AutoRunParams = sbAutoRunParams.ToString()

                        ' fillSoftwareBuffer chooses between returning the EXE bytes to the caller
                        ' and saving the EXE to disk. Only the disk branch uses the version-based
                        ' name.
                        If (fillSoftwareBuffer) Then
                            buffSoftware = zip.WriteExeToMemory()
                        Else
                            Dim exeVersion = FileVersionInfo.GetVersionInfo(setupPath)
                            Dim productVersion As String = ""
                            Dim fileVersion As String = ""
                            If (Not exeVersion Is Nothing) Then
                                productVersion = Replace(exeVersion.ProductVersion, " ", "")
                                fileVersion = Replace(exeVersion.FileVersion, " ", "")
                                zipFileName = String.Format("{0}___{1}___{2}{3}", productVersion, fileVersion, archiveName, ".exe")
                            End If

                            ' softwareFolderPath is concatenated directly with schemeGUID, so it
                            ' must end with a separator for the folder to nest under it. Each
                            ' scheme gets its own output folder.
                            Dim saveDir As New IO.DirectoryInfo(String.Format("{0}{1}", softwareFolderPath, schemeGUID))
                            If (Not saveDir.Exists) Then
                                Try
                                    saveDir.Create()
                                Catch ex As Exception
                                    err = "Cannot create sub folder in application folder!"
                                End Try
                            End If

                            If (err = "") Then
                                Dim savePath As String = IO.Path.Combine(saveDir.FullName, zipFileName)
                                Dim fi = New IO.FileInfo(savePath)
                                ' An existing output with the same name is kept by renaming it
                                ' with its last-write time before the new build is written. E.g.
                                ' X.exe becomes X_ followed by a yyyyMMddHHmmss stamp and .exe.
                                If (fi.Exists) Then
                                    Dim modificationDate As DateTime = fi.LastWriteTime
                                    Dim fileOldName As String = savePath.Substring(0, savePath.LastIndexOf("."))
                                    fileOldName = String.Format("{0}_{1}{2}", fileOldName, Format(modificationDate, "yyyyMMddHHmmss"), fi.Extension)
                                    fi.MoveTo(fileOldName)
                                End If
                                ' The EXE is written straight to disk, and buffSoftware is left
                                ' untouched on this branch.
                                zip.WriteExe(savePath)
                            End If

                        End If
                    End If
                End If
            End If
        Else
            err = "APR buffer is empty!"
        End If

        Return (err = "")
    End Function

    ''' <summary>
    ''' Wraps a self-extracting installer into a GPO deployment ZIP. The ZIP holds the installer
    ''' bytes under archiveName, fwdsetup.exe and setup.msi from App_Data\fwdsetup, and a generated
    ''' fwdsetup.ini. Returns Nothing when the installer bytes are empty or either support file is
    ''' missing.
    ''' </summary>
    Public Shared Function GenerateNinjaEnterpriseGPO(ByVal zipFileName As String, _
                                                      ByVal sfxZip As Byte(), _
                                                      ByVal archiveName As String, _
                                                      ByVal installDir As String, _
                                                      ByVal deploymentMode As String) As Byte()
        ' HttpContext.Current is dereferenced before any other check, so this method must run
        ' inside a web request.
        Dim sitePhysicalApplicationPath As String = HttpContext.Current.Request.PhysicalApplicationPath
        Dim sourcePath As String = IO.Path.Combine(sitePhysicalApplicationPath, "App_Data", "fwdsetup")
        Dim fwdsetup As String = IO.Path.Combine(sourcePath, "fwdsetup.exe")
        Dim setup As String = IO.Path.Combine(sourcePath, "setup.msi")

        If (sfxZip Is Nothing OrElse sfxZip.Length = 0) Then Return Nothing
        If (Not New IO.FileInfo(fwdsetup).Exists) Then Return Nothing
        If (Not New IO.FileInfo(setup).Exists) Then Return Nothing
        ' The INI has an [Install] section that runs archiveName with the deployment parameter.
        ' Its [Uninstall] section runs unins000.exe from installDir with the same parameter.
        Dim sbIniFile As New System.Text.StringBuilder()
        sbIniFile.Append("[Install]")
        sbIniFile.AppendLine()
        sbIniFile.AppendFormat("execute={0}", archiveName)
        sbIniFile.AppendLine()
        sbIniFile.AppendFormat("param={0}", deploymentMode)
        sbIniFile.AppendLine()
        sbIniFile.AppendLine()
        sbIniFile.Append("[Uninstall]")
        sbIniFile.AppendLine()
        sbIniFile.AppendFormat("execute={0}", String.Format("{0}\unins000.exe", Replace(installDir, "/", "\")))
        sbIniFile.AppendLine()
        sbIniFile.AppendFormat("param={0}", deploymentMode)

        Dim zip As New Chilkat.Zip()
        zip.FileName = zipFileName
        zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        zip.AppendData(archiveName, sfxZip)
        ' Passing False keeps only file names, so fwdsetup.exe and setup.msi sit at the archive
        ' root next to the installer and fwdsetup.ini.
        zip.AppendOneFileOrDir(fwdsetup, False)
        zip.AppendOneFileOrDir(setup, False)
        zip.AppendString("fwdsetup.ini", sbIniFile.ToString())
        Dim archiveBuff As Byte() = zip.WriteToMemory
        zip.CloseZip()
        zip.Dispose()

        Return archiveBuff
    End Function

#End Region

#Region " APR "

    ''' <summary>
    ''' Builds one autoprovisioning fetch URL: autoprovURL followed directly by "xwcg.aspx", then a
    ''' query of %%placeholder%% pairs from AutoprovConsts. The optional SIP user, SIP password and
    ''' ACS groups come next, then a literal server_guid. autoprovURL must end with "/" because
    ''' nothing is inserted between the two.
    ''' </summary>
    Private Shared Function ConstructFetchURL(ByVal autoprovURL As String, _
                                              ByVal serverGUID As String, _
                                              ByVal skipSIPUserData As Boolean, _
                                              ByVal skipSIPUserPWD As Boolean, _
                                              ByVal ACSEnabled As Boolean) As String
        Dim sb As New System.Text.StringBuilder()
        sb.Append(autoprovURL)
        sb.Append("xwcg.aspx")

        Dim sbQS As New System.Text.StringBuilder()
        ' The Base group is added first. When it has at least one name, it opens the query with
        ' "?", and every later pair, server_guid included, joins with "&".
        BuildFetchUrlQS(sbQS, AutoprovConsts.Software.FetchURL.Names.Base, AutoprovConsts.Software.FetchURL.Values.Base)

        If (Not skipSIPUserData) Then
            BuildFetchUrlQS(sbQS, AutoprovConsts.Software.FetchURL.Names.SipUserData, AutoprovConsts.Software.FetchURL.Values.SipUserData)
        End If

        If (Not skipSIPUserPWD) Then
            BuildFetchUrlQS(sbQS, AutoprovConsts.Software.FetchURL.Names.SipUserPwd, AutoprovConsts.Software.FetchURL.Values.SipUserPwd)
        End If

        If (ACSEnabled) Then
            BuildFetchUrlQS(sbQS, AutoprovConsts.Software.FetchURL.Names.ACS, AutoprovConsts.Software.FetchURL.Values.ACS)
        End If

        ' server_guid carries a real value rather than a placeholder, and is omitted when empty.
        If (serverGUID > "") Then sbQS.AppendFormat("&server_guid={0}", serverGUID)

        sb.Append(sbQS)

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Appends each names(I)=values(I) pair, prefixed with "?" while the builder is empty and
    ''' "&amp;" after that. Each value is wrapped in %% so it stays a placeholder, e.g. names
    ''' {"lic"} and values {"license_id"} into an empty builder give "?lic=%%license_id%%". values
    ''' must have at least as many entries as names.
    ''' </summary>
    Public Shared Sub BuildFetchUrlQS(ByRef sbFetchUrlQS As Text.StringBuilder, ByVal names As String(), ByVal values As String())
        For I As Int32 = 0 To names.Length - 1
            sbFetchUrlQS.AppendFormat("{0}", IIf(sbFetchUrlQS.Length = 0, "?", "&"))
            sbFetchUrlQS.AppendFormat("{0}=%%{1}%%", names(I), values(I))
        Next
    End Sub

    ''' <summary>
    ''' Builds an APR buffer from a template in INI.XwcgFolder and a pipe-separated parameter list.
    ''' The list holds the fetch URLs, the timestamp service URL, the brand, the salt, the scheme
    ''' tag and optional ACS credentials. The buffer itself comes from
    ''' HelpersNinjaTools.GenerateKeyBuffer, which also sets err.
    ''' </summary>
    Public Shared Function GenerateAPR(ByRef err As String, ByVal IsDemoVersion As Boolean, ByVal schemeGUID As String, ByVal brandID As Int32, ByVal license As XLicense.Lic, ByVal fetchUrlSequence As AutoprovConsts.fetchUrlSequence, ByVal checkExeName As String, ByVal licenseValidation As Boolean, ByVal webAppParamSalt As String, ByVal skipSIPUserData As Boolean, ByVal skipSIPUserPWD As Boolean, ByVal ACSEnabled As Boolean, ByVal ACSUsername As String, ByVal ACSPassword As String, ByVal IsFromRequestURL As Boolean, ByVal RequestURLParams As String) As Byte()
        Dim buffAPR As Byte() = Nothing

        ' Any license error is reset to NotSet and a missing autoprov URL is filled in, so the
        ' generation block below runs whatever error the license carried.
        If (license.Err <> XLicense.Enums.LicError.NotSet) Then
            If (True) Then
                license.Err = XLicense.Enums.LicError.NotSet
                If (license.autoprovURL = "") Then license.autoprovURL = Common.GetAutoprovURL(Common.GetAutoprovUrlCaller.NinjaAutoprovEditor)
            End If
        End If

        If (license.Err = XLicense.Enums.LicError.NotSet) Then
            Dim fetchURLs As New System.Text.StringBuilder()
            Dim sep = "::"

            ' serverGUID goes into every fetch URL as server_guid. fallbackAutoprovUrl is set only
            ' for fallback-server licenses.
            Dim serverGUID, fallbackAutoprovUrl As String
            serverGUID = ""
            fallbackAutoprovUrl = ""
            ' A primary server passes its own GUID only when fallback is enabled.
            If (license.enableFallback And license.serverType = XLicense.Enums.ServerType.Primary) Then
                serverGUID = license.serverGUID
            End If
            ' On a fallback server, the primary server comes from the session object or is matched
            ' by GUID in license.PrimaryServers. With neither, a fresh LicPrimaryServer is used as
            ' is. When several entries match, the last one wins.
            If (license.serverType = XLicense.Enums.ServerType.Fallback) Then
                Dim primaryServer As New XLicense.LicPrimaryServer()
                Dim session = HttpContext.Current.Session
                If (Not session("Session_PrimaryServer") Is Nothing) Then
                    primaryServer = CType(session("Session_PrimaryServer"), XLicense.LicPrimaryServer)
                ElseIf (session("Session_PrimaryServerGUID") > "") Then
                    For Each PS As XLicense.LicPrimaryServer In license.PrimaryServers
                        If (PS.ServerGUID = session("Session_PrimaryServerGUID")) Then
                            primaryServer = PS
                        End If
                    Next
                End If
                serverGUID = primaryServer.ServerGUID
                fallbackAutoprovUrl = primaryServer.AutoprovURL
            End If
            ' The URL built from the license's own autoprov URL is added first. The other URL is
            ' then appended or inserted in front according to fetchUrlSequence, joined by "::".
            fetchURLs.Append(ConstructFetchURL(license.autoprovURL, serverGUID, skipSIPUserData, skipSIPUserPWD, ACSEnabled))
            If (license.serverType = XLicense.Enums.ServerType.Primary) Then
                If (license.enableFallback And license.fallbackAutoprovURL > "") Then
                    ' E.g. a primary license with fallback enabled gives "P::F" for the
                    ' PrimaryServer sequence and "F::P" otherwise. P and F are the URLs built from
                    ' autoprovURL and fallbackAutoprovURL.
                    If (fetchUrlSequence = AutoprovConsts.fetchUrlSequence.PrimaryServer) Then
                        fetchURLs.Append(sep)
                        fetchURLs.Append(ConstructFetchURL(license.fallbackAutoprovURL, serverGUID, skipSIPUserData, skipSIPUserPWD, ACSEnabled))
                    Else
                        fetchURLs.Insert(0, sep)
                        fetchURLs.Insert(0, ConstructFetchURL(license.fallbackAutoprovURL, serverGUID, skipSIPUserData, skipSIPUserPWD, ACSEnabled))
                    End If
                End If
            ElseIf (license.serverType = XLicense.Enums.ServerType.Fallback) Then
                If (fallbackAutoprovUrl > "") Then
                    ' On a fallback server, fallbackAutoprovUrl holds the primary server's URL, so
                    ' the PrimaryServer sequence puts it in front.
                    If (fetchUrlSequence = AutoprovConsts.fetchUrlSequence.PrimaryServer) Then
                        fetchURLs.Insert(0, sep)
                        fetchURLs.Insert(0, ConstructFetchURL(fallbackAutoprovUrl, serverGUID, skipSIPUserData, skipSIPUserPWD, ACSEnabled))
                    Else
                        fetchURLs.Append(sep)
                        fetchURLs.Append(ConstructFetchURL(fallbackAutoprovUrl, serverGUID, skipSIPUserData, skipSIPUserPWD, ACSEnabled))
                    End If
                End If
            End If

            Dim strBrandName As String = ""
            ' license.Brands must hold at least one entry, and the second brand counts only when
            ' enabled. With no match the name stays "", so a missing checkExeName becomes just
            ' ".exe".
            If (brandID = license.Brands(0).BrandID) Then
                strBrandName = license.Brands(0).BrandName
            ElseIf (license.Brands.Count > 1 AndAlso license.Brands(1).Enabled AndAlso brandID = license.Brands(1).BrandID) Then
                strBrandName = license.Brands(1).BrandName
            End If
            checkExeName = IIf(checkExeName > "", checkExeName, String.Format("{0}.exe", strBrandName))

            ' The enum member's name becomes the query string, e.g. an autoprovURL of "B/" gives
            ' "B/services.aspx?timestamp".
            Dim service As String = [Enum].GetName(GetType(Services.Service), Services.Service.timestamp)
            Dim serviceURL As String = String.Format("{0}{1}?{2}", license.autoprovURL, "services.aspx", service)

            ' Entries are "key=value" pairs joined by "|", e.g.
            ' "\System\TimeStampURL=B/services.aspx?timestamp|\Brand\BrandID=5|...".
            Dim sb As New System.Text.StringBuilder()
            If (IsDemoVersion) Then
                sb.AppendFormat("{0}={1}", "\System\IsDemoVersion", "1")
                sb.Append("|")
            End If
            sb.AppendFormat("{0}={1}", "\System\TimeStampURL", serviceURL)
            sb.Append("|")
            sb.AppendFormat("{0}={1}", "\Brand\BrandID", brandID)
            sb.Append("|")
            ' The caller's salt takes precedence, with the license salt key as the fallback.
            sb.AppendFormat("{0}={1}", "\WebApp\ParamSalt", IIf(webAppParamSalt > "", webAppParamSalt, license.saltKey))
            sb.Append("|")
            sb.AppendFormat("{0}={1}", "\Accounts\Account_0\TagStr", schemeGUID)
            sb.Append("|")
            sb.AppendFormat("{0}={1}", "\Autoprovisioning\FetchURLs", fetchURLs.ToString())
            sb.Append("|")
            sb.AppendFormat("{0}={1}", "\Accounts\ShowTagStr", "false")
            sb.Append("|")
            sb.AppendFormat("{0}={1}", "\Brand\CheckExeName", checkExeName)
            sb.Append("|")
            sb.AppendFormat("{0}={1}", "\License\Validation\Enabled", IIf(licenseValidation, 1, 0))

            ' The ACS entries are appended only when ACS is enabled. Each is preceded by its own
            ' separator, so the list never ends with "|".
            If (ACSEnabled) Then
                sb.Append("|")
                sb.AppendFormat("{0}={1}", "\ProjectSpecial\ACSAuth\Enabled", "1")
                sb.Append("|")
                sb.AppendFormat("{0}={1}", "\ProjectSpecial\ACSAuth\Username", ACSUsername)
                sb.Append("|")
                sb.AppendFormat("{0}={1}", "\ProjectSpecial\ACSAuth\Password", ACSPassword)
                sb.Append("|")
                sb.AppendFormat("{0}={1}", "\ProjectSpecial\ACSAuth\RememberPassword", "1")
            End If

            Dim templatePath As String = IO.Path.Combine(INI.XwcgFolder, "NinjaEnt_template.apr")
            ' The request-URL template is used only when requested and present on disk; otherwise
            ' the NinjaEnt template stays.
            If (IsFromRequestURL AndAlso IO.File.Exists(IO.Path.Combine(INI.XwcgFolder, "xwcg_RequestURL_template.apr"))) Then templatePath = IO.Path.Combine(INI.XwcgFolder, "xwcg_RequestURL_template.apr")

            Dim MaxAPRSize As Int32 = 0

            Dim paramsAPR As String = sb.ToString()
            ' Extra parameters may be separated by line breaks or pipes. Each "key=value" entry
            ' with a non-empty key is merged into paramsAPR through Params.serializeParams.
            RequestURLParams = Replace(RequestURLParams, Environment.NewLine, "|")
            For Each param As String In Split(RequestURLParams, "|")
                If (param > "" AndAlso param.IndexOf("=") > 0) Then
                    ' A split limit of 2 keeps any later "=" in the value, e.g. "\A\B=x=y" gives
                    ' key "\A\B" and value "x=y". Entries that start with "=" or contain none were
                    ' skipped above.
                    Dim paramSplit As String() = Split(param, "=", 2)
                    If (paramSplit(0) > "") Then
                        Params.serializeParams(paramsAPR, paramSplit(0) & "=", paramSplit(1), True, True)
                    End If
                End If
            Next

            ' GenerateKeyBuffer combines the template with paramsAPR and sets err; its result is
            ' returned as is.
            buffAPR = HelpersNinjaTools.GenerateKeyBuffer(err, MaxAPRSize, templatePath, paramsAPR, "")
            Dim sizeBuff As Int32 = 0
            If (buffAPR IsNot Nothing) Then sizeBuff = buffAPR.Length
        End If

        Return buffAPR
    End Function

    ''' <summary>
    ''' This overload is driven by a list of APR parameters. It derives salt, validation, demo,
    ''' scheme tag, mutex, license wizard and keep-alive poll values into schemeParams. It then
    ''' serializes the list and builds the buffer from the brand template or an alternative template
    ''' path.
    ''' </summary>
    Public Shared Function GenerateAPR(ByRef err As String, _
                                       ByVal isDemoVersion As Boolean, _
                                       ByVal schemeGUID As String, _
                                       ByVal schemeParams As List(Of PhoneParams.AprParam), _
                                       ByVal license As XLicense.Lic, _
                                       ByVal licensingUseForm2 As Boolean) As Byte()
        Dim buffAPR As Byte() = Nothing

        ' As in the other overload, any license error is cleared and an empty autoprov URL is
        ' filled in.
        If (license.Err <> XLicense.Enums.LicError.NotSet) Then
            If (True) Then
                license.Err = XLicense.Enums.LicError.NotSet
                If (license.autoprovURL = "") Then license.autoprovURL = Common.GetAutoprovURL(Common.GetAutoprovUrlCaller.NinjaAutoprovEditor)
            End If
        End If

        If (license.Err = XLicense.Enums.LicError.NotSet) Then
            ' \CompilerValue\AlternativeAPR, when non-empty, replaces the brand template path.
            Dim templatePath As String = IO.Path.Combine(INI.XwcgFolder, "xwcg_BRAND_template.apr")
            Dim templateAlternativePath As String = PhoneParams.GetAprParamValue(schemeParams, "\CompilerValue\AlternativeAPR")
            If (templateAlternativePath > "") Then templatePath = templateAlternativePath

            ' The salt written back is the scheme's own value, or license.saltKey when the scheme
            ' has none.
            Dim webAppParamSalt As String = PhoneParams.GetAprParamValue(schemeParams, "\WebApp\ParamSalt")
            If (webAppParamSalt = "") Then webAppParamSalt = license.saltKey
            PhoneParams.SetAprParamValue(schemeParams, "\WebApp\ParamSalt", webAppParamSalt)

            ' Only the exact string "1" enables validation. The compiler value is translated into
            ' the runtime key as 1 or 0.
            Dim validationEnabled As Boolean = ("1" = PhoneParams.GetAprParamValue(schemeParams, "\CompilerValue\LicenseValidation\Enabled"))
            PhoneParams.SetAprParamValue(schemeParams, "\License\Validation\Enabled", IIf(validationEnabled, 1, 0))

            If (isDemoVersion) Then
                PhoneParams.SetAprParamValue(schemeParams, "\System\IsDemoVersion", "1")
                ' The timestamp uses dashes in the time part too, with a literal T:
                ' yyyy-MM-ddTHH-mm-ss.
                PhoneParams.SetAprParamValue(schemeParams, "\License\CreatedAt", Format(Now, "yyyy-MM-ddTHH-mm-ss"))
                PhoneParams.SetAprParamValue(schemeParams, "\License\CompanyName", "Demo")
                PhoneParams.SetAprParamValue(schemeParams, "\License\FirstName", "Demo")
                PhoneParams.SetAprParamValue(schemeParams, "\License\LastName", "Demo")
            End If

            ' The scheme GUID tags account 0. ShowTagStr is written as "0" here, whereas the other
            ' overload writes "false".
            PhoneParams.SetAprParamValue(schemeParams, "\Accounts\Account_0\TagStr", schemeGUID)
            PhoneParams.SetAprParamValue(schemeParams, "\Accounts\ShowTagStr", "0")

            ' A non-empty BrandMutex serves both as the single-instance mutex name and as the
            ' activation message for an instance that is already running.
            Dim BrandMutex As String = PhoneParams.GetAprParamValue(schemeParams, "\CompilerValue\BrandMutex")
            If (BrandMutex > "") Then
                PhoneParams.SetAprParamValue(schemeParams, "\System\ActivateParentInstanceWindowMessage", BrandMutex)
                PhoneParams.SetAprParamValue(schemeParams, "\System\OneInstanceMutexName", BrandMutex)
            End If

            Dim licenseWizard2Enabled As Boolean = False
            Dim licenseWizard2Config As String = ""
            ' Both wizard flags are true only for the string "1". SetLicenseWizardValues combines
            ' them with the license to decide the final enable state and config.
            Dim CLW2_Enabled As Boolean = ("1" = PhoneParams.GetAprParamValue(schemeParams, "\CompilerValue\License\Wizard\Enabled"))
            Dim wizardUseOnlyHttpRequests = ("1" = PhoneParams.GetAprParamValue(schemeParams, "\CompilerValue\License\Wizard\UseOnlyHttpRequests"))
            SetLicenseWizardValues(licenseWizard2Enabled, licenseWizard2Config, license.Licensing.Enabled, license.autoprovURL, schemeGUID, CLW2_Enabled, wizardUseOnlyHttpRequests, licensingUseForm2)
            PhoneParams.SetAprParamValue(schemeParams, "\License\Wizard2\Enabled", IIf(licenseWizard2Enabled, 1, 0))
            PhoneParams.SetAprParamValue(schemeParams, "\License\Wizard2\Config", licenseWizard2Config)

            Dim keepAlivePollFetchURLsEnabled As Boolean = ("1" = PhoneParams.GetAprParamValue(schemeParams, "\AutoProvisioning\KeepAlivePollActivated"))
            Dim keepAlivePollFetchURLs As String = PhoneParams.GetAprParamValue(schemeParams, "\AutoProvisioning\KeepAlivePollFetchURLs")
            ' Poll URLs are generated only when polling is activated and the scheme supplies none
            ' of its own; a supplied list is left as is.
            If (keepAlivePollFetchURLsEnabled And keepAlivePollFetchURLs = "") Then
                Dim encryptPollRequest As Boolean = ("1" = PhoneParams.GetAprParamValue(schemeParams, "\CompilerValue\EncryptPollRequest"))
                ' server_guid is added to the poll URLs only when fallback is enabled and the
                ' license has a GUID.
                Dim serverGUIDparam As String = IIf(license.enableFallback And license.serverGUID > "", String.Format("&server_guid={0}", license.serverGUID), "")

                Dim fetchVars As String() = {"%%license_id%%", _
                                             "%%lcid%%", _
                                             schemeGUID, _
                                             "", _
                                             "---ActivationID---"}
                ' Unencrypted, the query is "?lic=%%license_id%%&lcid=%%lcid%%&sch=" plus
                ' schemeGUID plus "&acc=&aid=---ActivationID---", because the fourth value is "".
                ' Encryption only inserts "sc=1&" after the "?".
                Dim queryFormat As String = IIf(encryptPollRequest, "?sc=1&lic={0}&lcid={1}&sch={2}&acc={3}&aid=---ActivationID---", "?lic={0}&lcid={1}&sch={2}&acc={3}&aid=---ActivationID---")
                If (license.AppendIsDemoToPollFetchURL) Then
                    queryFormat &= "&isdemo=%%IsDemoVersion%%"
                End If
                Dim queryStr As String = String.Format(queryFormat, fetchVars)

                Dim fetchURLs As String() = {license.autoprovURL, "poll.aspx", queryStr, serverGUIDparam}
                ' The URL is autoprovURL, "poll.aspx", the query and the optional server_guid
                ' part, concatenated with no separator, so autoprovURL must end with "/".
                Dim fetchURL As String = String.Format("{0}{1}{2}{3}", fetchURLs)

                PhoneParams.SetAprParamValue(schemeParams, "\AutoProvisioning\KeepAlivePollFetchURL", fetchURL)
                PhoneParams.SetAprSkipValue(schemeParams, "\AutoProvisioning\KeepAlivePollFetchURL", Enums.SkipListValue.Never)

                Dim fetchURLs2 As String() = {license.autoprovURL, "poll2.aspx", queryStr, serverGUIDparam}
                ' The second URL differs only in using poll2.aspx. The stored list is the poll URL
                ' and the poll2 URL joined by "::".
                Dim fetchURL2 As String = String.Format("{0}{1}{2}{3}", fetchURLs2)

                Dim sb As New Text.StringBuilder()
                sb.Append(fetchURL)
                sb.Append("::")
                sb.Append(fetchURL2)

                PhoneParams.SetAprParamValue(schemeParams, "\AutoProvisioning\KeepAlivePollFetchURLs", sb.ToString())
                PhoneParams.SetAprSkipValue(schemeParams, "\AutoProvisioning\KeepAlivePollFetchURLs", Enums.SkipListValue.Never)
            End If

            ' The list, including every value set above, is serialized and passed to
            ' GenerateKeyBuffer with a size argument of 0, and err is set by that call.
            Dim paramsAPR As String = PhoneParams.SerializeAprParams(schemeParams)
            buffAPR = HelpersNinjaTools.GenerateKeyBuffer(err, 0, templatePath, paramsAPR, "")
        End If

        Return buffAPR
    End Function

    ''' <summary>
    ''' Computes the license wizard enable flag and its config string. Both outputs are reset first,
    ''' so they stay False and "" unless licensing is enabled on the license and the compiler wizard
    ''' flag is set.
    ''' </summary>
    Public Shared Sub SetLicenseWizardValues(ByRef licenseWizard2Enabled As Boolean, ByRef licenseWizard2Config As String, _
                                             ByVal licenseLicensingEnabled As Boolean, ByVal licenseAutoprovURL As String, _
                                             ByVal schemeGUID As String, ByVal compilerValueLicenseWizardEnabled As Boolean, _
                                             ByVal licenseWizardUseOnlyHttpRequests As Boolean, ByVal licensingUseForm2 As Boolean)
        licenseWizard2Enabled = False
        licenseWizard2Config = ""

        If (licenseLicensingEnabled) Then
            If (compilerValueLicenseWizardEnabled) Then
                licenseWizard2Enabled = True
                Dim autoprovUrl As String = licenseAutoprovURL
                ' licensingUseForm2 picks license2.aspx over license.aspx; the query is otherwise
                ' identical. Its <$...> and <encrypt(...)> tokens are kept literally in the
                ' config, and schemeGUID is appended after "id=".
                Dim licensingURL As String = IIf(licensingUseForm2, _
                                        "license2.aspx?sessionid=<$sessionid>&bid=<$brand_id>&pid=<$partner_id>&licid=<$license_id>&oid=<encrypt(<$computerid2>,<$sessionid>)>&lcid=<$lcid>&cunr=<$customer_number>&aid=<encrypt(<$activation_id>,<$sessionid>)>&parentwindow=<$parentwindowclass>&id=", _
                                        "license.aspx?sessionid=<$sessionid>&bid=<$brand_id>&pid=<$partner_id>&licid=<$license_id>&oid=<encrypt(<$computerid2>,<$sessionid>)>&lcid=<$lcid>&cunr=<$customer_number>&aid=<encrypt(<$activation_id>,<$sessionid>)>&parentwindow=<$parentwindowclass>&id=")
                autoprovUrl = Replace(autoprovUrl, "https://", "", 1, 1)
                autoprovUrl = Replace(autoprovUrl, "http://", "", 1, 1)

                Dim sb As New Text.StringBuilder()
                sb.Append("[URLS]")
                sb.Append("::")
                If (licenseWizardUseOnlyHttpRequests) Then
                    sb.Append(String.Format("1={0}{1}{2}{3}", "http://", autoprovUrl, licensingURL, schemeGUID))
                Else
                    sb.Append(String.Format("1={0}{1}{2}{3}", "https://", autoprovUrl, licensingURL, schemeGUID))
                    sb.Append("::")
                    sb.Append(String.Format("2={0}{1}{2}{3}", "http://", autoprovUrl, licensingURL, schemeGUID))
                End If
                sb.Append("::")
                sb.Append("[VARS]")
                licenseWizard2Config = sb.ToString()
            End If
        End If
    End Sub

#End Region

End Class
