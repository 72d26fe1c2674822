' Provides CRUD operations, year-range queries, a last-update environment variable and an eBook
' definition for the SAT viewer records. Most of the work is forwarded to one CLS_VisoresSATDAL
' instance held in a protected field. The connection string assigned through this class is written
' onto that same instance, so every data method uses whatever value was last set. Each forwarding
' method catches any exception and throws a new one whose message starts with the runtime class
' name and the method name. Save is the only data method with logic of its own, choosing Insert or
' Update by the entity's Id. The eBook methods never touch the DAL; they build a book from the
' constants and a template of 30 fields laid out in three columns.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' Its only state is the DAL instance created by the field initializer, so two instances never
    ''' share a connection string and each must be configured on its own.
    ''' </summary>
    Public Class CLS_VisoresSATBAL

#Region " eBook "

        ''' <summary>
        ''' GetBookStructure uses this value as the book's Name, its HeaderTableName and the
        ''' template's Description, so renaming it changes all three at once.
        ''' </summary>
        Public Const BookName As String = "VisoresSAT_ENC"
        ''' <summary>
        ''' Handed to the book as DetailTableName, but every field built in
        ''' GetTemplateFieldCollection uses section type "E", so none of them is declared under
        ''' another section.
        ''' </summary>
        Public Const BookNameDet As String = "VisoresSAT_DET"
        ''' <summary>
        ''' Passed twice in GetBookStructure: once as the book's Description and again as the
        ''' description argument of CLS_BookStructure.
        ''' </summary>
        Public Const BookDescription As String = "Book para almacenar los visores del regimen simplificado de confianza del SAT"
        ''' <summary>
        ''' Assigned to the template's Version in GetBookStructure; it is the only version value the
        ''' template receives.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.0"

#End Region

#Region " Atributos Globales "

        ''' <summary>
        ''' Created once per instance and used by every data method and by ConnectionString. Because
        ''' it is Protected, a derived class can replace it, and whatever object it then holds
        ''' receives all calls.
        ''' </summary>
        Protected VisoresSATDAL As New CLS_VisoresSATDAL

#End Region

#Region " Propiedades "

        ''' <summary>
        ''' Has no storage of its own: both get and set go straight to the DAL instance, so reading
        ''' returns the DAL's current value even if a derived class changed it there directly.
        ''' </summary>
        Property ConnectionString As String
            Get
                Return VisoresSATDAL.ConnectionString
            End Get
            Set(value As String)
                VisoresSATDAL.ConnectionString = value
            End Set
        End Property

#End Region

#Region " GetSimpleDatatable "

        Public Function GetSimpleDatatable() As DataTable
            Try
                ' Returns the DAL's table unchanged; this layer adds no filtering or column
                ' shaping.
                Return VisoresSATDAL.GetSimpleDatatable()
            Catch ex As Exception
                ' The new message joins Me.GetType.Name, the current method name, the original
                ' message and a newline. For example, a DAL failure with message "X" becomes
                ' "CLS_VisoresSATBAL.GetSimpleDatatable: X" plus a line break, and a derived class
                ' would show its own name instead. The caught exception is not passed as
                ' InnerException, so only its message survives and its type becomes
                ' System.Exception. Every method below uses the same pattern.
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " GetEntityObjects "

        ''' <summary>
        ''' Obtiene todos los elementos almacenados.
        ''' </summary>
        Public Function GetEntityObjects() As List(Of CLS_VisoresSATInfo)
            Try
                ' The list comes straight from the DAL; no sorting, filtering or copying happens
                ' at this layer.
                Return VisoresSATDAL.GetEntityObjects()
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " FindBy "

        ''' <summary>
        ''' Recupera la Lista de Objetos segun los parametros (Cualquiera de ellos)
        ''' </summary>
        ''' <param name="ObjInfo">Objeto con el valor a buscar</param>
        Public Function FindBy(ByVal ObjInfo As CLS_VisoresSATInfo) As List(Of CLS_VisoresSATInfo)
            Try
                ' The entity is forwarded as the search criteria without the null check that Save
                ' performs; how its fields are matched is decided entirely by the DAL.
                Return VisoresSATDAL.FindBy(ObjInfo)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " Save"

        ''' <summary>
        ''' Returns an Id in both branches. On insert it returns whatever Insert reports, and on
        ''' update it returns the Id the caller supplied.
        ''' </summary>
        Public Function Save(ByVal ObjInfo As CLS_VisoresSATInfo) As Integer
            Dim result As Integer
            Try
                ' This throw sits inside the Try, so it is caught and rewrapped like a DAL error.
                ' A Nothing argument therefore reaches the caller as "CLS_VisoresSATBAL.Save: Sin
                ' datos en la entidad" followed by a newline.
                If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
                ' Id 0 marks a new entity, and any other value, negative ones included, takes the
                ' update path. For example, Id 0 calls Insert, while Id 42 calls Update and Save
                ' returns 42.
                If ObjInfo.Id = 0 Then
                    ' The Insert result becomes Save's return value, but this method does not
                    ' write it back into ObjInfo.Id. Unless Insert does that itself, saving the
                    ' same object a second time would again see Id 0 and insert again.
                    result = VisoresSATDAL.Insert(ObjInfo)
                Else
                    ' Update's return value is discarded, so Save reports nothing about how many
                    ' rows changed. An Update that does not throw still leads to ObjInfo.Id being
                    ' returned.
                    VisoresSATDAL.Update(ObjInfo)
                    result = ObjInfo.Id
                End If
                Return result
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " Delete"

        ''' <summary>
        ''' Eliminar un elemento del almacen
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Try
                ' The Id is forwarded as given; zero or an Id with no record is not rejected here,
                ' and the DAL's integer comes back unchanged.
                Return VisoresSATDAL.Delete(Id)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " DeleteByYear"

        ''' <summary>
        ''' Eliminar elementos de un ejercicio.
        ''' </summary>
        ''' <param name="Year">Ejercicio a eliminar.</param>
        ''' <returns>Cant de registros eliminados.</returns>
        Public Function DeleteByYear(ByVal Year As Integer) As Integer
            Try
                ' The year goes through as a plain Integer with no range check, and the count
                ' comes straight from the DAL.
                Return VisoresSATDAL.DeleteByYear(Year)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " DeleteAll"

        ''' <summary>
        ''' Eliminar todos los elementos del almacen.
        ''' </summary>
        Public Function DeleteAll() As Integer
            Try
                ' No guard or confirmation stands between the caller and the DAL's bulk delete; a
                ' single call reaches it directly.
                Return VisoresSATDAL.DeleteAll()
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " Destroy"

        ''' <summary>
        ''' Cambia el estatus del objeto a Eliminado (Por Subir)
        ''' </summary>
        Public Function Destroy(ByVal Id As Integer) As Integer
            Try
                ' Takes the same Id as Delete and also returns the DAL's integer, but routes to
                ' Destroy. The two signatures match, so callers must choose between them by
                ' intent.
                Return VisoresSATDAL.Destroy(Id)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " DestroyByYear"

        ''' <summary>
        ''' Cambia el estatus de los objetos del ejercicio a eliminar.
        ''' </summary>
        ''' <param name="Year">Ejercicio a modificar</param>        
        Public Function DestroyByYear(ByVal Year As Integer) As Integer
            Try
                ' Pairs with DeleteByYear: it takes the same Year argument but calls the DAL's
                ' DestroyByYear.
                Return VisoresSATDAL.DestroyByYear(Year)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " DestroyAll"

        ''' <summary>
        ''' Cambia el estatus de todos los objetos a eliminar.        
        ''' </summary>        
        Public Function DestroyAll() As Integer
            Try
                ' Counterpart of DeleteAll with the same empty signature, routed to the DAL's
                ' DestroyAll.
                Return VisoresSATDAL.DestroyAll()
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region
#Region "GetSimpleDatatableVersusVisoresSAT"
        Public Function GetSimpleDatatableVersusVisoresSAT(ByVal ejercicioInicial As Integer,
                                                      ByVal ejercicioFinal As Integer,
                                                      ByVal origenSAT As CLS_VisoresSATInfo.OrigenSATEnum,
                                                      ByVal tipoCFDISAT As CLS_VisoresSATInfo.CFDITipoEnum) As DataTable
            Try
                ' Both years and both enum filters go to the DAL as received. Nothing checks that
                ' ejercicioInicial is not greater than ejercicioFinal, so a reversed range reaches
                ' the DAL unchanged.
                Return VisoresSATDAL.GetSimpleDatatableVersusVisoresSAT(ejercicioInicial, ejercicioFinal, origenSAT, tipoCFDISAT)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function
#End Region
#Region "GetEntityObjectsVersusVisoresSAT"
        Public Function GetEntityObjectsVersusVisoresSAT(ByVal ejercicioInicial As Integer,
                                                      ByVal ejercicioFinal As Integer,
                                                      ByVal origenSAT As CLS_VisoresSATInfo.OrigenSATEnum,
                                                      ByVal tipoCFDISAT As CLS_VisoresSATInfo.CFDITipoEnum) As List(Of CLS_VisoresSATInfo)
            Try
                ' Uses the same four arguments as GetSimpleDatatableVersusVisoresSAT but returns
                ' typed entities through a separate DAL call. When filters change, the two calls
                ' need to be kept in step.
                Return VisoresSATDAL.GetEntityObjectsVersusVisoresSAT(ejercicioInicial, ejercicioFinal, origenSAT, tipoCFDISAT)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region
#Region "GetSimpleDatatableMonitorOfVisoresSAT"
        Public Function GetSimpleDatatableMonitorOfVisoresSAT(ByVal ejercicioInicial As Integer,
                                                      ByVal ejercicioFinal As Integer) As DataTable
            Try
                ' Takes only the year range, with no origin or CFDI type filter, and forwards it
                ' unchecked.
                Return VisoresSATDAL.GetSimpleDatatableMonitorOfVisoresSAT(ejercicioInicial, ejercicioFinal)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function
#End Region

        Public Function GetEjercicios(ByVal MinEjercicio As Integer, ByVal MaxEjercicio As Integer) As DataTable
            Try
                ' The minimum and maximum are forwarded in that order, and their relation is not
                ' checked here.
                Return VisoresSATDAL.GetEjercicios(MinEjercicio, MaxEjercicio)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#Region " VariablesEntorno "

        Public Function CreateVarEnvLastUpdate() As Integer
            Try
                ' The create, read and write methods for the last-update variable each forward on
                ' their own, and this layer enforces no order among them.
                Return VisoresSATDAL.CreateVarEnvLastUpdate()
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        Public Function GetVarEnvLastUpdate() As DateTime
            Try
                ' The return type is the value type DateTime, so this method can never hand
                ' Nothing to its caller.
                Return VisoresSATDAL.GetVarEnvLastUpdate()
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        Public Function SetVarEnvLastUpdate(ByVal LastUpdate As DateTime) As Integer
            Try
                ' The integer result is the DAL's, passed through without interpretation.
                Return VisoresSATDAL.SetVarEnvLastUpdate(LastUpdate)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

#Region " eBook "

        ''' <summary>
        ''' Builds a new book definition on every call from the constants and
        ''' GetTemplateFieldCollection, and nothing is cached. It uses neither the DAL nor the
        ''' connection string, so it works before ConnectionString is set.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure

            Dim objBook As New CLS_BookInfo
            With objBook
                ' The folio counter starts at 1, the book is created with status Cerrado, and
                ' IsForModule is set to True.
                .ActualFolio = 1
                .Description = BookDescription
                .HeaderTableName = BookName
                .DetailTableName = BookNameDet
                .IsForModule = True
                ' Name and HeaderTableName are both BookName, so the book and its header table
                ' share one identifier.
                .Name = BookName
                .Status = CLS_BookInfo.eStatus.Cerrado
            End With

            Dim objTemplate As New CLS_Template
            With objTemplate
                ' The template is described by BookName, whereas the book itself is described by
                ' BookDescription.
                .Description = BookName
                ' Calls GetTemplateFieldCollection, so each template gets its own newly built
                ' collection rather than a shared one.
                .Fields = GetTemplateFieldCollection()
                .TemplateType = CLS_TemplateInfo.eType.Book
                .Version = TemplateVersion
            End With

            ' AssemblyName is passed through from the caller without validation, and
            ' BookDescription is supplied again as a separate argument.
            Dim objBookStructure As New CLS_BookStructure(AssemblyName, objBook, BookDescription, objTemplate)

            Return objBookStructure

        End Function

        ''' <summary>
        ''' Builds the 30 field definitions in one pass and adds each in the order it is created.
        ''' BaseField and TabIndex are kept equal and run from 1 to 30 in that order, so inserting a
        ''' field in the middle means renumbering every later one.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection

            Dim objTemplateFieldCollection As New CLS_Template_Field_Collection()
            ' One variable is reused throughout, but each block assigns a New instance before
            ' setting properties. Without that New, the With blocks would change an object already
            ' in the collection instead of adding a new one.
            Dim objTemplateField As CLS_Template_Fields

#Region " Encabezado "
            '[ID] 
            '[EJERCICIO] 
            '[FACTURA_DIRECCION]    '<-- Emitidas | Recibidas
            '[CFDI_TIPO]            '<-- Ingreso | Egreso | Pago
            '[REGIMEN]              '<-- Todos | Sin regimen CFDI v3.3 | General de Ley Personas Morales
            '[PERIODO]               '<-- Mes (Texto): Enero | Febrero | ...
            '[CANCELADAS] 
            '[VIGENTES] 
            '[CFDI_TOTAL] 


            objTemplateField = New CLS_Template_Fields()
            ' Left column: X is 5 and rows are 25 apart starting at Y = 5. The fifteenth field of
            ' this column, IMPORTE_PAGADO, therefore lands at 5 + 14 × 25 = 355.
            With objTemplateField
                .BaseField = 1
                .TabIndex = 1
                .Coord_X = 5
                .Coord_Y = 5
                .Description = "Ejercicio Fiscal"
                .FieldName = "EJERCICIO"
                .FieldType = "NUMERO"
                ' The first eight fields, EJERCICIO through CFDI_TOTAL, are the only mandatory
                ' ones; every field from SUBTOTAL on sets isMandatory to False.
                .isMandatory = True
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                ' n0 is the .NET numeric format with group separators and no decimals, so 2024
                ' displays as 2,024 in a culture that uses commas.
                .DisplayFormat = "n0"
                .Documentation = "Año (Ejercicio Fiscal)"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 2
                .TabIndex = 2
                .Coord_X = 5
                .Coord_Y = 30
                .Description = "Consulta de Factura"
                .FieldName = "FACTURA_DIRECCION"
                .FieldType = "TEXTO"
                .isMandatory = True
                ' Text fields set a Length and numeric fields do not: 30 characters here and for
                ' CFDI_TIPO, 100 for REGIMEN and 50 for PERIODO.
                .Length = 30
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Direccion: Emitidas | Recibidas"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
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
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 4
                .TabIndex = 4
                .Coord_X = 5
                .Coord_Y = 80
                .Description = "Regimen"
                .FieldName = "REGIMEN"
                .FieldType = "TEXTO"
                .isMandatory = True
                .Length = 100
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Regimen Fiscal: Todos | Sin regimen CFDI v 3.3 | General de Ley Personas Morales"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 5
                .TabIndex = 5
                .Coord_X = 5
                .Coord_Y = 105
                .Description = "Periodo"
                .FieldName = "PERIODO"
                .FieldType = "TEXTO"
                .isMandatory = True
                .Length = 50
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Documentation = "Mes Textual: Enero | Febrero | ..."
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 6
                .TabIndex = 6
                .Coord_X = 5
                .Coord_Y = 130
                .Description = "Canceladas"
                .FieldName = "CANCELADAS"
                .FieldType = "NUMERO"
                .isMandatory = True
                ' CStr(0) yields the string "0". DefaultValue is a string even for numeric fields,
                ' and all three count fields use this same default.
                .DefaultValue = CStr(0)
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                ' Letter A tags this field as an operand of the formula on CFDI_TOTAL; VIGENTES
                ' carries B.
                .Letter = "A"
                .DisplayFormat = "n0"
                .Documentation = "Cantidad CFDI's de canceladas del mes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 7
                .TabIndex = 7
                .Coord_X = 5
                .Coord_Y = 155
                .Description = "Vigentes"
                .FieldName = "VIGENTES"
                .FieldType = "NUMERO"
                .isMandatory = True
                .DefaultValue = CStr(0)
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .Letter = "B"
                .DisplayFormat = "n0"
                .Documentation = "Cantidad CFDI's de vigentes del mes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 8
                .TabIndex = 8
                .Coord_X = 5
                .Coord_Y = 180
                .Description = "Total de CFDI's"
                .FieldName = "CFDI_TOTAL"
                .FieldType = "NUMERO"
                .isMandatory = True
                .DefaultValue = CStr(0)
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                ' The formula refers to fields by their Letter, not their FieldName, so 3
                ' cancelled plus 10 current CFDIs gives A + B = 13. Renaming CANCELADAS or
                ' VIGENTES leaves the formula valid. Changing either Letter would leave it
                ' referring to a letter no field carries.
                .Formula = "A + B"
                .DisplayFormat = "n0"
                .Documentation = "Cantidad total de CFDI's del mes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)
#End Region

#Region "Bloque Izquierdo"
            '[SUBTOTAL]
            '[DESCUENTO]
            '[SUBTOTAL_NETO] (SUBTOTAL - DESCUENTO)
            '[TOTAL]: 
            objTemplateField = New CLS_Template_Fields()
            ' From here on, amount fields use c2, the .NET currency format with two decimals, so
            ' 1234.5 displays as 1,234.50 with the current culture's currency symbol.
            With objTemplateField
                .BaseField = 9
                .TabIndex = 9
                .Coord_X = 5
                .Coord_Y = 205
                .Description = "Subtotal"
                .FieldName = "SUBTOTAL"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Solo aplica cuando es Tipo de Comprobante Ingreso o Egreso y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 10
                .TabIndex = 10
                .Coord_X = 5
                .Coord_Y = 230
                .Description = "Descuento"
                .FieldName = "DESCUENTO"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Solo aplica cuando es Tipo de Comprobante Ingreso o Egreso y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 11
                .TabIndex = 11
                .Coord_X = 5
                .Coord_Y = 255
                .Description = "Subtotal - Descuento"
                ' SUBTOTAL_NETO has no Formula and no Letter, so the template does not compute
                ' SUBTOTAL minus DESCUENTO; it holds whatever value the record carries.
                .FieldName = "SUBTOTAL_NETO"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Solo aplica cuando es Tipo de Comprobante Ingreso o Egreso y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 12
                .TabIndex = 12
                .Coord_X = 5
                .Coord_Y = 280
                .Description = "Total"
                .FieldName = "TOTAL"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Solo aplica cuando es Tipo de Comprobante Ingreso o Egreso y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 13
                .TabIndex = 13
                .Coord_X = 5
                .Coord_Y = 305
                .Description = "Ingresos cobrados sin impuestos"
                ' The last three fields of the left column describe Pago comprobantes in their
                ' Documentation, while SUBTOTAL through TOTAL describe Ingreso and Egreso. Apart
                ' from that text, nothing set here ties a field to a CFDI type.
                .FieldName = "INGRESOS_COBRADOS_SIN_IMPUESTOS"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Solo aplica cuando es Tipo de Comprobante Pago y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 14
                .TabIndex = 14
                .Coord_X = 5
                .Coord_Y = 330
                .Description = "Importe pagado sin impuestos"
                .FieldName = "IMPORTE_PAGADO_SIN_IMPUESTOS"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Solo aplica cuando es Tipo de Comprobante Pago y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 15
                .TabIndex = 15
                .Coord_X = 5
                .Coord_Y = 355
                .Description = "Importe Pagado"
                .FieldName = "IMPORTE_PAGADO"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Solo aplica cuando es Tipo de Comprobante Pago y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

#End Region

#Region " Bloque Medio "

#Region " Impuestos retenidos"
            'RET_ISR
            'RET_IVA
            'RET_IEPS
            'RET_TOTAL
            objTemplateField = New CLS_Template_Fields()
            ' The middle column starts again at Y = 5 but at X = 350, holding the four
            ' retained-tax fields at Y 5, 30, 55 and 80.
            With objTemplateField
                .BaseField = 16
                .TabIndex = 16
                .Coord_X = 350
                .Coord_Y = 5
                .Description = "Impuestos retenidos ISR"
                .FieldName = "RET_ISR"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 17
                .TabIndex = 17
                .Coord_X = 350
                .Coord_Y = 30
                .Description = "Impuestos retenidos IVA"
                .FieldName = "RET_IVA"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 18
                .TabIndex = 18
                .Coord_X = 350
                .Coord_Y = 55
                .Description = "Impuestos retenidos IEPS"
                .FieldName = "RET_IEPS"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 19
                .TabIndex = 19
                .Coord_X = 350
                .Coord_Y = 80
                .Description = "Total impuestos retenidos"
                ' Like the other totals, RET_TOTAL sets no Formula, so the template does not add
                ' up the three retained taxes above it.
                .FieldName = "RET_TOTAL"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

#End Region

#Region " Impuestos Trasladados"
            'TRAS_IVA_BASE_NO_OBJETO
            'TRAS_IVA_BASE_EXENTO
            'TRAS_IVA_BASE_0
            'TRAS_IVA_BASE_8
            'TRAS_IVA_BASE_16
            'TRAS_IVA_IMPUESTO_8
            'TRAS_IVA_IMPUESTO_16
            'TRAS_IVA
            'TRAS_IEPS_BASE
            'TRAS_IEPS_IMPUESTO
            'TRAS_TOTAL

            objTemplateField = New CLS_Template_Fields()
            ' The right column at X = 695 holds the eleven transferred-tax fields, from Y = 5 to Y
            ' = 5 + 10 × 25 = 255. Columns sit 345 apart, which leaves 195 of space beyond each
            ' 150-wide field.
            With objTemplateField
                .BaseField = 20
                .TabIndex = 20
                .Coord_X = 695
                .Coord_Y = 5
                .Description = "Impuestos trasladados IVA base no objeto"
                .FieldName = "TRAS_IVA_BASE_NO_OBJETO"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 21
                .TabIndex = 21
                .Coord_X = 695
                .Coord_Y = 30
                .Description = "Impuestos trasladados IVA base exento"
                .FieldName = "TRAS_IVA_BASE_EXENTO"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 22
                .TabIndex = 22
                .Coord_X = 695
                .Coord_Y = 55
                .Description = "Impuestos trasladados IVA base 0%"
                .FieldName = "TRAS_IVA_BASE_0"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 23
                .TabIndex = 23
                .Coord_X = 695
                .Coord_Y = 80
                .Description = "Impuestos trasladados IVA base 8%"
                .FieldName = "TRAS_IVA_BASE_8"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 24
                .TabIndex = 24
                .Coord_X = 695
                .Coord_Y = 105
                .Description = "Impuestos trasladados IVA base 16%"
                .FieldName = "TRAS_IVA_BASE_16"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 25
                .TabIndex = 25
                .Coord_X = 695
                .Coord_Y = 130
                .Description = "Impuestos trasladados IVA impuesto 8%"
                .FieldName = "TRAS_IVA_IMPUESTO_8"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 26
                .TabIndex = 26
                .Coord_X = 695
                .Coord_Y = 155
                .Description = "Impuestos trasladados IVA impuesto 16%"
                .FieldName = "TRAS_IVA_IMPUESTO_16"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 27
                .TabIndex = 27
                .Coord_X = 695
                .Coord_Y = 180
                .Description = "Impuestos trasladados IVA"
                ' Documented as the sum of the 8% and 16% tax amounts, but no Letter or Formula
                ' links TRAS_IVA to those two fields. Keeping it equal to their sum depends on the
                ' values stored with the record.
                .FieldName = "TRAS_IVA"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto (imp iva 8% + imp iva 16%) y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 28
                .TabIndex = 28
                .Coord_X = 695
                .Coord_Y = 205
                .Description = "Impuestos trasladados IEPS base"
                .FieldName = "TRAS_IEPS_BASE"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 29
                .TabIndex = 29
                .Coord_X = 695
                .Coord_Y = 230
                .Description = "Impuestos trasladados IEPS impuesto"
                .FieldName = "TRAS_IEPS_IMPUESTO"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields()
            With objTemplateField
                .BaseField = 30
                .TabIndex = 30
                .Coord_X = 695
                .Coord_Y = 255
                .Description = "Total impuestos trasladados"
                ' The same applies here: the IEPS plus IVA total is stated only in Documentation
                ' and is not computed by the template.
                .FieldName = "TRAS_TOTAL"
                .FieldType = "NUMERO"
                .isMandatory = False
                .SectionType = "E"c
                .Unique = False
                .Width = 150
                .DisplayFormat = "c2"
                .Documentation = "Impuesto total trasladado (Impuesto IEPS + Impuesto IVA) y de solo vigentes"
            End With
            objTemplateFieldCollection.Add(objTemplateField)

#End Region

#End Region

            ' Returns the collection in insertion order, holding 30 fields, one for each BaseField
            ' from 1 to 30.
            Return objTemplateFieldCollection

        End Function
#End Region

    End Class

End Namespace
