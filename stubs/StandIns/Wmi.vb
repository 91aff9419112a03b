' Stand-in for WMI, which GetObject cannot reach in this runtime: a module in the global namespace
' whose GetObject is found before Microsoft.VisualBasic's, handing back the registry provider
' StdRegProv, which writes Mono's registry.
Imports Microsoft.Win32

Public Module Wmi

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.EndsWith(":StdRegProv", StringComparison.OrdinalIgnoreCase) Then Return New StdRegProv
        Throw New Exception("Cannot create ActiveX component.")
    End Function

End Module

Public Class StdRegProv
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002

    Public Function SetStringValue(ByVal hDefKey As Integer, ByVal sSubKeyName As String, ByVal sValueName As String, ByVal sValue As String) As Integer
        If hDefKey <> HKEY_LOCAL_MACHINE Then Return 2
        Using schluessel = Registry.LocalMachine.CreateSubKey(sSubKeyName)
            schluessel.SetValue(sValueName, sValue)
        End Using
        Return 0
    End Function
End Class
