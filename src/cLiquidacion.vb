Namespace reportetiendas
    ''' <summary>
    ''' One settlement coupon of a policy, as Procedimientos.LlenaLiquidaciones fills it and
    ''' LlenaMatriz_SP_de_Liquidacion reads it back.
    ''' </summary>
    Public Class cLiquidacion
        ''' <summary>
        ''' Every property is plain text with no checks, so amounts and dates keep whatever format
        ''' the source page gave them. A property that is never set stays Nothing rather than an
        ''' empty string.
        ''' </summary>
        Public Property NroPoliza As String
        ''' <summary>
        ''' FecIni, FecFin and FechaVencimiento are strings too, so nothing in this class ensures
        ''' that they parse as dates; any date check has to happen before the values are stored.
        ''' </summary>
        Public Property FecIni As String
        Public Property FecFin As String
        Public Property Prima As String
        Public Property LIQ As String
        Public Property Moneda As String
        Public Property TieneEmision As String
        Public Property FileName As String
        Public Property Cliente As String
        Public Property TipoDocuento As String
        Public Property Ramo As String
        Public Property CIA As String
        Public Property Financiado As String
        Public Property Inicial As String
        Public Property NroCupon As String
        Public Property Importeprimeraletra As String
        Public Property FechaVencimiento As String
        Public Property SumaAsegurada As String
        Public Property OBS As String
        Public Property Interes As String
        Public Property PrimaTotal As String
    End Class
End Namespace
