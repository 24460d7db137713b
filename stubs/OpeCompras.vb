' Stand-in for the maker's SSierra_Dll library, which is not to be had. The operations database
' (SQL Server) is a SQLite file here: OpeSvrSQL names it, relative to the program folder, and its
' schema is Operaciones.sql beside this file.
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace SSierra_Dll

    Public Class OpeCompras

        ''' <summary>
        ''' The purchases of the day ("today" or a date) newer than the last run kept in Data\lastRun.json,
        ''' as JSON: status "200" with lastCount purchases found, or status "500" with the error's message.
        ''' </summary>
        Public Function GenerateCompras(ByVal fecha As String) As String
            Dim programFolder As String = AppDomain.CurrentDomain.BaseDirectory
            Try
                Dim ini As String = File.ReadAllText(Path.Combine(programFolder, "ComprasPOST.ini"))
                Dim sucursal As String = IniValue(ini, "Establecimiento")
                Dim lastRunFile As String = Path.Combine(programFolder, "Data", "lastRun.json")
                Dim lastId As Long = If(File.Exists(lastRunFile), CLng(JObject.Parse(File.ReadAllText(lastRunFile))("lastId")), 0)
                Dim dia As Date = If(fecha = "today", Date.Today, Date.Parse(fecha))
                Dim facturas As New List(Of Object)
                Dim dbFile As String = Path.Combine(programFolder, IniValue(ini, "OpeSvrSQL"))
                Using cn As New SQLiteConnection("Data Source=" & dbFile & ";FailIfMissing=True")
                    cn.Open()
                    Using cmd As New SQLiteCommand("SELECT id, folio, fecha, subtotal, iva, total FROM compras " &
                                                   "WHERE date(fecha) = @dia AND id > @lastId ORDER BY id", cn)
                        cmd.Parameters.AddWithValue("@dia", dia.ToString("yyyy-MM-dd"))
                        cmd.Parameters.AddWithValue("@lastId", lastId)
                        Using rd = cmd.ExecuteReader()
                            While rd.Read()
                                lastId = rd.GetInt64(0)
                                facturas.Add(New With {.folio = rd.GetString(1), .fecha = rd.GetString(2),
                                    .subtotal = rd.GetDecimal(3), .iva = rd.GetDecimal(4), .total = rd.GetDecimal(5)})
                            End While
                        End Using
                    End Using
                End Using
                Return JsonConvert.SerializeObject(New With {.status = "200", .msg = "",
                    .comprasResponse = New With {.sucursal = sucursal, .compras = facturas},
                    .lastRun = New With {.lastCount = facturas.Count, .lastId = lastId}, .facturas = facturas})
            Catch ex As Exception
                Return JsonConvert.SerializeObject(New With {.status = "500", .msg = ex.Message})
            End Try
        End Function

        Private Shared Function IniValue(ByVal ini As String, ByVal key As String) As String
            Return Regex.Match(ini, "^\s*" & key & "\s*=(.*)$", RegexOptions.Multiline).Groups(1).Value.Trim
        End Function
    End Class
End Namespace
