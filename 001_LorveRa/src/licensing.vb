Module licensing
    ''' <summary>
    ''' The licence step of AnalyseForm.New, after 003's Command.OnStartup, over the license*.xml
    ''' and request*.xml files beside this program (AnalyseForm.getLicenseFile). With neither the
    ''' level is 0; a request or a licence file leaves it at -2, unverified, since the verifier
    ''' (003's VerifyLicense, with its keys) is not part of this program. firstUse is 003's first
    ''' pass, which has no older install folder to copy from here.
    ''' </summary>
    Function initLicensing(ByVal firstUse As Boolean) As Boolean
        ZentaDex.Command.licenseFile = AnalyseForm.getLicenseFile("license")
        ZentaDex.Command.requestFile = AnalyseForm.getLicenseFile("request")
        If ZentaDex.Command.licenseFile = "False" AndAlso ZentaDex.Command.requestFile = "False" Then
            ZentaDex.Command.authlevel = 0
        Else
            ZentaDex.Command.authlevel = -2
        End If
        Return True
    End Function
End Module
