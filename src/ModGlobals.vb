Imports System.IO
Imports Newtonsoft.Json
Imports ComprasPOST.PdvOrders_Structures

Public Module ModGlobals

    Public RunningSystem As String
    ' The program folder, with its trailing separator: the settings file, the log and Data live here.
    Public mPathAppDocs As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
    Public mPathINIFile As String = mPathAppDocs & "ComprasPOST.ini"
    ' SQLite is native code: its path takes the platform's separator.
    Public mStrSQLiteConnString As String = "Data Source=" & Path.Combine(mPathAppDocs, "Data", "Compras.db")
    Public mStrEstablecimiento As String
    Public mStrOpeSvrSQL As String
    Public mStrUriCompras As String
    Public mStrTokenCompras As String
    Public mStrOpeLic As String
    Public mBolTokenMandala As Boolean
    Public mTicketDate As Boolean

    Private ReadOnly logLock As New Object

    ''' <summary>Reads the [Compras] settings; False when the file or one of its keys is missing.</summary>
    Public Function ReadIniFile(ByVal strPath As String) As Boolean
        Try
            Dim valores As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each linea In File.ReadAllLines(strPath)
                Dim I As Integer = linea.IndexOf("="c)
                If I > 0 Then valores(linea.Substring(0, I).Trim) = linea.Substring(I + 1).Trim
            Next
            mStrEstablecimiento = valores("Establecimiento")
            mStrOpeSvrSQL = valores("OpeSvrSQL")
            mStrUriCompras = valores("UriCompras")
            mStrTokenCompras = valores("TokenCompras")
            mStrOpeLic = valores("OpeLic")
            mBolTokenMandala = valores("TokenMandala") = "1"
            WriteActivityLog("Settings read: " & strPath, 0)
            Return True
        Catch ex As Exception
            WriteActivityLog("ReadIniFile - " & ex.Message, 2, ex)
            Return False
        End Try
    End Function

    Public Function SaveIniFile(ByVal strPath As String) As Boolean
        Try
            File.WriteAllLines(strPath, {"[Compras]",
                "Establecimiento=" & mStrEstablecimiento,
                "OpeSvrSQL=" & mStrOpeSvrSQL,
                "UriCompras=" & mStrUriCompras,
                "TokenCompras=" & mStrTokenCompras,
                "OpeLic=" & mStrOpeLic,
                "TokenMandala=" & If(mBolTokenMandala, "1", "0")})
            WriteActivityLog("Settings saved: " & strPath, 0)
            Return True
        Catch ex As Exception
            WriteActivityLog("SaveIniFile - " & ex.Message, 2, ex)
            Return False
        End Try
    End Function

    ''' <summary>Appends a line to ActivityLog.txt in the program folder. Level 0 info, 1 warning, 2 error.</summary>
    Public Sub WriteActivityLog(ByVal strMsg As String, ByVal level As Integer, Optional ByVal ex As Exception = Nothing)
        Dim linea As String = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " - " & RunningSystem & " - " &
            {"INFO", "WARN", "ERROR"}(level) & " - " & strMsg & If(ex Is Nothing, "", vbCrLf & ex.ToString)
        SyncLock logLock
            File.AppendAllText(mPathAppDocs & "ActivityLog.txt", linea & vbCrLf)
        End SyncLock
    End Sub

    ''' <summary>Keeps the last successful post in Data\lastRun.json, where the generator starts from.</summary>
    Public Sub SaveLastRun(ByVal lastRun As lastRun_Data)
        File.WriteAllText(Path.Combine(mPathAppDocs, "Data", "lastRun.json"), JsonConvert.SerializeObject(lastRun))
    End Sub
End Module
