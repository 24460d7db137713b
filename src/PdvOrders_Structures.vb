Namespace PdvOrders_Structures

    ''' <summary>What SSierra_Dll.OpeCompras.GenerateCompras returns.</summary>
    Public Class ComprasInternal
        Public Property status As String
        Public Property msg As String
        Public Property comprasResponse As comprasData
        Public Property lastRun As lastRun_Data
        Public Property facturas As List(Of facturaData)
    End Class

    ''' <summary>The body posted to the purchases API.</summary>
    Public Class comprasData
        Public Property sucursal As String
        Public Property compras As List(Of facturaData)
    End Class

    Public Class lastRun_Data
        Public Property lastCount As Integer
        ' Id of the newest purchase sent, in the operations database.
        Public Property lastId As Long
    End Class

    Public Class facturaData
        Public Property folio As String
        Public Property fecha As String
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
    End Class
End Namespace
