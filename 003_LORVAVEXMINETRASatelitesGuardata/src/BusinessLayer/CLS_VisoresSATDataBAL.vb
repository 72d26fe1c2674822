' Wraps CLS_VisoresSATDataDAL with a business layer and builds the eBook definition for the same
' data. Each data-access method forwards to the single DAL instance created in the constructor.
' Any exception is rethrown with the runtime class name and the method name in front of it. Save
' chooses between insert and update by looking at Id. FindAndSave merges a search entity with a
' values entity: it either updates the matching record with the highest Id or inserts a new one.
' GetBookStructure puts together the book header and a system template whose fields come from
' GetTemplateFieldCollection.
Imports System.Reflection
Imports System.Linq
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

Namespace BusinessLayer

    ''' <summary>
    ''' Clase de reglas de acceso y manipulación de la información
    ''' </summary> 
    Public Class CLS_VisoresSATDataBAL
        ''' <summary>
        ''' Used in GetBookStructure as the book Name, as its HeaderTableName and as the template
        ''' Description, so changing it renames all three together.
        ''' </summary>
        Public Const BookName As String = "VisoresSATData_ENC"
        ''' <summary>
        ''' Only set as the book's DetailTableName; every template field built below is in section
        ''' "E", so no field here targets a detail section.
        ''' </summary>
        Public Const BookNameDet As String = "VisoresSATData_DET"
        Public Const BookDescription As String = "Book para almacenar los datos relevantes de los visores del SAT"
        ''' <summary>
        ''' Assigned to the template's Version in GetBookStructure.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.0"

        ''' <summary>
        ''' One DAL object per BAL object; every method below, and the ConnectionString property,
        ''' goes through this same instance.
        ''' </summary>
        Protected VisoresSATDataDAL As CLS_VisoresSATDataDAL

        ''' <summary>
        ''' Creating the DAL here means ConnectionString can be read or set as soon as the object
        ''' exists.
        ''' </summary>
        Public Sub New()
            VisoresSATDataDAL = New CLS_VisoresSATDataDAL()
        End Sub

        ''' <summary>
        ''' Keeps no value of its own: reads and writes go straight to the DAL, so setting it
        ''' affects every later call on this object.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return VisoresSATDataDAL.ConnectionString
            End Get
            Set(value As String)
                VisoresSATDataDAL.ConnectionString = value
            End Set
        End Property


#Region "Public Access Methods"

        ''' <summary>
        ''' Genera un DataTable con la estructura de la tabla para desplegar en un Combo/Lista 
        ''' </summary>
        ''' <returns>DataTable</returns> 
        Public Function GetSimpleDatatable() As DataTable
            ' Each public method repeats this Try/Catch shape; only the DAL's message is carried
            ' into the new exception, and the original is not attached as an inner exception.
            Try
                Return VisoresSATDataDAL.GetSimpleDatatable()
            Catch ex As Exception
                ' The message has the form "{runtime type}.{method}: {message}" plus a newline,
                ' e.g. "CLS_VisoresSATDataBAL.GetSimpleDatatable: <DAL message>". Me.GetType()
                ' gives the runtime type, so a derived class shows its own name.
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                        MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Obtiene un objeto de la capa de entidades con la información de la tabla 
        ''' </summary>
        ''' <returns>List(Of CLS_VisoresSATDataInfo)</returns> 
        Public Function GetEntityObjects() As List(Of CLS_VisoresSATDataInfo)
            Try
                Return VisoresSATDataDAL.GetEntityObjects()
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                        MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Obtiene un objeto de la capa de entidades
        ''' </summary>
        ''' <returns>CLS_VisoresSATDataInfo</returns> 
        Public Function FindBy(ObjInfo As CLS_VisoresSATDataInfo) As List(Of CLS_VisoresSATDataInfo)
            Try
                Return VisoresSATDataDAL.FindBy(ObjInfo)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                 MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Mtodo que inserta o actualiza un registro dependiendo de sus valores (Id)
        ''' </summary>
        ''' <returns>Integer</returns> 
        Public Function Save(ObjInfo As CLS_VisoresSATDataInfo) As Integer
            Try
                ' Thrown inside the Try, so the caller receives "CLS_VisoresSATDataBAL.Save: Sin
                ' datos en la entidad" rather than this bare text.
                If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
                Dim result As Integer
                ' Id 0 marks a new record, and the DAL Insert result is returned unchanged. Any
                ' other Id, negative values included, takes the update path.
                If ObjInfo.Id = 0 Then
                    result = VisoresSATDataDAL.Insert(ObjInfo)
                Else
                    ' The Update return value is discarded. Save then returns the entity's own Id,
                    ' e.g. 7 for Id = 7, whether or not a row changed.
                    VisoresSATDataDAL.Update(ObjInfo)
                    result = ObjInfo.Id
                End If
                Return result
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                    MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Elimina un registro de la tabla en base a sus Id
        ''' </summary>
        ''' <returns>Integer</returns> 
        Public Function Delete(Id As Integer) As Integer
            Try
                ' The DAL's integer is passed through as is; this layer does not check it.
                Return VisoresSATDataDAL.Delete(Id)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        ''' <summary>
        ''' Elimina un registro de la tabla en base a su Año
        ''' </summary>
        ''' <returns>Integer</returns> 
        Public Function DeleteByYear(Year As Integer) As Integer
            Try
                ' Works on the year value instead of an Id; the result comes straight from the
                ' DAL.
                Return VisoresSATDataDAL.DeleteByYear(Year)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Elimina todos los registros de todas las tablas de la entidad
        ''' </summary>
        ''' <returns>Integer</returns> 
        Public Function DeleteAll() As Integer
            Try
                ' Takes no filter, so everything the DAL covers is affected by one call.
                Return VisoresSATDataDAL.DeleteAll()
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Elimina un registro de la tabla en base a sus Id
        ''' </summary>
        ''' <returns>Integer</returns> 
        Public Function Destroy(Id As Integer) As Integer
            Try
                ' Same signature and wrapping as Delete; any difference in effect lies only in the
                ' DAL's Destroy.
                Return VisoresSATDataDAL.Destroy(Id)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Elimina los registros de la tabla en base a su Año
        ''' </summary>
        ''' <returns>Integer</returns> 
        Public Function DestroyByYear(Year As Integer) As Integer
            Try
                Return VisoresSATDataDAL.DestroyByYear(Year)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Elimina todos los registros de todas las tablas de la entidad
        ''' </summary>
        ''' <returns>Integer</returns> 
        Public Function DestroyAll() As Integer
            Try
                Return VisoresSATDataDAL.DestroyAll()
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Busca un registro sobre la tabla y lo actualiza con los datos enviados
        ''' </summary>
        ''' <returns>Integer</returns> 
        Public Function FindAndSave(FindObjInfo As CLS_VisoresSATDataInfo, ValuesObjInfo As CLS_VisoresSATDataInfo) As Integer
            Try
                ' Both arguments are checked before any lookup, so a null in either one never
                ' reaches the DAL.
                If FindObjInfo Is Nothing Then Throw New Exception("Sin datos en busqueda en CLS_VisoresSATDataInfo")
                If ValuesObjInfo Is Nothing Then Throw New Exception("Sin datos valores CLS_VisoresSATDataInfo")
                Dim result As Integer = 0
                ' Goes through the public FindBy, not the DAL directly. A lookup failure is
                ' therefore wrapped twice, e.g. "CLS_VisoresSATDataBAL.FindAndSave:
                ' CLS_VisoresSATDataBAL.FindBy: <message>".
                Dim objList = FindBy(FindObjInfo)
                ' When several records match, the one with the highest Id wins. For matches with
                ' Ids 3, 9 and 5, only record 9 is updated and the others are left as they are. No
                ' match yields Nothing.
                Dim objInfo = (From entity In objList
                               Order By entity.Id Descending).FirstOrDefault()
                If Not objInfo Is Nothing Then
                    ' ValuesObjInfo is changed in place: its Id and the five key fields are
                    ' overwritten with the stored record's values. Whatever the caller put in
                    ' those properties is therefore ignored, and only its other properties change
                    ' the row.
                    ValuesObjInfo.Id = objInfo.Id
                    ValuesObjInfo.FacturaDireccion = objInfo.FacturaDireccion
                    ValuesObjInfo.CFDITipo = objInfo.CFDITipo
                    ValuesObjInfo.Regimen = objInfo.Regimen
                    ValuesObjInfo.Ejercicio = objInfo.Ejercicio
                    ValuesObjInfo.VisorTipo = objInfo.VisorTipo
                    ' The Update result is not checked; the method returns the found Id instead.
                    VisoresSATDataDAL.Update(ValuesObjInfo)
                    result = objInfo.Id
                Else
                    ' On the insert path, the key fields come from the search entity.
                    ' ValuesObjInfo.Id is not reset here, so Insert receives whatever Id the
                    ' caller left in it.
                    ValuesObjInfo.FacturaDireccion = FindObjInfo.FacturaDireccion
                    ValuesObjInfo.CFDITipo = FindObjInfo.CFDITipo
                    ValuesObjInfo.Regimen = FindObjInfo.Regimen
                    ValuesObjInfo.Ejercicio = FindObjInfo.Ejercicio
                    ValuesObjInfo.VisorTipo = FindObjInfo.VisorTipo
                    ' The result is the DAL Insert return value, so the caller gets the same kind
                    ' of value as from Save for a new record.
                    result = VisoresSATDataDAL.Insert(ValuesObjInfo)
                End If
                Return result
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name,
                        MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region


#Region "eBOOK Structure"
        ''' <summary>
        ''' Every call builds new book and template objects. The book starts at folio 1 with status
        ''' AGREGADO and IsForModule set, and the template is of type SISTEMA.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            'BOOK de relación con la informacion del visor en base a BDC
            Dim objTemplate As CLS_Template 'Objeto con la estructura del template
            ' Has both a header and a detail table name, unlike a header-only book.
            Dim objBook As New CLS_BookInfo
            With objBook
                .ActualFolio = 1
                .Description = BookDescription
                .HeaderTableName = BookName
                .DetailTableName = BookNameDet
                .IsForModule = True
                .Name = BookName
                .Status = CLS_BookInfo.eStatus.AGREGADO
            End With
            'OBJETO QUE MANEJA LOS CAMPOS EXISTENTES PARA ALGUN TEMPLATE CARGADO
            objTemplate = New CLS_Template
            With objTemplate
                .Description = BookName
                ' The field list is rebuilt on each call, so the template never shares field
                ' objects with an earlier structure.
                .Fields = GetTemplateFieldCollection()
                .TemplateType = CLS_TemplateInfo.eType.SISTEMA
                .Version = TemplateVersion
            End With
            Return New CLS_BookStructure(AssemblyName, objBook, BookDescription, objTemplate)
        End Function

        ''' <summary>
        ''' Builds seven header-section fields. BaseField and TabIndex both run 1 to 7 in the order
        ''' the fields are added. All fields sit at X 5 with width 150, and Y goes up by 25 per
        ''' field (5, 30, 55 … 155).
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Dim objFieldCollection As New CLS_Template_Field_Collection
            Dim objField As New CLS_Template_Fields
            'Field 1 EJERCICIO
            With objField
                ' BaseField and TabIndex are kept equal, so tab order follows field order.
                .BaseField = 1
                .TabIndex = 1
                .Coord_X = 5
                .Coord_Y = 5
                .Description = "Ejercicio Fiscal"
                .FieldName = "EJERCICIO"
                .FieldType = "NUMERO"
                .isMandatory = True
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                ' "n0" is the .NET number format with no decimals and group separators; under a
                ' culture that groups with commas, the year 2023 would show as "2,023".
                .DisplayFormat = "n0"
                .Documentation = "Año (Ejercicio Fiscal)"
            End With
            objFieldCollection.Add(objField)

            'Field2 FACTURA_DIRECCION
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 2
                .TabIndex = 2
                .Coord_X = 5
                .Coord_Y = 30
                .Description = "Consulta de Factura"
                .FieldName = "FACTURA_DIRECCION"
                .FieldType = "TEXTO"
                .isMandatory = True
                ' The text fields get Length 30 or 100, and their Documentation lists the expected
                ' values.
                .Length = 30
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Direccion: Emitidas | Recibidas"
            End With
            objFieldCollection.Add(objField)

            'Field3 CFDI_TIPO
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 3
                .TabIndex = 3
                .Coord_X = 5
                .Coord_Y = 55
                .Description = "Tipo de Comprobante"
                .FieldName = "CFDI_TIPO"
                .FieldType = "TEXTO"
                .isMandatory = True
                .Length = 30
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Tipo de CFDI: Ingreso | Egreso | Pago"
            End With
            objFieldCollection.Add(objField)

            'Field4 REGIMEN
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 4
                .TabIndex = 4
                .Coord_X = 5
                .Coord_Y = 80
                .Description = "Regimen"
                .FieldName = "REGIMEN"
                .FieldType = "TEXTO"
                .isMandatory = True
                ' REGIMEN and VISOR_TIPO get Length 100, more than the 30 given to the first two
                ' text fields, to hold the longer names listed in Documentation.
                .Length = 100
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Regimen Fiscal: Todos | Sin regimen CFDI v 3.3 | General de Ley Personas Morales"
            End With
            objFieldCollection.Add(objField)

            'Field5 VISOR_TIPO
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 5
                .TabIndex = 5
                .Coord_X = 5
                .Coord_Y = 105
                .Description = "Tipo de Visor"
                .FieldName = "VISOR_TIPO"
                .FieldType = "TEXTO"
                .isMandatory = True
                .Length = 100
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Tipo de visor RegSimplificadoConfianzaER, RegGeneralI..."
            End With
            objFieldCollection.Add(objField)

            'Field6 FECHA_CORTE
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 6
                .TabIndex = 6
                .Coord_X = 5
                .Coord_Y = 130
                .Description = "Fecha de Corte"
                .FieldName = "FECHA_CORTE"
                ' The two FECHA fields have no Length and are the only fields with isMandatory
                ' False, so a record may omit both dates.
                .FieldType = "FECHA"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Fecha de corte del visor"
            End With
            objFieldCollection.Add(objField)

            'Field7 FECHA_GENERACION
            objField = New CLS_Template_Fields()
            With objField
                .BaseField = 7
                .TabIndex = 7
                .Coord_X = 5
                .Coord_Y = 155
                .Description = "Fecha de Generación"
                .FieldName = "FECHA_GENERACION"
                .FieldType = "FECHA"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Fecha de generación del visor"
            End With
            objFieldCollection.Add(objField)

            ' Returns the fields in the order they were added, which matches BaseField 1 to 7.
            Return objFieldCollection
        End Function
#End Region

    End Class

End Namespace
