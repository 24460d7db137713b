Imports System.IO
Imports System.Data.SQLite
Imports Microsoft.Win32.TaskScheduler
Imports Newtonsoft.Json.Linq
Imports Xunit

' Each test runs FrmCompras in the test's own program folder (the output folder, as the exe's),
' with ComprasPOST.ini, Operaciones.db and the API stand-in on 127.0.0.1.
Public Class FrmComprasTests
    Implements IDisposable

    ''' <summary>
    ''' The test output folder serves as the program folder, so the settings, the log and Data are
    ''' the ones the form itself uses.
    ''' </summary>
    Private Shared ReadOnly carpeta As String = mPathAppDocs
    Private Const UriApi As String = "http://127.0.0.1:18080/api/compras"
    Private Const UriApiConClave As String = "http://127.0.0.1:18081/api/compras"
    Private ReadOnly frm As New FrmCompras

    Shared Sub New()
        ComprasApi.Program.Start("http://127.0.0.1:18080/", "")
        ComprasApi.Program.Start("http://127.0.0.1:18081/", "clave")
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts with no Data folder, no log
    ''' and an Operaciones.db rebuilt empty from Operaciones.sql beside the exe.
    ''' </summary>
    Public Sub New()
        If Directory.Exists(carpeta & "Data") Then Directory.Delete(carpeta & "Data", True)
        File.Delete(carpeta & "ActivityLog.txt")
        File.Delete(carpeta & "Operaciones.db")
        Using cn As New SQLiteConnection("Data Source=" & carpeta & "Operaciones.db")
            cn.Open()
            Call New SQLiteCommand(File.ReadAllText(carpeta & "Operaciones.sql"), cn).ExecuteNonQuery()
        End Using
        ' This only writes the settings file; tests that call SendFile without showing the form
        ' first load it into the globals with ReadIniFile.
        EscribirIni(UriApi, "", "0")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Dispose()
    End Sub

    Private Shared Sub EscribirIni(uri As String, token As String, mandala As String)
        File.WriteAllLines(mPathINIFile, {"[Compras]", "Establecimiento=07", "OpeSvrSQL=Operaciones.db",
            "UriCompras=" & uri, "TokenCompras=" & token, "OpeLic=LIC1", "TokenMandala=" & mandala})
    End Sub

    ''' <summary>
    ''' Each purchase is dated now, so the stub's GenerateCompras for "today" matches it through
    ''' SQLite's date(). The id comes from the table, so later inserts get larger ids than earlier
    ''' ones.
    ''' </summary>
    Private Shared Sub AgregarCompras(ParamArray folios As String())
        Using cn As New SQLiteConnection("Data Source=" & carpeta & "Operaciones.db")
            cn.Open()
            For Each folio In folios
                Dim cmd As New SQLiteCommand("INSERT INTO compras (folio, fecha, subtotal, iva, total) VALUES (@folio, @fecha, 100, 16, 116)", cn)
                cmd.Parameters.AddWithValue("@folio", folio)
                cmd.Parameters.AddWithValue("@fecha", Date.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Data\Compras.db only appears once something has been stored, so a missing file counts as 0
    ''' rows.
    ''' </summary>
    Private Shared Function Guardadas() As Long
        If Not File.Exists(Path.Combine(carpeta, "Data", "Compras.db")) Then Return 0
        Using cn As New SQLiteConnection(mStrSQLiteConnString)
            cn.Open()
            Return CLng(New SQLiteCommand("SELECT COUNT(*) FROM compras", cn).ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Counts the purchases in the last compras.json written, that is, in the last body that was
    ''' sent.
    ''' </summary>
    Private Shared Function Enviadas() As Integer
        Return CType(JObject.Parse(File.ReadAllText(Path.Combine(carpeta, "Data", "compras.json")))("compras"), JArray).Count
    End Function

    ''' <summary>
    ''' Searches nested containers too. A misspelt name makes the (0) index throw instead of
    ''' returning Nothing.
    ''' </summary>
    Private Function Ctl(Of T As Control)(name As String) As T
        Return CType(frm.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' TxbTask is the box where the form writes its messages, so tests read outcomes from it.
    ''' </summary>
    Private Function Caja() As String
        Return Ctl(Of TextBox)("TxbTask").Text
    End Function

    <Fact>
    Public Sub Start_FillsFieldsFromSettings()
        frm.Show()
        Assert.Equal("07", Ctl(Of TextBox)("TxbSucursal").Text)
        Assert.Equal(Date.Now.Year.ToString, Ctl(Of TextBox)("TxbAño").Text)
        Assert.Equal("Operaciones.db", Ctl(Of TextBox)("TxbSvrSql").Text)
        Assert.Equal(UriApi, Ctl(Of TextBox)("TxbUri").Text)
        Assert.Equal("LIC1", Ctl(Of TextBox)("TxbSvrLic").Text)
        Assert.Contains("Datos leidos correctamente.", Caja())
    End Sub

    <Fact>
    Public Sub ReadIniFile_FailsOnMissingFile()
        Assert.False(ReadIniFile(carpeta & "NoExiste.ini"))
        Assert.Contains("ReadIniFile", File.ReadAllText(carpeta & "ActivityLog.txt"))
    End Sub

    <Fact>
    Public Sub Grabar_SavesTrimmedFieldsAndReadsThemBack()
        frm.Show()
        Ctl(Of TextBox)("TxbSucursal").Text = " 09 "
        Ctl(Of TextBox)("TxbToken").Text = "  abc  "
        Ctl(Of Button)("BtnSave").PerformClick()
        Dim ini = File.ReadAllLines(mPathINIFile)
        Assert.Contains("Establecimiento=09", ini)
        Assert.Contains("TokenCompras=abc", ini)
        Assert.Contains("UriCompras=" & UriApi, ini)
        Assert.Equal("09", mStrEstablecimiento)
        Assert.Contains("Datos grabados correctamente.", Caja())
        Assert.Contains("Datos leidos correctamente.", Caja())
    End Sub

    <Fact>
    Public Sub CrearTarea_RegistersTaskEveryNMinutesWithPost()
        frm.Show()
        Ctl(Of NumericUpDown)("NUpDw").Value = 5
        Dim antes = Date.Now
        Ctl(Of Button)("BtnCrear").PerformClick()
        Dim tarea = New TaskService().GetFolder("\").Tasks.Single(Function(t) t.Name = "ComprasPOST")
        Dim disparador = tarea.Definition.Triggers(0)
        ' The trigger should start five minutes after the click, so the bounds are five minutes
        ' after the times taken just before and just after it.
        Assert.InRange(disparador.StartBoundary, antes.AddMinutes(5), Date.Now.AddMinutes(5))
        Assert.Equal(TimeSpan.FromMinutes(5), disparador.Repetition.Interval)
        Assert.Equal("/post", tarea.Definition.Actions(0).Arguments)
        Assert.Equal(GetType(FrmCompras).Assembly.Location, tarea.Definition.Actions(0).Path)
        Assert.Contains("Datos de tarea programada: ( " & disparador.ToString & " )", Caja())
    End Sub

    <Fact>
    Public Sub CreateShortCut_WritesLinkOrReturnsFalse()
        Dim destino = Path.Combine(carpeta, "Data") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(destino)
        Assert.True(frm.CreateShortCut("/opt/app/ComprasPOST.exe", destino, "Compras_POST"))
        Assert.Contains("TargetPath=/opt/app/ComprasPOST.exe", File.ReadAllLines(destino & "Compras_POST.lnk"))
        Assert.False(frm.CreateShortCut("/opt/app/ComprasPOST.exe", destino & "NoExiste" & Path.DirectorySeparatorChar, "Compras_POST"))
    End Sub

    <Fact>
    Public Sub BtnSend_PostsAndStoresInTransaction()
        AgregarCompras("F-1", "F-2")
        frm.Show()
        Ctl(Of Button)("BtnSend").PerformClick()
        ' The send finishes after PerformClick returns, so the test pumps messages with DoEvents
        ' for up to 30 s, until "POSTED" appears.
        Dim limite = Date.Now.AddSeconds(30)
        While Not Caja().Contains("POSTED") AndAlso Date.Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.Contains("""compras"":2", Caja())
        Assert.True(File.Exists(Path.Combine(carpeta, "Data", "comprasInternal.json")))
        Assert.Equal(2, Enviadas())
        Assert.Equal(2, Guardadas())
        Assert.Contains("Registros: 2", File.ReadAllText(carpeta & "ActivityLog.txt"))
    End Sub

    <Fact>
    Public Sub SendFile_AsPost_StoresThenSendsOnlyNewerPurchases()
        Assert.True(ReadIniFile(mPathINIFile))
        AgregarCompras("F-1", "F-2")
        ' The first send stores F-1 and F-2. The second finds nothing newer than the saved lastId.
        ' After F-3 is added, the third sends only F-3 (1 sent) and the store grows to 3.
        frm.SendFile()
        Assert.Equal(2, Guardadas())
        frm.SendFile()
        Assert.Contains("No hay nuevas compras!", Caja())
        AgregarCompras("F-3")
        frm.SendFile()
        Assert.Equal(1, Enviadas())
        Assert.Equal(3, Guardadas())
    End Sub

    <Fact>
    Public Sub SendFile_RefusedPost_StoresNothingAndMasksToken()
        ' This uses the keyed server with the wrong token and TokenMandala=1, so the post is
        ' refused with 401.
        EscribirIni(UriApiConClave, "malo", "1")
        Assert.True(ReadIniFile(mPathINIFile))
        AgregarCompras("F-1")
        frm.SendFile()
        Assert.Contains("Error POSTING file", Caja())
        Assert.Equal(0, Guardadas())
        Dim log = File.ReadAllText(carpeta & "ActivityLog.txt")
        ' The log must show the key path with the token masked and never the token itself.
        Assert.Contains("X-API-KEY/***", log)
        Assert.DoesNotContain("malo", log)
        ' The last run stayed: with the right key the same purchase is sent again.
        EscribirIni(UriApiConClave, "clave", "1")
        Assert.True(ReadIniFile(mPathINIFile))
        frm.SendFile()
        ' Because nothing was stored and lastRun was not saved, F-1 is still newer than the last
        ' run and is sent on the retry.
        Assert.Equal(1, Guardadas())
    End Sub

    <Fact>
    Public Sub SendFile_ReportsGenerationAndPostErrors()
        ' An empty UriCompras makes the post itself fail. The check skips the first 11 characters
        ' of the box before looking for "Error: ".
        EscribirIni("", "", "0")
        Assert.True(ReadIniFile(mPathINIFile))
        AgregarCompras("F-1")
        frm.SendFile()
        Assert.StartsWith("Error: ", Caja().Substring(11))
        ' With the database gone, the stub's FailIfMissing connection throws, so it returns status
        ' 500 and the form reports a generation error.
        File.Delete(carpeta & "Operaciones.db")
        frm.SendFile()
        Assert.Contains("Error Generating file", Caja())
        Assert.Equal(0, Guardadas())
    End Sub
End Class
