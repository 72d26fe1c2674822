' Holds general configuration as plain data: one output directory plus a list of per-project
' detail entries, each with a project id and name and a company RFC and name. CLS_ConfigGralInfo
' owns the list through Detalle, whose elements are CLS_ConfigGralDETInfo. The nested FieldName
' classes give string constants equal to the property names, for code that refers to fields by
' name.
Imports ConsoftCore.v5._2._3._7

Namespace Entity
    ''' <summary>
    ''' One detail entry. No property checks its value, so an empty or Nothing name or RFC is stored
    ''' exactly as given.
    ''' </summary>
    Public Class CLS_ConfigGralDETInfo
        Public Sub New()

        End Sub

#Region "Private Declarations "

        ''' <summary>
        ''' Integer defaults to 0, so an entry whose IdProyecto was never set reads as project 0.
        ''' </summary>
        Private _IdProyecto As Integer
        Private _RFCEmpresa As String
        Private _NombreEmpresa As String

#End Region

#Region "Propiedades "

        Public Property IdProyecto() As Integer
            Get
                Return _IdProyecto
            End Get
            Set(ByVal Value As Integer)
                _IdProyecto = Value
            End Set
        End Property

        Public Property RFCEmpresa() As String
            Get
                Return _RFCEmpresa
            End Get
            Set(ByVal Value As String)
                _RFCEmpresa = Value
            End Set
        End Property

        Public Property NombreEmpresa() As String
            Get
                Return _NombreEmpresa
            End Get
            Set(ByVal Value As String)
                _NombreEmpresa = Value
            End Set
        End Property

        Public Property NombreProyecto() As String
            Get
                Return _NombreProyecto
            End Get
            Set(ByVal Value As String)
                _NombreProyecto = Value
            End Set
        End Property

        Public Class FieldName
            Public Const IdProyecto As String = "IdProyecto"
            Public Const RFCEmpresa As String = "RFCEmpresa"
            Public Const NombreEmpresa As String = "NombreEmpresa"
            Public Const NombreProyecto As String = "NombreProyecto"
        End Class
#End Region
        ''' <summary>
        ''' Backing field for NombreProyecto. Visual Basic lets it sit after the property that uses
        ''' it, and it is Nothing until assigned.
        ''' </summary>
        Private _NombreProyecto As String

    End Class


    Public Class CLS_ConfigGralInfo
        Public Sub New()

        End Sub

#Region "Private Declarations "

        Private _DirSalida As String
        ''' <summary>
        ''' Stays Nothing until a list is assigned, because the constructor creates none. Callers
        ''' must set Detalle before adding entries.
        ''' </summary>
        Private _Detalle As List(Of CLS_ConfigGralDETInfo)
#End Region

#Region "Propiedades "

        Public Property DirSalida() As String
            Get
                Return _DirSalida
            End Get
            Set(ByVal Value As String)
                _DirSalida = Value
            End Set
        End Property

        Public Property Detalle() As List(Of CLS_ConfigGralDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal Value As List(Of CLS_ConfigGralDETInfo))
                _Detalle = Value
            End Set
        End Property

        Public Class FieldName
            Public Const DirSalida As String = "DirSalida"
        End Class
#End Region

    End Class
End Namespace
