' Carries one process record as plain data: identifiers, module, name and description, three
' Boolean flags, and a server's IP address and port. Each property only stores and returns its
' backing field, with no checks, so values come back exactly as the caller assigned them. The
' nested FieldNames class maps properties to name strings, for code that accesses the record's
' fields by name.
Imports ConsoftCore.v5._2._3._7

Namespace EntityObjects.Process
    Public Class CLS_LorvavexProcess_Info
        Public Sub New()

        End Sub

#Region "Private Declarations "

        Private _Id As Integer
        Private _PROCESSID As String
        Private _MODULE As String
        Private _NAME As String
        Private _DESCRIPTION As String
        ''' <summary>
        ''' Value-type fields start at their language defaults until assigned: the three flags are
        ''' False and SERVER0PORT is 0.
        ''' </summary>
        Private _ISAUTO As Boolean
        Private _SERVER0 As Boolean
        Private _FORM As Boolean
        Private _SERVER0IP As String
        Private _SERVER0PORT As Integer

#End Region

#Region "Propiedades "

        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property

        Public Property PROCESSID() As String
            Get
                Return _PROCESSID
            End Get
            Set(ByVal Value As String)
                _PROCESSID = Value
            End Set
        End Property

        ''' <summary>
        ''' MODULE is a reserved word in Visual Basic. Both this property and its FieldNames
        ''' constant therefore need square brackets to be declared.
        ''' </summary>
        Public Property [MODULE]() As String
            Get
                Return _MODULE
            End Get
            Set(ByVal Value As String)
                _MODULE = Value
            End Set
        End Property

        Public Property NAME() As String
            Get
                Return _NAME
            End Get
            Set(ByVal Value As String)
                _NAME = Value
            End Set
        End Property

        Public Property DESCRIPTION() As String
            Get
                Return _DESCRIPTION
            End Get
            Set(ByVal Value As String)
                _DESCRIPTION = Value
            End Set
        End Property

        Public Property ISAUTO() As Boolean
            Get
                Return _ISAUTO
            End Get
            Set(ByVal Value As Boolean)
                _ISAUTO = Value
            End Set
        End Property

        Public Property SERVER0() As Boolean
            Get
                Return _SERVER0
            End Get
            Set(ByVal Value As Boolean)
                _SERVER0 = Value
            End Set
        End Property

        Public Property FORM() As Boolean
            Get
                Return _FORM
            End Get
            Set(ByVal Value As Boolean)
                _FORM = Value
            End Set
        End Property

        Public Property SERVER0IP() As String
            Get
                Return _SERVER0IP
            End Get
            Set(ByVal Value As String)
                _SERVER0IP = Value
            End Set
        End Property

        Public Property SERVER0PORT() As Integer
            Get
                Return _SERVER0PORT
            End Get
            Set(ByVal Value As Integer)
                _SERVER0PORT = Value
            End Set
        End Property


        Public Class FieldNames
            ''' <summary>
            ''' Id maps to "NUM_DOC", not to "Id". Name-based access to Id must use that string.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const PROCESSID As String = "PROCESSID"
            Public Const [MODULE] As String = "MODULE"
            Public Const NAME As String = "NAME"
            Public Const DESCRIPTION As String = "DESCRIPTION"
            Public Const ISAUTO As String = "ISAUTO"
            Public Const SERVER0 As String = "SERVER0"
            ''' <summary>
            ''' The eight constants cover eight of the ten properties. SERVER0IP and SERVER0PORT
            ''' have no entry here.
            ''' </summary>
            Public Const FORM As String = "FORM"
        End Class
#End Region


    End Class
End Namespace
