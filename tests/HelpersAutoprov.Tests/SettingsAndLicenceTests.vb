Imports System.IO
Imports HelpersAutoprov
Imports Xunit

''' <summary>
''' config.ini (INI) and the licence file, both in the data folder of the test settings.
''' </summary>
Public Class SettingsAndLicenceTests

    Public Sub New()
        Web.HttpContext.Current = Nothing
        Directory.CreateDirectory(INI.AppDataFolder)
        File.Delete(INI.GetIniFilePath)
        File.Delete(INI.GetIniFilePath & ".bkp")
    End Sub

    Private Shared Function IniText() As String
        Return File.ReadAllText(INI.GetIniFilePath)
    End Function

    <Fact>
    Public Sub GetValue_WritesAMissingKeyWithItsDefault_AndReadsAStoredOneBack()
        INI.SetValue(INI.VarTypes.app_check_db, "1")
        Assert.Equal("120", INI.GetValue(INI.VarTypes.poll_counter_timer, "120"))
        Assert.Contains("<poll_counter_timer>120</poll_counter_timer>", IniText())

        INI.SetValue(INI.VarTypes.poll_counter_timer, "300")
        Assert.Equal("300", INI.GetValue(INI.VarTypes.poll_counter_timer, "120"))
        Assert.Equal("1", INI.GetValue(INI.VarTypes.app_check_db, "0"))
        Assert.Equal(1, IniText().Split({"<poll_counter_timer>"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub UnreadableFile_IsKeptAsBackup_AndAppInitReadsAsNotInitialized()
        File.WriteAllText(INI.GetIniFilePath, "not xml")
        Assert.Equal("0", INI.GetValue(INI.VarTypes.app_init, "1"))
        Assert.Equal("not xml", File.ReadAllText(INI.GetIniFilePath & ".bkp"))
        ' the rebuilt file holds the default that was asked for
        Assert.Equal("1", INI.GetValue(INI.VarTypes.app_init, "5"))
    End Sub

    <Fact>
    Public Sub LicenceThatCannotBeDecrypted_LeavesTheProgramInItsDemoState()
        Dim licPath As String = Path.Combine(INI.AppDataFolder, "licence.lic")
        File.WriteAllText(licPath, "an uploaded file that is no readable licence")

        Dim err As XLicense.Enums.LicError = XLicense.Enums.LicError.NotSet
        Assert.Null(XLicense.ReadLicenseFile(err, licPath))
        Assert.Equal(XLicense.Enums.LicError.error_reading_xml_to_dataset, err)

        Dim lic As New XLicense.Lic(False, True, "")
        Assert.False(lic.isValidLicence)
        Assert.True(lic.isDemoLicense)
        Assert.Equal(XLicense.Enums.LicError.cannot_read_licence_file, lic.Err)
        Assert.False(XLicense.ModuleIsenabled(lic, XLicense.Enums.Modules.Contacts))
    End Sub

    <Fact>
    Public Sub MissingOrEmptyLicenceFile_GivesItsOwnError()
        Dim licPath As String = Path.Combine(INI.AppDataFolder, "empty.lic")
        Dim err As XLicense.Enums.LicError = XLicense.Enums.LicError.NotSet
        File.Delete(licPath)
        XLicense.ReadLicenseFile(err, licPath)
        Assert.Equal(XLicense.Enums.LicError.cannot_read_licence_file, err)

        File.WriteAllText(licPath, "")
        XLicense.ReadLicenseFile(err, licPath)
        Assert.Equal(XLicense.Enums.LicError.licence_file_is_empty, err)
    End Sub
End Class
