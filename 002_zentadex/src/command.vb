' Process-wide settings live as shared fields on the command class, so any code can read or change
' them without creating an instance.
Imports System.IO
Imports Microsoft.Win32

Public Class command

    'Dim cmd's list of global vars.
    Public Shared arInstall As String = ""
    Public Shared arFamilies As String = ""
    Public Shared arIcons As String = ""
    Public Shared arData As String = ""
    ''' <summary>
    ''' This and the log folder both start as the current user's temp path, set when the class is
    ''' first used; the other path fields start empty until assigned.
    ''' </summary>
    Public Shared arTemp As String = Path.GetTempPath()
    Public Shared arLogfolder As String = Path.GetTempPath()
    Public Shared arHelpFile As String = ""
    Public Shared arSharedParsFile As String = ""
    Public Shared userSharedParsFile As String = ""
    Public Shared RevitVersion As String = "13"
    Public Shared arVer As String = "ZentaDex."
    Public Shared registryStore As String = "ZentaDex"
    Public Shared zentadexTab As String = "ZentaDex"
    Public Shared catsInitialised As Boolean = False
    ''' <summary>
    ''' Being Const, this name is fixed at compile time, unlike the shared fields.
    ''' </summary>
    Public Const tmpLPar As String = "TempLPar_ZentaDex"
    Public Shared UserInfo As String
    Public Shared revitUserName As String
    Public Shared ExcelSuffix As String = "unset"
    Public Shared authlevel As Integer
    Public Shared computerName As String
    Public Shared licenseFile As String
    Public Shared requestFile As String
    Public Shared borrowFile As String
    Public Shared borrowLockFile As String
    Public Shared netLicenseFolder As String
    Public Shared licenseExpiry As Date
    Public Shared dllVersion As String
    ''' <summary>
    ''' This two-dimensional array is Nothing until something assigns it.
    ''' </summary>
    Public Shared userAddins(,) As String

End Class
