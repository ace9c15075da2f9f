Imports HelpersAutoprov
Imports Xunit

''' <summary>
''' The params text format ("name=value|name=value", or one entry a line) and the licence-key
''' module sum.
''' </summary>
Public Class ParamsAndKeysTests

    <Fact>
    Public Sub StringToAprParams_ReadsOneEntryALine_AndSerializeJoinsThemWithBars()
        Dim nl As String = Environment.NewLine
        Dim parsed = PhoneParams.StringToAprParams(";note" & nl & "\A\b=1" & nl & nl & "\C=x=y|z" & nl & "noequals" & nl & "\E=")
        Assert.Equal({"\A\b", "\C", "\E"}, parsed.Select(Function(p) p.Name).ToArray())
        ' the first "=" splits; a bar inside a value is kept as "#"
        Assert.Equal("x=y#z", parsed(1).Value)
        Assert.Equal("\A\b=1|\C=x=y#z|\E=", PhoneParams.SerializeAprParams(parsed))
        ' and back: one line an entry again
        Assert.Equal("\A\b=1|\C=x=y#z|\E=", PhoneParams.SerializeAprParams(PhoneParams.StringToAprParams(PhoneParams.SerializeAprParams(parsed).Replace("|", nl))))

        ' a single line splits at " \"
        Assert.Equal("\a=1|\b=2", PhoneParams.SerializeAprParams(PhoneParams.StringToAprParams("\a=1 \b=2")))
    End Sub

    <Fact>
    Public Sub MergeParams_LaterLayersWin_InTheOrderOfTheFirst()
        Dim nl As String = Environment.NewLine
        Dim merged = PhoneParams.MergeParams("a=1" & nl & "b=1", "b=2" & nl & "c=2", "c=3" & nl & "d=3")
        Assert.Equal("a=1|b=2|c=3|d=3", PhoneParams.SerializeAprParams(merged))
    End Sub

    <Fact>
    Public Sub SkipValue_ChangesOnlyListedNames()
        Dim params = PhoneParams.StringToAprParams("\SkipList=\x=ALWAYS::\y=NEVER" & Environment.NewLine & "\x=1")
        PhoneParams.SetAprSkipValue(params, "\y", Enums.SkipListValue.Exists)
        PhoneParams.SetAprSkipValue(params, "\z", Enums.SkipListValue.Never)
        Assert.Equal("\x=ALWAYS::\y=EXISTS", PhoneParams.GetAprParamValue(params, "\SkipList"))
    End Sub

    <Fact>
    Public Sub ParamsStrings_GetSetAndSerialize()
        Dim nl As String = Environment.NewLine
        Assert.Equal("http://h/a?b=c", Params.GetParamValue("\a=1|\url=http://h/a?b=c", "\url", Params.paramsListDelimiter.ParamsSeparator))
        Assert.Equal("2", Params.GetParamValue("\a=1" & nl & "\b=2", "\b", Params.paramsListDelimiter.LineBreak))
        Assert.Equal("", Params.GetParamValue("\a=1|\b=2", "\b", Params.paramsListDelimiter.LineBreak))

        Dim s As String = "\a=1" & nl & "\b=2"
        Params.serializeParams(s, "\a=", "9", False, False)
        Assert.Equal("\a=1|\b=2", s)
        Params.serializeParams(s, "\a=", "9", True, False)
        Params.serializeParams(s, "\c=", "3", True, True)
        Assert.Equal("\a=9|\b=2|\c=3", s)
    End Sub

    <Fact>
    Public Sub GenerateLicenseKey_SumsTheModuleBits_AndTheGeneratorRefuses()
        Dim keys As New HelpersSoldeTia.KeysLicense(7, "public key", "ninja_keys_license_codes", "ninja_keys_license_codes_phoneids", "ninja_keys_license_codes_params")
        Dim ex = Assert.Throws(Of NotSupportedException)(
            Function() keys.GenerateLicenseKey(True, False, True, False, False, False, False, False, True, False, False, True))
        ' Basic (bit 0) + Pro (bit 2) + Codec1080 (bit 8) + IsTrialLicense (bit 11)
        Assert.Contains("(modules 2309)", ex.Message)
    End Sub
End Class
