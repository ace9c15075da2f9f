' Produces the auto-provisioning file bytes for one scheme row. SetValues reads the brand file
' name, archive name, check executable name and license-validation flag from a
' line-break-delimited parameter string. When a name is missing, it falls back to the license's
' brand name. GenerateAPR reads the row's columns, calls SetValues, and then calls one of two
' Software.GenerateAPR overloads depending on whether branding applies.
Imports System.Web
Imports System.Web.HttpContext
Imports SydeLix.DAL
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Security.Cryptography
Imports OBNOREL.BL
Imports Chilkat

Public Class SoftwareNEW

    Public Shared Sub SetValues(ByVal license As XLicense.Lic, ByVal isBrand As Boolean, ByVal brandID As Integer, ByVal params As String, ByRef brandFileName As String, _
                                ByRef archiveName As String, ByRef checkExeName As String, ByRef licenseValidation As Boolean)

        Dim realBrandName, extension As String

        If (isBrand) Then
            ' The extracted extension includes its dot, so only three-letter extensions are
            ' stripped. For example, "tool.exe" gives Right(8 - 4) = ".exe" (length 4) and becomes
            ' "tool", while "app.config" gives ".config" (length 7) and stays whole.
            brandFileName = GetParamValue(params, "\Brand\CheckExeName", paramsListDelimiter.LineBreak)
            If brandFileName <> "" AndAlso brandFileName.IndexOf(".") > -1 Then
                extension = Right(brandFileName, brandFileName.Length - brandFileName.LastIndexOf("."))
                If extension <> "" AndAlso extension.Length = 4 Then
                    brandFileName = Left(brandFileName, brandFileName.LastIndexOf("."))
                End If
            End If
        Else
            brandFileName = GetParamValue(params, "\CompilerValue\BrandFileName", paramsListDelimiter.LineBreak)
            ' checkExeName is set only on this non-brand path and only when a file name is
            ' present, so otherwise it keeps the caller's value.
            If brandFileName > "" Then checkExeName = String.Format("{0}.exe", brandFileName)
        End If
        archiveName = GetParamValue(params, "\CompilerValue\ArchiveName", paramsListDelimiter.LineBreak)
        licenseValidation = (GetParamValue(params, "\CompilerValue\LicenseValidation\Enabled", paramsListDelimiter.LineBreak) = "1")
        realBrandName = ""
        ' Brands(0) is read without a count check, so the license must hold at least one brand.
        ' The second brand counts only if it exists and is enabled.
        If brandID = license.Brands(0).BrandID Then
            realBrandName = license.Brands(0).BrandName
        ElseIf (license.Brands.Count > 1) AndAlso license.Brands(1).Enabled AndAlso (brandID = license.Brands(1).BrandID) Then
            realBrandName = license.Brands(1).BrandName
        End If
        ' If no brand ID matched, realBrandName is still empty, so these fallbacks leave empty
        ' names empty.
        If (brandFileName = "") Then brandFileName = realBrandName
        If (archiveName = "") Then archiveName = realBrandName
    End Sub

    Public Shared Function GenerateAPR(license As XLicense.Lic, drScheme As DataRow, paramsE As String, paramsG As String, moreParams As String, isFromRequestURL As Boolean, licensingUseForm2 As Boolean) As Byte()
        Dim serverGuid = CStr(drScheme("GUID"))
        Dim brandId As Integer = CInt(drScheme("brandID"))
        ' ACS provisioning is on only when both the scheme row's flag and the license module are
        ' enabled.
        Dim trueFalse = CBool(drScheme("ACSActive") And XLicense.ModuleIsenabled(license, XLicense.Enums.Modules.ACS_Provisioning))
        Dim fetchUrlSequence = CType(CInt(drScheme("fetchUrlSequence")), AutoprovConsts.fetchUrlSequence)

        Dim isBrand As Boolean = Nothing
        ' Branding needs both the row's isBrand flag and branding enabled on the license.
        isBrand = CBool(drScheme("isBrand")) And license.enableBranding

        Dim brandFileName = ""
        Dim archiveName = ""
        Dim checkExeName = ""
        Dim licenseValidation As Boolean = Nothing

        SetValues(license, isBrand, brandId, paramsE, brandFileName, archiveName, checkExeName, licenseValidation)

        Dim newFileLocation As String = ""
        Dim APRbytes As Byte()

        APRbytes = Nothing
        If (license.enableBranding And isBrand) Then

            ' The branded overload gets the combined database parameters from PhoneParams instead
            ' of the values computed by SetValues.
            APRbytes = Software.GenerateAPR(newFileLocation, False, serverGuid, PhoneParams.GetDbAprParams(paramsE, paramsG, moreParams), license, licensingUseForm2)

        Else

            ' The unbranded overload gets each setting separately. Each skip flag is true only
            ' when its parameter is exactly "1".
            APRbytes = Software.GenerateAPR(newFileLocation, False, serverGuid, brandId, license, fetchUrlSequence, _
                                                                                            checkExeName, _
                                                                                             licenseValidation, _
                                                                                            GetParamValue(paramsE, "\WebApp\ParamSalt", paramsListDelimiter.LineBreak), _
                                                                                             (GetParamValue(paramsE, "\CompilerValue\SkipSIPUserDatainFetchURL", paramsListDelimiter.LineBreak) = "1"), _
                                                                                            (GetParamValue(paramsE, "\CompilerValue\SkipSIPUserPWDinFetchURL", paramsListDelimiter.LineBreak) = "1"), _
                                                                                             trueFalse, _
                                                                                            "", "", isFromRequestURL, moreParams)
        End If

        Return APRbytes
    End Function
End Class
