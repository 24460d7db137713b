' Stand-in for the WScript.Shell COM object, which is not to be had here: CreateObject("WScript.Shell")
' finds this class by its ProgId. CreateShortcut(path).Save writes the shortcut as a text file of
' its fields, not as Windows' binary .lnk format, and fails when the folder is missing.
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WshShell
    Public Function CreateShortcut(ByVal pathLink As String) As WshShortcut
        Return New WshShortcut With {.FullName = pathLink}
    End Function
End Class

Public Class WshShortcut
    Public Property FullName As String
    Public Property TargetPath As String
    Public Property WorkingDirectory As String
    Public Property IconLocation As String
    Public Property WindowStyle As Integer

    Public Sub Save()
        File.WriteAllLines(FullName, {"[Shortcut]", "TargetPath=" & TargetPath, "WorkingDirectory=" & WorkingDirectory,
            "IconLocation=" & IconLocation, "WindowStyle=" & WindowStyle})
    End Sub
End Class
