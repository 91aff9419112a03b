' Stand-in for the Windows Script Host's WScript.Shell, with only what the updater calls. The
' special folders lie under the folders that Windows names in its environment variables (PUBLIC,
' USERPROFILE, ALLUSERSPROFILE, APPDATA); a shortcut is saved as plain text, one value a line.
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WshShell

    Public ReadOnly Property SpecialFolders(ByVal Name As String) As String
        Get
            Select Case Name
                Case "AllUsersDesktop"
                    Return Path.Combine(Environment.GetEnvironmentVariable("PUBLIC"), "Desktop")
                Case "Desktop"
                    Return Path.Combine(Environment.GetEnvironmentVariable("USERPROFILE"), "Desktop")
                Case "AllUsersStartmenu"
                    Return Path.Combine(Environment.GetEnvironmentVariable("ALLUSERSPROFILE"), "Start Menu")
                Case "Startmenu"
                    Return Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "Start Menu")
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public Function CreateShortcut(ByVal PathLink As String) As WshShortcut
        Return New WshShortcut(PathLink)
    End Function

End Class

Public Class WshShortcut
    Private ReadOnly mPfad As String
    Public Property TargetPath As String
    Public Property Arguments As String
    Public Property WindowStyle As Integer
    Public Property IconLocation As String
    Public Property Description As String

    Friend Sub New(ByVal pfad As String)
        mPfad = pfad
    End Sub

    Public Sub Save()
        File.WriteAllLines(mPfad.Replace("\", "/"), {"TargetPath=" & TargetPath, "Arguments=" & Arguments, "WindowStyle=" & WindowStyle,
                                                     "IconLocation=" & IconLocation, "Description=" & Description})
    End Sub
End Class
