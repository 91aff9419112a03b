' Tells the Windows shell through Shell32 that file associations changed, which makes the desktop
' and Explorer reload their icons.
Imports System.Runtime.InteropServices

Module Desktop_aktualisieren
    Public Class WinApi
        Private Enum Flags
            SHCNE_ASSOCCHANGED = &H8000000
            SHCNF_IDLIST = &H0
        End Enum
        Public Shared Sub RefreshDesktop()
            ' Both item arguments are zero because this event names no particular item.
            SHChangeNotify(Flags.SHCNE_ASSOCCHANGED, Flags.SHCNF_IDLIST, 0, 0)
        End Sub
        <DllImport("Shell32.dll", EntryPoint:="SHChangeNotify", CharSet:=CharSet.Auto)>
        Private Shared Sub SHChangeNotify(wEventID As Integer, uFlags As Integer, dwItem1 As Integer, dwItem2 As Integer)
        End Sub
    End Class
End Module
