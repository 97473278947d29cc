''' <summary>
''' A setting that has a name and can be renamed, as ReNameForm shows and renames it.
''' </summary>
Public Interface ISettingNameOperation
    ReadOnly Property SettingName As String
    Function Rename(ByVal name As String) As Boolean
End Interface
