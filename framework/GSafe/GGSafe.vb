'----------------------------------------------------------------------------------------------
' GGSafe : the services this installation is licensed for. The store is the section
' [Services] of <G7Path>\GSafe.INI (service key=label); a service whose key is not there is not
' licensed.
'----------------------------------------------------------------------------------------------
Public Class GGSafe

    ' Fills Service when the service key is in the store
    Public Function FindService(ByRef Key As GBString, ByRef Service As GService) As Boolean
        Dim GB As GGBasic = (New GBGlobal).GB
        Dim Store As New GConfig
        Dim Label As String = ""
        If Not Store.Init(GB.ConcatDirectoryFile(GB.G7Path, "GSafe.INI")) OrElse Not Store.ReadString("Services", Key.Value, "", Label, False) Then Return False
        Service.Code.Value = Key.Value
        Service.Label.Value = Label
        Return True
    End Function
End Class

Public Class GService
    Public Code As New GBString
    Public Label As New GBString
End Class
