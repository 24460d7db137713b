' Windows form that configures and runs the upload of purchase invoices. It reads settings from an
' INI file, gets the day's purchases as JSON from an external component, posts them to a web
' endpoint and records the posted invoices in a local SQLite table. It can be started by hand or
' by a scheduled task that it registers itself. That task passes "/post", so Load sends at once
' and exits. Sends started by hand run on a background worker: it first saves and rereads the
' settings on the UI thread, then calls SendFile, which calls SaveLastComp only after a successful
' POST.
Imports System.Data.SQLite
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.IO
Imports Newtonsoft.Json
Imports ComprasPOST.PdvOrders_Structures
Imports Microsoft.Win32.TaskScheduler
Imports System.Text
Imports System.Reflection

Public Class FrmCompras

    ''' <summary>
    ''' One scheduler connection shared by List_task, Create_task and the label double-click
    ''' handler.
    ''' </summary>
    Private ts As New TaskService
    ''' <summary>
    ''' Name under which Create_task registers the task and which List_task looks for in the root
    ''' folder.
    ''' </summary>
    Private strNombreTarea As String = "ComprasPOST"
    Private taskStartTime As Date
    Private mBolTrans As Boolean

    ''' <summary>
    ''' Delegates used to re-enter AddToTxbTask and TxbTaskClear on the UI thread when they are
    ''' called from the background worker.
    ''' </summary>
    Public Delegate Sub AddToTxbTaskInvoke(ByVal str As String)
    Public Delegate Sub TxbTaskClearInvoke()

    Private Sub FrmCompras_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RunningSystem = "Compras"
        Dim strMessage As String = String.Empty
        Dim StrTaskData As String = String.Empty
        Dim I As Integer

        ' Default interval, in minutes, for a newly created scheduled task.
        NUpDw.Value = 10
        TxbTaskClear()

        If ReadIniFile(mPathINIFile) Then
            strMessage = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " - " & "Datos leidos correctamente."
            ' Create_task registers the task with the argument "/post", which matches this prefix,
            ' so a scheduled launch sends once and asks the application to exit instead of waiting
            ' for the user.
            For I = 0 To Environment.GetCommandLineArgs.Count - 1
                If Environment.GetCommandLineArgs(I).StartsWith("/p") Then
                    SendFile()
                    Application.Exit()
                End If
            Next
            TxbAño.Text = Date.Now.Year.ToString
            TxbSucursal.Text = mStrEstablecimiento
            TxbSvrSql.Text = mStrOpeSvrSQL
            TxbUri.Text = mStrUriCompras
            TxbToken.Text = mStrTokenCompras
            TxbSvrLic.Text = mStrOpeLic
            StrTaskData = List_task()
        Else
            WriteActivityLog("Error reading IniFile.", 2)
            MsgBox("Error leyendo configuracion!.")
            Me.Close()
        End If
        Dim strCurrentRunningApp = Assembly.GetExecutingAssembly().Location
        ' The shortcut goes in a SierraWebApi folder at the root of the system drive. With the
        ' system directory on C:, Path.Combine keeps the rooted path, GetPathRoot yields "C:\" and
        ' the file checked is C:\SierraWebApi\Compras_POST.lnk.
        If Not File.Exists(Path.GetPathRoot(Path.Combine("/", Environment.SystemDirectory)) & "SierraWebApi\Compras_POST.lnk") Then
            Call CreateShortCut(strCurrentRunningApp, Path.GetPathRoot(Path.Combine("/", Environment.SystemDirectory)) & "SierraWebApi\", "Compras_POST")
        End If
        ' A single call is used because AddToTxbTask replaces the text rather than appending to
        ' it.
        AddToTxbTask(strMessage & vbCrLf & StrTaskData)
    End Sub

    ''' <summary>
    ''' Returns a description of the first trigger of the task named strNombreTarea. If the root
    ''' folder has tasks but none matches, it returns a not-found message; if the folder has no
    ''' tasks, an empty string; and if the scheduler cannot be read, the exception message.
    ''' </summary>
    Public Function List_task() As String
        Dim TaskData As String
        Dim TaskFld As TaskFolder

        TaskData = String.Empty
        Try
            TaskFld = ts.GetFolder("\")
            For Each task In TaskFld.Tasks
                ' Exit For keeps a match from being overwritten by the not-found text of later
                ' tasks.
                If task.Name = strNombreTarea Then
                    TaskData = ("Datos de tarea programada: ( " & task.Definition.Triggers(0).ToString & " )")
                    Exit For
                Else
                    TaskData = ("Datos de tarea programada: ( No se encuentra tarea programada )")
                End If
            Next
        Catch ex As Exception
            TaskData = ex.Message
        End Try
        Return TaskData
    End Function

    Public Sub Create_task()
        Try
            ' With the value 10, the first run is ten minutes from now and then repeats every ten
            ' minutes. NUpDw allows 1 to 180.
            Dim minutos As Integer = CType(NUpDw.Value, Integer)
            taskStartTime = Date.Now.AddMinutes(minutos)
            ' create the task
            Dim td As TaskDefinition = ts.NewTask
            Dim strCurrentRunningApp = Assembly.GetExecutingAssembly().Location
            td.RegistrationInfo.Description = "Generacion y envio de tickets."

            Dim t As New TimeTrigger
            With t
                .Enabled = True
                .StartBoundary = Date.Now.AddMinutes(minutos)
            End With
            ' Repetition is set through the base Trigger type; without it the task would run only
            ' once, at the start boundary.
            With DirectCast(t, Trigger)
                .Repetition.Interval = TimeSpan.FromMinutes(minutos)
            End With
            td.Triggers.Add(t)

            ' Action
            td.Actions.Add(New ExecAction(strCurrentRunningApp, "/post", CurDir))
            td.Settings.Enabled = True
            td.Settings.WakeToRun = True
            ' A zero span means the task has no execution time limit, so a slow POST, up to the
            ' 160 second client timeout, is not cut short by the scheduler.
            td.Settings.ExecutionTimeLimit = New TimeSpan(0)
            ' Lets a run missed while the machine was off start as soon as possible; WakeToRun
            ' above lets the scheduler wake the machine for a run.
            td.Settings.StartWhenAvailable = True
            td.Settings.AllowDemandStart = True
            td.Principal.RunLevel = TaskRunLevel.Highest

            ts.RootFolder.RegisterTaskDefinition(strNombreTarea, td)
        Catch ex As Exception
            ' Registration errors reach the user only through this message box, not the activity
            ' log.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub BtnCrear_Click(sender As Object, e As EventArgs) Handles BtnCrear.Click
        TxbTaskClear()
        Create_task()
        ' Lists the task again, so the box shows the trigger just registered, or the not-found
        ' text if registration failed.
        AddToTxbTask(List_task())

    End Sub

    Private Sub Label29_DoubleClick(sender As Object, e As EventArgs) Handles Label29.DoubleClick
        'Ejecuta programador de tareas.
        ts.StartSystemTaskSchedulerManager()
    End Sub


    Private Sub BtnSend_Click(sender As Object, e As EventArgs) Handles BtnSend.Click
        ' Marks a send started by hand, so SaveLastComp uses an explicit transaction. A click
        ' while the worker is busy only sets the flag and starts nothing.
        mBolTrans = True
        If Not BGWCompras.IsBusy Then
            BGWCompras.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread for sends started by hand and on the UI thread during Load for
    ''' scheduled ones. Its form output therefore goes only through AddToTxbTask and TxbTaskClear,
    ''' and the .Result calls below block whichever thread called it until the HTTP exchange ends.
    ''' </summary>
    Public Sub SendFile()
        Dim strMsg As String
        Dim strJsonComprasFileName As String = mPathAppDocs & "Data\compras.json"
        TxbTaskClear()
        Dim ocx As New SSierra_Dll.OpeCompras
        Dim jsonString As String = ocx.GenerateCompras("today")
        Dim compInt As ComprasInternal
        Directory.CreateDirectory(mPathAppDocs & "Data")
        Try
            Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
            ' The raw component output is kept on disk even when it turns out to be an error, and
            ' a failed write is logged without stopping the send.
            Using sink As New System.IO.StreamWriter(mPathAppDocs & "Data\comprasInternal.json", False, utf8WithoutBom)
                sink.Write(jsonString)
            End Using
        Catch ex As Exception
            WriteActivityLog("No se puede grabar archivo comprasInternal.json - " & ex.Message, 2, ex)
        End Try
        ' Only comprasResponse is sent. The status, msg, lastRun and facturas values stay internal
        ' and drive the branches below and SaveLastComp.
        compInt = JsonConvert.DeserializeObject(Of ComprasInternal)(jsonString)
        If compInt.status = "200" Then
            Try
                Dim compras As String = JsonConvert.SerializeObject(compInt.comprasResponse, Formatting.Indented)
                Try
                    Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
                    Using sink As New System.IO.StreamWriter(strJsonComprasFileName, False, utf8WithoutBom)
                        sink.Write(compras)
                    End Using
                Catch ex As Exception
                    WriteActivityLog("No se puede grabar archivo compras.json - " & ex.Message, 2, ex)
                End Try
                ' A zero count means nothing is new since the last recorded run, so no request is
                ' made and lastRun is not saved.
                If compInt.lastRun.lastCount > 0 Then
                    'Agrego Content
                    Dim bytesPost As Integer
                    bytesPost = compras.Length
                    Dim httpContent As New StringContent(compras, Encoding.UTF8, "application/json")
                    'Seteo Headers del Client
                    Dim newClient As HttpClient = New HttpClient()
                    newClient.DefaultRequestHeaders.Accept.Clear()
                    newClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                    newClient.Timeout = New System.TimeSpan(0, 0, 160)

                    If mBolTokenMandala Then
                        ' Puts the key in the path instead of a header: a URI ending in /compras/
                        ' becomes /compras/X-API-KEY/ followed by the token. The result is written
                        ' back to the shared mStrUriCompras, and the path started by hand rereads
                        ' it from the INI file through SaveIni before each send.
                        mStrUriCompras = mStrUriCompras.TrimEnd("/") + "/X-API-KEY/" + mStrTokenCompras
                    End If
                    Dim response As HttpResponseMessage = newClient.PostAsync(New Uri(mStrUriCompras), httpContent).Result
                    If response.IsSuccessStatusCode Then
                        Dim result As String = response.Content.ReadAsStringAsync().Result
                        strMsg = "POSTED " & strJsonComprasFileName & ", " & bytesPost.ToString & " bytes. " & vbCrLf & result
                        WriteActivityLog(strMsg, 0)
                        ' Invoices are recorded locally only after the endpoint accepts them.
                        Call SaveLastComp(compInt)
                    Else
                        Dim strRequest As String = response.RequestMessage.ToString
                        If Not String.IsNullOrEmpty(mStrTokenCompras) Then
                            ' The request text can carry the token in its URI, so the token is
                            ' masked before logging.
                            strRequest = strRequest.Replace(mStrTokenCompras, "***")
                        End If
                        strMsg = "Error POSTING file: " & strJsonComprasFileName & " - " & response.StatusCode.ToString & " - " & strRequest
                        WriteActivityLog(strMsg, 2)
                    End If
                    response.Dispose()
                    httpContent.Dispose()
                    newClient.Dispose()
                Else
                    strMsg = "No hay nuevas compras!"
                    WriteActivityLog(strMsg, 0)
                End If
            Catch ex As Exception
                strMsg = "Error: " & ex.Message
                WriteActivityLog(strMsg, 2, ex)
            End Try
        Else
            strMsg = "Error Generating file: " & strJsonComprasFileName & " - " & compInt.status & " - " & compInt.msg
            WriteActivityLog(strMsg, 2)
        End If
        AddToTxbTask(strMsg)
        mTicketDate = False
    End Sub

    ''' <summary>
    ''' Copies the trimmed text boxes into the shared settings, writes them to the INI file and
    ''' reads it back, so the values in use are the ones the file actually holds. Each message stays
    ''' empty if its step fails.
    ''' </summary>
    Sub SaveIni()
        TxbTaskClear()
        mStrEstablecimiento = TxbSucursal.Text.Trim
        mStrOpeSvrSQL = TxbSvrSql.Text.Trim
        mStrUriCompras = TxbUri.Text.Trim
        mStrTokenCompras = TxbToken.Text.Trim
        mStrOpeLic = TxbSvrLic.Text.Trim
        Dim strMessage1 As String = String.Empty
        Dim strMessage2 As String = String.Empty
        If SaveIniFile(mPathINIFile) Then
            strMessage1 = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " - " & "Datos grabados correctamente."
        End If
        If ReadIniFile(mPathINIFile) Then
            strMessage2 = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " - " & "Datos leidos correctamente."
        End If
        AddToTxbTask(strMessage1 & vbCrLf & strMessage2)

    End Sub
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        SaveIni()
    End Sub

    ''' <summary>
    ''' Appends one row per invoice to the compras table, creating the table on first use, then
    ''' stores lastRun through SaveLastRun. An exception anywhere skips SaveLastRun, but the row
    ''' count and elapsed time are still logged.
    ''' </summary>
    Public Sub SaveLastComp(ByVal compInt As ComprasInternal)
        Dim sw = New System.Diagnostics.Stopwatch() : Dim lngRows As Integer
        Try
            Dim lastRun As lastRun_Data = compInt.lastRun
            ' Every row gets the branch from the response, not from the individual invoice.
            Dim sucursal As String = compInt.comprasResponse.sucursal
            Dim facturas As List(Of facturaData) = compInt.facturas
            Dim compSql As String = "INSERT INTO compras
(sucursal, factura, fecha, subTotal, iva, total) VALUES (@sucursal, @factura, @fecha, @subTotal, @iva, @total);"
            lngRows = 0
            sw.Start() 'Calculo performance.
            Using cn As New SQLiteConnection(mStrSQLiteConnString)
                Using cmd As New SQLiteCommand(compSql, cn)
                    cn.Open()
                    Using create As New SQLiteCommand("CREATE TABLE IF NOT EXISTS compras (sucursal TEXT, factura TEXT, fecha TEXT, subTotal NUMERIC, iva NUMERIC, total NUMERIC)", cn)
                        create.ExecuteNonQuery()
                    End Using
                    If mBolTrans Then
                        Using trans = cn.BeginTransaction()
                            For Each comp In facturas
                                ' The same command is reused, so its parameters are cleared and
                                ' rebuilt for each invoice.
                                cmd.Parameters.Clear()
                                ' Parameters
                                cmd.Parameters.Add("@sucursal", DbType.String)
                                cmd.Parameters("@sucursal").Value = sucursal
                                cmd.Parameters.Add("@factura", DbType.String)
                                cmd.Parameters("@factura").Value = comp.folio
                                cmd.Parameters.Add("@fecha", DbType.String)
                                cmd.Parameters("@fecha").Value = comp.fecha
                                cmd.Parameters.Add("@subTotal", DbType.Decimal)
                                cmd.Parameters("@subTotal").Value = comp.subtotal
                                cmd.Parameters.Add("@iva", DbType.Decimal)
                                cmd.Parameters("@iva").Value = comp.iva
                                cmd.Parameters.Add("@total", DbType.Decimal)
                                cmd.Parameters("@total").Value = comp.total

                                ' Execute
                                cmd.ExecuteNonQuery()
                                lngRows += 1 'Incremento la cantidad de registros, para el performance.
                            Next
                            ' Rows are kept only at commit. An exception before it leaves the
                            ' Using block, and the uncommitted transaction is rolled back on
                            ' dispose, so none of the batch is stored.
                            trans.Commit()

                        End Using
                    Else
                        'Si no uso la transaccion, pero pongo estas sentencias lleva casi lo mismo, unos 0,03 seg.
                        prepareConnectionForBulkInsert(cn)
                        ' Without a transaction each insert commits on its own, so a failure part
                        ' way through keeps the rows already inserted.
                        For Each comp In facturas
                            cmd.Parameters.Clear()
                            ' Parameters
                            cmd.Parameters.Add("@sucursal", DbType.String)
                            cmd.Parameters("@sucursal").Value = sucursal
                            cmd.Parameters.Add("@factura", DbType.String)
                            cmd.Parameters("@factura").Value = comp.folio
                            cmd.Parameters.Add("@fecha", DbType.String)
                            cmd.Parameters("@fecha").Value = comp.fecha
                            cmd.Parameters.Add("@subTotal", DbType.Decimal)
                            cmd.Parameters("@subTotal").Value = comp.subtotal
                            cmd.Parameters.Add("@iva", DbType.Decimal)
                            cmd.Parameters("@iva").Value = comp.iva
                            cmd.Parameters.Add("@total", DbType.Decimal)
                            cmd.Parameters("@total").Value = comp.total

                            ' Execute
                            cmd.ExecuteNonQuery()
                            lngRows += 1 'Incremento la cantidad de registros, para el performance.
                        Next
                    End If
                    cn.Close()
                End Using
            End Using
            ' The log line below divides ElapsedMilliseconds by 1000 with floating-point division,
            ' so 30 ms is logged as 0.03.
            sw.Stop()
            'Save lastRun data.
            SaveLastRun(lastRun)
        Catch ex As Exception
            WriteActivityLog("Guardando facturas - " & ex.Message, 2, ex)
        End Try
        'actualizo archivo performance.
        WriteActivityLog("Registros: " & lngRows & ", Tiempo: " & sw.ElapsedMilliseconds / 1000, 0)

    End Sub

    Private Sub prepareConnectionForBulkInsert(ByVal cn As SQLiteConnection)
        Dim objCmd As SQLiteCommand
        ' Avoid writing confirmations after each sql statement
        objCmd = New SQLiteCommand("PRAGMA synchronous=OFF", cn)
        objCmd.ExecuteNonQuery()
        objCmd.Dispose()
        ' Avoid counting rows
        objCmd = New SQLiteCommand("PRAGMA count_changes=OFF", cn)
        objCmd.ExecuteNonQuery()
        objCmd.Dispose()
        ' Keep journal in memory
        objCmd = New SQLiteCommand("PRAGMA journal_mode=MEMORY", cn)
        objCmd.ExecuteNonQuery()
        objCmd.Dispose()
        ' Keep temp tables in memory
        objCmd = New SQLiteCommand("PRAGMA temp_store=MEMORY", cn)
        objCmd.ExecuteNonQuery()
        objCmd.Dispose()
    End Sub

    Private Sub BGWCompras_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BGWCompras.DoWork
        ' The settings are saved and read back first, on the UI thread that owns the text boxes, so
        ' the send uses the values currently in them.
        Call Me.Invoke(New MethodInvoker(AddressOf SaveIni))
        Call SendFile()
    End Sub

    ''' <summary>
    ''' Replaces the whole box text with the message prefixed by the time. Called from another
    ''' thread, it queues itself on the UI thread with BeginInvoke and returns without waiting.
    ''' </summary>
    Public Sub AddToTxbTask(ByVal str As String)
        If Me.TxbTask.InvokeRequired Then
            Dim d As New AddToTxbTaskInvoke(AddressOf AddToTxbTask)
            Me.TxbTask.BeginInvoke(d, New Object() {str})
        Else
            str = Date.Now.ToString("HH:mm:ss") & " - " & str
            TxbTask.Text = str
        End If
    End Sub

    ''' <summary>
    ''' Clears the box the same way. Calls queued from one thread run in order, so a clear followed
    ''' by a message leaves only the message.
    ''' </summary>
    Public Sub TxbTaskClear()
        If Me.TxbTask.InvokeRequired Then
            Dim d As New TxbTaskClearInvoke(AddressOf TxbTaskClear)
            Me.TxbTask.BeginInvoke(d)
        Else
            TxbTask.Clear()
        End If
    End Sub
    ' Create a shortcut
    Function CreateShortCut(ByVal TargetName As String,
                            ByVal ShortCutPath As String,
                            ByVal ShortCutName As String) As Boolean
        Try
            Dim shell, shortcut

            ' Late-bound COM call to the Windows Script Host shell, whose shortcut object writes
            ' the .lnk file when Save is called.
            shell = CreateObject("WScript.Shell")
            shortcut = shell.CreateShortcut(ShortCutPath & ShortCutName & ".lnk")

            shortcut.WorkingDirectory = Path.GetDirectoryName(TargetName)
            shortcut.TargetPath = TargetName
            ' The ", 0" suffix selects the first icon embedded in the target executable.
            shortcut.IconLocation = TargetName & ", 0"
            shortcut.WindowStyle = 1 '(Normal window)

            shortcut.Save()

        Catch ex As Exception
            ' Any COM or file error is reported only as False, and Load ignores the result.
            Return False
        End Try
        Return True
    End Function
End Class
