' Holds one row of SAT invoice summary figures for a direction, CFDI type, regime, fiscal year and
' period: counts of cancelled, valid and total CFDIs, amounts, withheld taxes and transferred IVA
' and IEPS bases and taxes. Every count and amount is Nullable, so a missing figure stays distinct
' from zero. RegimenText turns a RegimenEnum member name into a readable label when it is set.
' Nested DBField and FormField pair every auto-implemented property, by identical member name,
' with a column and a caption; their first five constants match those of CLS_VisoresSATDataInfo.
Namespace EntityObjects
Public Class CLS_VisoresSATInfo

    Public Property Id As Integer
    Public Property FacturaDireccion As String
    Public Property CFDITipo As String
    Public Property Regimen As String
    Public Property Ejercicio As Integer
    Public Property Periodo As String
    ''' <summary>
    ''' Counts are Nullable(Of Integer): check HasValue before reading Value, which throws
    ''' InvalidOperationException when the count is Nothing.
    ''' </summary>
    Public Property Canceladas As Nullable(Of Integer)
    Public Property Vigentes As Nullable(Of Integer)
    Public Property CFDITotal As Nullable(Of Integer)
    Public Property IngresosCobradosSinImpuestos As Nullable(Of Double)
    Public Property ImportePagadoSinImpuesto As Nullable(Of Double)
    Public Property ImportePagado As Nullable(Of Double)
    Public Property Subtotal As Nullable(Of Double)
    Public Property Descuento As Nullable(Of Double)
    ''' <summary>
    ''' SubtotalNeto, like CFDITotal, RetenidoTotal and TrasladadoTotal, is stored, not computed in
    ''' this class; with Subtotal 1000 and Descuento 100, the caller must assign 900 itself.
    ''' </summary>
    Public Property SubtotalNeto As Nullable(Of Double)
    Public Property Total As Nullable(Of Double)
    Public Property RetenidoISR As Nullable(Of Double)
    Public Property RetenidoIVA As Nullable(Of Double)
    Public Property RetenidoIEPS As Nullable(Of Double)
    Public Property RetenidoTotal As Nullable(Of Double)
    Public Property TrasladadoIVABaseNoObjeto As Nullable(Of Double)
    Public Property TrasladadoIVABaseExento As Nullable(Of Double)
    Public Property TrasladadoIVABase0 As Nullable(Of Double)
    Public Property TrasladadoIVABase8 As Nullable(Of Double)
    Public Property TrasladadoIVABase16 As Nullable(Of Double)
    Public Property TrasladadoIVAImpuesto8 As Nullable(Of Double)
    Public Property TrasladadoIVAImpuesto16 As Nullable(Of Double)
    Public Property TrasladadoIVA As Nullable(Of Double)
    Public Property TrasladadoIEPSBase As Nullable(Of Double)
    Public Property TrasladadoIEPSImpuesto As Nullable(Of Double)
    Public Property TrasladadoTotal As Nullable(Of Double)


    ''' <summary>
    ''' Starts as Nothing and is written only by the RegimenText setter, so it holds Nothing or one
    ''' of three fixed labels.
    ''' </summary>
    Private _RegimenText As String
    Public Property RegimenText() As String
        Get
            Return _RegimenText
        End Get
        Set(value As String)
            If value = RegimenEnum.Todos.ToString Then
                _RegimenText = "Todos"
            End If
            If value = RegimenEnum.SinRegimenCFDIv33.ToString Then
                _RegimenText = "Sin regimen CFDI v 3.3"
            End If
            If value = RegimenEnum.GeneralLeyPersonasMorales.ToString Then
                _RegimenText = "General de Ley Personas Morales"
            End If

        End Set
    End Property

#Region "ENUMs"

    ''' <summary>
    ''' The setter of RegimenText compares against these member names, so renaming a member changes
    ''' which input strings it accepts.
    ''' </summary>
    Public Enum RegimenEnum
        Todos = 0
        GeneralLeyPersonasMorales = 2
        SinRegimenCFDIv33 = 3
    End Enum

    Public Enum OrigenSATEnum
        Clientes = 0
        Proveedores = 1
    End Enum

    ''' <summary>
    ''' This enum and FacturaDireccionEnum start at 1, so a variable of either type left at its
    ''' default holds 0, which is no named member; OrigenSATEnum does start at 0.
    ''' </summary>
    Public Enum CFDITipoEnum
        Ingreso = 1
        Egreso = 2
        Pago = 3
    End Enum

    Public Enum FacturaDireccionEnum
        Emitidas = 1
        Recibidas = 2
    End Enum

#End Region

#Region "Constantes"

    'Campos de Base de Datos
    Public Class DBField
        Public Const Id As String = "NUM_DOC"
        Public Const FacturaDireccion As String = "FACTURA_DIRECCION"
        Public Const CFDITipo As String = "CFDI_TIPO"
        Public Const Regimen As String = "REGIMEN"
        Public Const Ejercicio As String = "EJERCICIO"
        Public Const Periodo As String = "PERIODO"
        Public Const Canceladas As String = "CANCELADAS"
        Public Const Vigentes As String = "VIGENTES"
        Public Const CFDITotal As String = "CFDI_TOTAL"
        Public Const IngresosCobradosSinImpuestos As String = "INGRESOS_COBRADOS_SIN_IMPUESTOS"
        ''' <summary>
        ''' The column ends in _IMPUESTOS although the member name is singular, so the column must
        ''' be taken from this constant, not built from the property name.
        ''' </summary>
        Public Const ImportePagadoSinImpuesto As String = "IMPORTE_PAGADO_SIN_IMPUESTOS"
        Public Const ImportePagado As String = "IMPORTE_PAGADO"
        Public Const Subtotal As String = "SUBTOTAL"
        Public Const Descuento As String = "DESCUENTO"
        Public Const SubtotalNeto As String = "SUBTOTAL_NETO"
        Public Const Total As String = "TOTAL"
        ''' <summary>
        ''' Withheld-tax columns use the short prefix RET_ and transferred-tax columns TRAS_, so
        ''' column names do not follow the Retenido and Trasladado member names.
        ''' </summary>
        Public Const RetenidoISR As String = "RET_ISR"
        Public Const RetenidoIVA As String = "RET_IVA"
        Public Const RetenidoIEPS As String = "RET_IEPS"
        Public Const RetenidoTotal As String = "RET_TOTAL"
        Public Const TrasladadoIVABaseNoObjeto As String = "TRAS_IVA_BASE_NO_OBJETO"
        Public Const TrasladadoIVABaseExento As String = "TRAS_IVA_BASE_EXENTO"
        Public Const TrasladadoIVABase0 As String = "TRAS_IVA_BASE_0"
        Public Const TrasladadoIVABase8 As String = "TRAS_IVA_BASE_8"
        Public Const TrasladadoIVABase16 As String = "TRAS_IVA_BASE_16"
        Public Const TrasladadoIVAImpuesto8 As String = "TRAS_IVA_IMPUESTO_8"
        Public Const TrasladadoIVAImpuesto16 As String = "TRAS_IVA_IMPUESTO_16"
        Public Const TrasladadoIVA As String = "TRAS_IVA"
        Public Const TrasladadoIEPSBase As String = "TRAS_IEPS_BASE"
        Public Const TrasladadoIEPSImpuesto As String = "TRAS_IEPS_IMPUESTO"
        Public Const TrasladadoTotal As String = "TRAS_TOTAL"
    End Class
    'Nombres para formularios
    Public Class FormField
        Public Const Id As String = "ID"
        Public Const FacturaDireccion As String = "Consulta de Factura"
        Public Const CFDITipo As String = "Tipo de Comprobante"
        Public Const Regimen As String = "Regimen"
        Public Const Ejercicio As String = "Ejercicio Fiscal"
        Public Const Periodo As String = "Periodo"
        Public Const Canceladas As String = "Canceladas"
        Public Const Vigentes As String = "Vigentes"
        Public Const CFDITotal As String = "Total de CFDI's"
        Public Const IngresosCobradosSinImpuestos As String = "Ingresos cobrados sin impuestos"
        Public Const ImportePagadoSinImpuesto As String = "Importe pagado sin impuestos"
        Public Const ImportePagado As String = "Importe Pagado"
        Public Const Subtotal As String = "Subtotal"
        Public Const Descuento As String = "Descuento"
        Public Const SubtotalNeto As String = "Subtotal - Descuento"
        Public Const Total As String = "Total"
        Public Const RetenidoISR As String = "Impuestos retenidos ISR"
        Public Const RetenidoIVA As String = "Impuestos retenidos IVA"
        Public Const RetenidoIEPS As String = "Impuestos retenidos IEPS"
        Public Const RetenidoTotal As String = "Total impuestos retenidos"
        ''' <summary>
        ''' These captions spell out base versus tax and the 0%, 8% and 16% rates that the member
        ''' names abbreviate.
        ''' </summary>
        Public Const TrasladadoIVABaseNoObjeto As String = "Impuestos trasladados IVA base no objeto"
        Public Const TrasladadoIVABaseExento As String = "Impuestos trasladados IVA base exento"
        Public Const TrasladadoIVABase0 As String = "Impuestos trasladados IVA base 0%"
        Public Const TrasladadoIVABase8 As String = "Impuestos trasladados IVA base 8%"
        Public Const TrasladadoIVABase16 As String = "Impuestos trasladados IVA base 16%"
        Public Const TrasladadoIVAImpuesto8 As String = "Impuestos trasladados IVA impuesto 8%"
        Public Const TrasladadoIVAImpuesto16 As String = "Impuestos trasladados IVA impuesto 16%"
        Public Const TrasladadoIVA As String = "Impuestos trasladados IVA"
        Public Const TrasladadoIEPSBase As String = "Impuestos trasladados IEPS base"
        Public Const TrasladadoIEPSImpuesto As String = "Impuestos trasladados IEPS impuesto"
        Public Const TrasladadoTotal As String = "Total impuestos trasladados"

    End Class

#End Region

End Class
End Namespace
