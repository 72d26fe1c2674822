Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer


    ''' <summary>
    ''' Business layer for the SAT portal income summary. Unlike CLS_VisoresSATDataBAL, only Save
    ''' wraps exceptions here, and the book has a header table only.
    ''' </summary>
    Public Class CLS_VisorPortalSATBAL

#Region "Constructor"


        'nombre del book
        Public Const BookName As String = "VisorIngresoPortalSAT"
        ''' <summary>
        ''' Private, unlike the public constant in CLS_VisoresSATDataBAL. Only GetBookStructure
        ''' reads it.
        ''' </summary>
        Private Const TemplateVersion As String = "1.0.0.0"
        Protected VisorSATDAL As CLS_VisorPortalSATDAL

        Public Sub New()
            ' Each instance owns its own data-layer object. ConnectionString below reads and
            ' writes that object directly.
            VisorSATDAL = New CLS_VisorPortalSATDAL()
        End Sub
        Public Property ConnectionString() As String
            Get
                Return VisorSATDAL.ConnectionString
            End Get
            Set(value As String)
                VisorSATDAL.ConnectionString = value
            End Set
        End Property
#End Region


#Region "Public methods"

        ''' <summary>
        ''' Método que guarda los datos de un registro
        ''' </summary>
        ''' <param name="DataInfo">objeto que contiene los de un Visor de ingresos del portal SAT</param>
        ''' <returns>en un insert regresa -1 o 0; en un update el resultado de la actualización</returns>
        Public Function Save(ByVal DataInfo As CLS_VisorPortalSATInfo) As Integer

            Try
                ' Thrown inside the Try, so the caller gets "Error en Save: Sin datos en el
                ' objeto".
                If DataInfo Is Nothing Then Throw New Exception("Sin datos en el objeto")
                'bandera que indica que si se guardaron los datos
                Dim result As Integer
                'si el Id = 0 es un insert
                If DataInfo.Id = 0 Then
                    DataInfo.Id = VisorSATDAL.Insert(DataInfo)
                    If DataInfo.Id > 0 Then
                        result = -1
                    Else
                        result = 0
                    End If
                Else 'es un update
                    ' Per the return doc, an update returns the data layer's result converted with
                    ' CInt, not the record Id.
                    result = CInt(VisorSATDAL.Update(DataInfo))
                End If
                Return result

            Catch ex As Exception
                ' TargetSite names the method where the exception was raised, which can be a
                ' data-layer method rather than Save. Only the message text is carried over.
                Throw New Exception(String.Format("Error en {0}: {1}", ex.TargetSite.Name, ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Método que se encarga de obtener el DataTable con la estructura para desplegar los datos básicos del Visor de ingresos del SAT
        ''' </summary>
        ''' <returns>DataTable</returns>
        Public Function GetSimpleHelpTable() As DataTable
            ' This and the remaining public methods pass data-layer exceptions up unchanged.
            Return VisorSATDAL.GetSimpleHelpTable()
        End Function

        ''' <summary>
        ''' Método que obtiene un objeto en base a las fila de un DataRow
        ''' </summary>
        ''' <param name="Row">DataRow con los datos del objeto que se crea</param>
        ''' <returns>objeto con los datos de un Visor de ingresos del portal SAT</returns>
        Public Function GetEntityObject(ByVal Row As DataRow) As CLS_VisorPortalSATInfo
            Return VisorSATDAL.GetEntityObject(Row)
        End Function

        ''' <summary>
        ''' Metodo que obtiene los datos de un Visor de ingresos del portal SAT en base a un Id
        ''' </summary>
        ''' <param name="Id">identificador unico de la tabla</param>
        ''' <returns>objeto de tipo CLS_VisorPortalSATInfo</returns>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_VisorPortalSATInfo
            Return VisorSATDAL.GetEntityObject(Id)
        End Function

        ''' <summary>
        ''' Método que busca registros de Visor de ingresos del portal SAT
        ''' </summary>
        ''' <param name="DataInfo">objeto a buscar</param>
        ''' <returns>Lista de Visor de ingresos del portal SAT</returns>
        Public Function FindBy(ByVal DataInfo As CLS_VisorPortalSATInfo) As List(Of CLS_VisorPortalSATInfo)
            Return VisorSATDAL.FindBy(DataInfo)
        End Function

        ''' <summary>
        ''' Metodo para eliminar un registro de Visor de ingresos del portal SAT
        ''' </summary>
        ''' <param name="Id">identificador unico de la tabla a eliminar</param>
        ''' <returns>True si se elimino</returns>
        Public Function Delete(ByVal Id As Integer) As Boolean
            Return VisorSATDAL.Delete(Id)
        End Function

#End Region

#Region "eBOOK"
        ''' <summary>
        ''' Este método regresa la estructura de eBook para el visor de ingreso del SAT
        ''' </summary>
        ''' <param name="AssemblyName">Nombre del ensamblado</param>
        ''' <returns>objeto con la estructura del book</returns>
        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            'Libro encabezado
            Dim BookDescription As String = "Book para almacenar los ingresos del portal Visor SAT"
            ' No DetailTableName is set, so this book has a header table only.
            Dim objBook As New CLS_BookInfo
            With objBook
                ' Folio starts at 1 and status is AGREGADO, the same as the viewer data book.
                .ActualFolio = 1
                .Description = BookDescription
                .HeaderTableName = BookName
                .IsForModule = True
                .Name = BookName
                .Status = CLS_BookInfo.eStatus.AGREGADO
            End With

            'TEMPLATE
            'OBJETO QUE MANEJA LOS CAMPOS EXISTENTES PARA ALGUN TEMPLATE CARGADO
            Dim objTemplate As New CLS_Template
            With objTemplate
                ' The template description reuses BookName, while the book itself gets the local
                ' description text.
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .TemplateType = CLS_TemplateInfo.eType.SISTEMA
                .Version = TemplateVersion
            End With
            Return New CLS_BookStructure(AssemblyName, objBook, BookDescription, objTemplate)
        End Function

        ''' <summary>
        ''' Método que regresa la estructura de campos que se utiliza para insertar en el template del sistema SD
        ''' </summary>
        ''' <returns>Objeto de tipo CLS_Template_Field_Collection</returns>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Dim objFieldCollection As New CLS_Template_Field_Collection
            ' Fields stack in section "E" 21 units apart, from Coord_Y 5 to 278.
            Dim objField As CLS_Template_Fields
            'Field ENCABEZADO BASIC
            objField = New CLS_Template_Fields
            With objField
                .BaseField = 2
                .Coord_X = 5
                .Coord_Y = 5
                .Description = "Ejercicio (Año)"
                .FieldName = "EJERCICIO"
                .FieldType = "NUMERO"
                .isMandatory = True
                ' Length 4 holds a four-digit year.
                .Length = 4
                .SectionType = "E"c
                .TabIndex = 2
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Period
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 4
                .Coord_X = 5
                .Coord_Y = 26
                .Description = "Periodo (Mes)"
                .FieldName = "PERIODO"
                ' The period is stored as text of up to 15 characters, not as a number.
                .FieldType = "TEXTO"
                .isMandatory = True
                .Length = 15
                .SectionType = "E"c
                .TabIndex = 4
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Vigentes
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 6
                .Coord_X = 5
                .Coord_Y = 47
                .Description = "Vigentes"
                .FieldName = "VIGENTES"
                .FieldType = "NUMERO"
                .isMandatory = True
                ' Letter gives a field the name that formulas use. TOTAL uses A and B, so changing
                ' a Letter here breaks the formula that refers to it.
                .Letter = "A"
                .SectionType = "E"c
                .TabIndex = 6
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Cancelados
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 8
                .Coord_X = 5
                .Coord_Y = 68
                .Description = "Cancelados"
                .FieldName = "CANCELADOS"
                .FieldType = "NUMERO"
                .isMandatory = True
                .Letter = "B"
                .SectionType = "E"c
                .TabIndex = 8
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Total
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 10
                .Coord_X = 5
                .Coord_Y = 89
                .Description = "Total"
                .FieldName = "TOTAL"
                .FieldType = "NUMERO"
                .isMandatory = True
                ' TOTAL is VIGENTES plus CANCELADOS. For example, 90 and 10 give 100.
                .Formula = "A + B"
                .SectionType = "E"c
                .TabIndex = 10
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Subtotal
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 12
                .Coord_X = 5
                .Coord_Y = 110
                .Description = "Subtotal"
                .FieldName = "SUBTOTAL"
                .FieldType = "NUMERO"
                ' SUBTOTAL and DESCUENTO have no Letter, so no formula can refer to them.
                .isMandatory = True
                .SectionType = "E"c
                .TabIndex = 12
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Descuento
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 14
                .Coord_X = 5
                .Coord_Y = 131
                .Description = "Descuento"
                .FieldName = "DESCUENTO"
                .FieldType = "NUMERO"
                .isMandatory = True
                .SectionType = "E"c
                .TabIndex = 14
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Retenido ISR
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 16
                .Coord_X = 5
                .Coord_Y = 152
                .Description = "ISR Retenido"
                .FieldName = "RET_ISR"
                .FieldType = "NUMERO"
                .isMandatory = True
                ' C, D and E are the retained taxes that make up RET_TOTAL.
                .Letter = "C"
                .SectionType = "E"c
                .TabIndex = 16
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Retenido IVA
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 18
                .Coord_X = 5
                .Coord_Y = 173
                .Description = "IVA Retenido"
                .FieldName = "RET_IVA"
                .FieldType = "NUMERO"
                .isMandatory = True
                .Letter = "D"
                .SectionType = "E"c
                .TabIndex = 18
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Retenido IEPS
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 19
                .Coord_X = 5
                .Coord_Y = 194
                .Description = "IEPS Retenido"
                .FieldName = "RET_IEPS"
                .FieldType = "NUMERO"
                .isMandatory = True
                .Letter = "E"
                .SectionType = "E"c
                .TabIndex = 19
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Total Retenido
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 20
                .Coord_X = 5
                .Coord_Y = 215
                .Description = "Total Retenido"
                .FieldName = "RET_TOTAL"
                .FieldType = "NUMERO"
                .isMandatory = True
                ' For example, ISR 100, IVA 160 and IEPS 8 give a RET_TOTAL of 268.
                .Formula = "C + D + E"
                .SectionType = "E"c
                .TabIndex = 20
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'TRASLADADOS 
            'Field Traslado IVA
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 22
                .Coord_X = 5
                .Coord_Y = 236
                .Description = "IVA Trasladado"
                .FieldName = "TRAS_IVA"
                .FieldType = "NUMERO"
                .isMandatory = True
                ' F and G are the transferred taxes. They are totalled apart from the retained
                ' ones.
                .Letter = "F"
                .SectionType = "E"c
                .TabIndex = 22
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Traslado IEPS
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 24
                .Coord_X = 5
                .Coord_Y = 257
                .Description = "IEPS Trasladado"
                .FieldName = "TRAS_IEPS"
                .FieldType = "NUMERO"
                .isMandatory = True
                .Letter = "G"
                .SectionType = "E"c
                .TabIndex = 24
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            'Field Total Trasladado
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 26
                .Coord_X = 5
                .Coord_Y = 278
                .Description = "Total Trasladado"
                .FieldName = "TRAS_TOTAL"
                .FieldType = "NUMERO"
                .isMandatory = True
                ' TRAS_TOTAL is TRAS_IVA plus TRAS_IEPS. For example, 1600 and 80 give 1680.
                .Formula = "F + G"
                .SectionType = "E"c
                .TabIndex = 26
                .Unique = False
            End With
            objFieldCollection.Add(objField)

            Return objFieldCollection
        End Function
#End Region

    End Class
End Namespace
