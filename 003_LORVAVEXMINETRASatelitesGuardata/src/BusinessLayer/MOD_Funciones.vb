Imports System.Reflection
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports NetLib
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports System.IO
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
Public Module MOD_Funciones
    ''' <summary>
    ''' The default alphabet has 34 characters, and every key character is drawn from it. Changing
    ''' it changes every generated key, so keys already issued stop validating.
    ''' </summary>
    Private Const VALID_CHARACTERS As String = "0123456789ABCDEFGHJKLMNPQRSTUVWXYZ"
    ''' <summary>
    ''' Each &amp; stands for one key character: 16 in total, in four groups.
    ''' </summary>
    Private Const DEFAULT_FORMAT As String = "&&&&-&&&&-&&&&-&&&&"

#Region " Book Functions "


    ''' <summary>
    ''' Recuperamos el nombre de la tabla del encabezado solo viendo en la tabla de maestras
    ''' </summary>
    ''' <param name="BookName">Nombre del bloque o book</param>
    ''' <returns>Nombre de la tabla de encabezado. Si no se encuentra se regresa cadena vacia</returns>
    ''' <remarks>Sólo esta disponible para servidor de procesos</remarks>
    Public Function GetHeaderTableNameConcentrador(BookName As String, conString As String) As String
        Dim sqlScript As String
        Dim dt As New DataTable
        Try

            If (BookName IsNot Nothing) AndAlso (BookName.Trim <> String.Empty) Then
                ' Only active books (estatus 'A') are matched. Single quotes in the name are
                ' doubled, and the first row wins if several match.
                sqlScript = String.Format("select tab_enc from dbMAESTRA m inner join dbCONF_BLOQ b on m.CVE_BLOQ=b.CVE_BLOQ where (b.estatus='A')and(b.des_bloq='{0}')", Replace(BookName, "'", "''"))
                dt = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(sqlScript, conString)
                If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
                    Return dt.Rows(0)("tab_enc").ToString.Trim
                End If

            End If

            Return String.Empty

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Recuperamos el nombre de la tabla del encabezado solo viendo en la tabla de maestras
    ''' </summary>
    ''' <param name="BookId">id del boook que se buscará</param>
    ''' <returns>Nombre de la tabla de encabezado. Si no se encuentra se regresa cadena vacia</returns>
    ''' <remarks>Sólo esta disponible para servidor de procesos</remarks>
    Public Function GetHeaderTableNameConcentrador(BookId As Integer, conString As String) As String
        Dim sqlScript As String
        Dim dt As DataTable

        Try

            ' Ids of 0 or less skip the query and return an empty string.
            If (BookId > 0) Then
                sqlScript = String.Format("select tab_enc from dbMAESTRA m inner join dbCONF_BLOQ b on m.CVE_BLOQ=b.CVE_BLOQ where (b.estatus='A')and(b.cve_bloq={0})", BookId.ToString)

                dt = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(sqlScript, conString)
                If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
                    Return dt.Rows(0)("tab_enc").ToString.Trim
                End If

            End If

            Return String.Empty

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Genera la consulta para recuperar la estructura de tabla del encabezado del book.
    ''' </summary>
    ''' <param name="BookName">Nombre del bloque o book</param>
    ''' <returns>DataTable con la estructura de la tabla. Si no se encuentra se regresa nulo</returns>
    ''' <remarks></remarks>
    Public Function GetHeaderTableSchema(BookName As String) As DataTable
        GetHeaderTableSchema = Nothing
        Dim dt As DataTable = Nothing
        Dim sqlScript As String
        Dim tableName As String

        Try

            If (BookName IsNot Nothing) AndAlso (BookName.Trim <> "") Then
                Dim bc As New CLS_MAESTRA
                tableName = bc.GetHeaderTableName(BookName)
                If (tableName IsNot Nothing) AndAlso (tableName.Trim <> "") Then
                    ' The condition is never true, so the query returns no rows, only a DataTable
                    ' with the table's columns.
                    sqlScript = String.Format("select * from {0} where (1>2)", tableName)
                    dt = SqlHelper.ExecuteDatatable(sqlScript, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End If

            End If

            GetHeaderTableSchema = dt
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Genera la consulta para recuperar la estructura de tabla del detalle del book.
    ''' </summary>
    ''' <param name="BookName">Nombre del bloque o book</param>
    ''' <returns>DataTable con la estructura de la tabla. Si no se encuentra se regresa nulo</returns>
    ''' <remarks></remarks>
    Public Function GetDetailsTableSchema(BookName As String) As DataTable
        GetDetailsTableSchema = Nothing
        Dim dt As DataTable = Nothing
        Dim sqlScript As String
        Dim tableName As String
        Dim bo As CLS_BaseDataObject

        Try

            If (BookName IsNot Nothing) AndAlso (BookName.Trim <> "") Then
                Dim bc As New CLS_MAESTRA
                tableName = bc.GetDetailTableName(BookName)
                If (tableName IsNot Nothing) AndAlso (tableName.Trim <> "") Then
                    sqlScript = String.Format("select * from {0} where (1>2)", tableName)
                    bo = New CLS_BaseDataObject
                    dt = bo.ExecuteDatatable(sqlScript, Nothing, Nothing)
                End If

            End If

            GetDetailsTableSchema = dt
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Se recupera el identificador del bloque o Book dado su nombre.
    ''' </summary>
    ''' <param name="BookName">Nombre del bloque o book</param>
    ''' <returns>Identificador del Book</returns>
    ''' <remarks>Sólo esta disponible para servidor de procesos</remarks>
    Public Function GetBookIdConcentrador(BookName As String, conString As String) As Integer
        Dim sqlScript As String
        Dim dt As New DataTable

        Try

            If (BookName IsNot Nothing) AndAlso (BookName.Trim <> String.Empty) Then

                sqlScript = String.Format("select b.cve_bloq from dbCONF_BLOQ b where (b.estatus='A')and(b.des_bloq='{0}')", Replace(BookName, "'", "''"))
                dt = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(sqlScript, conString)
                If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
                    ' 0 means no active book with that name.
                    Return CInt(dt.Rows(0)("cve_bloq").ToString.Trim)
                End If

            End If

            Return 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Confirma si un campo se encuentra en la plantilla asociada a un book, y si no existe lo pone.
    ''' </summary>
    ''' <param name="nField">Número de campo que se va a validar</param>
    ''' <param name="FieldName">Nombre del campo (ej: "Regional01")</param>
    ''' <param name="TemplateId">Identificador de la plantilla</param>
    ''' <param name="Documentation"></param>
    ''' <param name="Length"></param>
    ''' <returns>Regresa 1 si insertó un campo, 0 si no lo puso porque lo encontró, -1 si ocurrió error</returns>
    ''' <remarks></remarks>
    Public Function CheckFieldinTemplate(ByVal nField As Integer, ByVal FieldType As FieldType,
                                         ByVal FieldName As String, ByVal TemplateId As Integer,
                                         ByVal Documentation As String, ByVal Length As Integer) As Integer
        Dim nResult As Integer = 0

        Try

            Select Case FieldType
                Case FieldType.Texto
                    Dim bo As New CLS_DOC_GRL01
                    bo.Nombre = FieldName
                    bo.Cve_Doc = TemplateId

                    ' A field counts as already present when a row with the same Nombre and
                    ' Cve_Doc exists. In that case nothing is updated and 0 is returned.
                    Dim x() As CLS_DOC_GRL01 = CLS_DOC_GRL01.SimpleHelp_FindBy(bo)
                    If (x Is Nothing) OrElse (x.Length = 0) Then
                        With New CLS_DOC_GRL01
                            ' Layout is derived from the field number: field 3 goes to Y 60 and
                            ' tab index 12.
                            .Coord_Y = nField * 20
                            .Cve_Doc = TemplateId
                            .Dato_Gen = FieldName
                            .Documentacion = Documentation
                            .Idx_Tab = nField * 4
                            .Longitud = Length
                            .Nombre = FieldName
                            .O_Dato = "1"
                            .Plantilla = TemplateId
                            .Tipo_Sec = "E"
                            nResult = .Insert
                        End With
                    End If

                Case FieldType.Fecha
                    Dim bo As New CLS_DOC_GRL01
                    bo.Nombre = FieldName
                    bo.Cve_Doc = TemplateId

                    Dim x() As CLS_DOC_GRL01
                    x = CLS_DOC_GRL01.SimpleHelp_FindBy(bo)
                    If (x Is Nothing) OrElse (x.Length = 0) Then
                        With New CLS_DOC_GRL01
                            .Coord_Y = nField * 20
                            .Cve_Doc = TemplateId
                            .Dato_Gen = FieldName
                            .Documentacion = Documentation
                            .Idx_Tab = nField * 4
                            .Longitud = Length
                            .Nombre = FieldName
                            .O_Dato = "1"
                            ' The only difference from the text case is F_Obs = "1"; the SINO case
                            ' below uses "3".
                            .F_Obs = "1"
                            .Plantilla = TemplateId
                            .Tipo_Sec = "E"
                            nResult = .Insert
                        End With
                    End If

                Case FieldType.SINO
                    Dim bo As New CLS_DOC_GRL01
                    bo.Nombre = FieldName
                    bo.Cve_Doc = TemplateId

                    Dim x() As CLS_DOC_GRL01
                    x = CLS_DOC_GRL01.SimpleHelp_FindBy(bo)
                    If (x Is Nothing) OrElse (x.Length = 0) Then
                        With New CLS_DOC_GRL01
                            .Coord_Y = nField * 20
                            .Cve_Doc = TemplateId
                            .Dato_Gen = FieldName
                            .Documentacion = Documentation
                            .F_Obs = "3"
                            .Idx_Tab = nField * 4
                            .Longitud = Length
                            .Nombre = FieldName
                            .O_Dato = "1"
                            .Plantilla = TemplateId
                            .Tipo_Sec = "E"
                            nResult = .Insert
                        End With
                    End If

                Case FieldType.Numero
                    Dim bo As New CLS_Doc_Num03
                    bo.Nombre = FieldName
                    bo.Cve_Doc = TemplateId

                    Dim x() As CLS_Doc_Num03
                    x = CLS_Doc_Num03.SimpleHelp_FindBy(bo)
                    If (x Is Nothing) OrElse (x.Length = 0) Then
                        With New CLS_Doc_Num03
                            .Coord_Y = nField * 20
                            .Cve_Doc = TemplateId
                            .Dato_Num = FieldName
                            .Documentacion = Documentation
                            .Idx_Tab = nField * 4
                            .Nombre = FieldName
                            .O_Num = "1"
                            .Plantilla = TemplateId
                            .Tipo_Sec = "E"
                            nResult = .Insert
                        End With
                    End If

            End Select

            Return nResult

        Catch ex As Exception
            ' Errors are written to the console and reported as -1 rather than thrown. The other
            ' overload rethrows instead.
            Console.WriteLine("Error en la función Functions.FieldCreation: " & ex.Message)
            Return -1
        End Try

    End Function

    Public Function CheckFieldinTemplate(ByVal nField As Integer, ByVal FieldType As FieldType,
                                         ByVal FieldName As String, ByVal FieldDescription As String,
                                         ByVal TemplateId As Integer,
                                         ByVal Documentation As String, ByVal Length As Integer,
                                         ByVal Width As Integer, ByVal Mandatory As Boolean,
                                         ByVal HelpId As Integer, ByVal SearchField As String) As Integer
        Dim nResult As Integer = 0

        Try

            ' SINO shares the date case and differs only in F_Obs "3".
            Select Case FieldType
                Case FieldType.Texto
                    Dim bo As New CLS_DOC_GRL01
                    bo.Nombre = FieldName
                    bo.Cve_Doc = TemplateId

                    Dim x() As CLS_DOC_GRL01 = CLS_DOC_GRL01.SimpleHelp_FindBy(bo)
                    If (x Is Nothing) OrElse (x.Length = 0) Then
                        With New CLS_DOC_GRL01
                            .CmpBase = SearchField
                            .Coord_Y = nField * 20
                            .Cve_Doc = TemplateId
                            .Dato_Gen = FieldDescription
                            .Documentacion = Documentation
                            .Idx_Tab = nField * 4
                            .Longitud = Length
                            .Nombre = FieldName
                            .O_Dato = "1"
                            .Plantilla = TemplateId
                            .Tipo_Sec = "E"
                            .Width = Width
                            ' This assignment replaces the "1" set above, so Mandatory decides
                            ' O_Dato.
                            .O_Dato = IIf(Mandatory, "1", "0")
                            .C_Dato = HelpId
                            nResult = .Insert
                        End With
                    End If

                Case FieldType.Fecha, FieldType.SINO
                    Dim bo As New CLS_DOC_GRL01
                    bo.Nombre = FieldName
                    bo.Cve_Doc = TemplateId

                    Dim x() As CLS_DOC_GRL01 = CLS_DOC_GRL01.SimpleHelp_FindBy(bo)
                    If (x Is Nothing) OrElse (x.Length = 0) Then
                        With New CLS_DOC_GRL01
                            .CmpBase = SearchField
                            .Coord_Y = nField * 20
                            .Cve_Doc = TemplateId
                            .Dato_Gen = FieldDescription
                            .Documentacion = Documentation
                            .Idx_Tab = nField * 4
                            .Longitud = Length
                            .Nombre = FieldName
                            .O_Dato = "1"
                            .F_Obs = If(FieldType = FieldType.SINO, "3", "1")
                            .Plantilla = TemplateId
                            .Tipo_Sec = "E"
                            ' Replaces the "1" set above; Mandatory decides O_Dato.
                            .O_Dato = IIf(Mandatory, "1", "0")
                            nResult = .Insert
                        End With
                    End If

                Case FieldType.Numero
                    Dim bo As New CLS_Doc_Num03
                    bo.Nombre = FieldName
                    bo.Cve_Doc = TemplateId

                    Dim x() As CLS_Doc_Num03 = CLS_Doc_Num03.SimpleHelp_FindBy(bo)
                    If (x Is Nothing) OrElse (x.Length = 0) Then
                        With New CLS_Doc_Num03
                            .CmpBase = SearchField
                            .Coord_Y = nField * 20
                            .Cve_Doc = TemplateId
                            .Dato_Num = FieldDescription
                            .Documentacion = Documentation
                            .Idx_Tab = nField * 4
                            .Nombre = FieldName
                            .O_Num = "1"
                            .Plantilla = TemplateId
                            .Tipo_Sec = "E"
                            ' Replaces the "1" set above; Mandatory decides O_Num.
                            .O_Num = IIf(Mandatory, "1", "0")
                            .C_Num = HelpId
                            nResult = .Insert
                        End With
                    End If

            End Select

            Return nResult

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function CreateBook(BookName As String, Description As String, IsForModule As Boolean, Interno As Boolean, HeaderHeight As Int16, ConnectionString As String) As Integer
        Try

            Dim bc As New CLS_Book With {.ConnectionString = ConnectionString}
            If Not bc.ChkifBookExists(BookName) Then
                ' Creamos una plantilla dummy
                Dim dummyTemplate As New CLS_Template
                dummyTemplate.Description = BookName
                dummyTemplate.PnlHeight = HeaderHeight
                dummyTemplate.TemplateType = 2
                ' The template is saved before the book. If the book cannot be created afterwards,
                ' this template is not removed.
                Dim templateId As Integer = dummyTemplate.Save
                dummyTemplate.Id = templateId
                If templateId < 0 Then
                    Throw New Exception("Ocurrió un problema por lo cual no se pudo crear la plantilla.")
                End If
                Return CreateBook(BookName, Description, IsForModule, dummyTemplate, Interno, ConnectionString)
            Else
                Throw New Exception("Ya existe un book con ese nombre.")
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function CreateBook(BookName As String, Description As String, IsForModule As Boolean, Template As CLS_Template, Interno As Boolean, ConnectionString As String) As Integer
        Try

            Dim bc As New CLS_Book With {.ConnectionString = ConnectionString}
            If Not bc.ChkifBookExists(BookName) Then
                If (Template IsNot Nothing) AndAlso (Template.Id > 0) Then
                    Dim bookInfo As New CLS_BookInfo
                    With bookInfo
                        ' A new book starts at folio 1, which BulkCopyDataTableToBookName reads as
                        ' a book with no documents yet.
                        .InitialFolio = 1
                        .ActualFolio = 1
                        .Description = Description
                        .IsInternalBook = Interno
                        .IsForModule = IsForModule
                        .Name = BookName
                        .TemplateId = Template.Id
                    End With
                    Dim bookId As Integer = bc.Save(bookInfo)
                    If bookId < 0 Then
                        Throw New Exception("Ocurrió un problema por lo cual no se pudo crear el book.")
                    End If
                    ' Runs after the book record is saved. If table creation fails, that record
                    ' stays.
                    Dim resp As Integer = bc.CreateNormalBookTables(bookInfo)
                    If resp < 0 Then
                        Throw New Exception("Ocurrió un problema por lo cual no se pudo crear la tabla de encabezado y detalle.")
                    End If
                    Return bookId
                Else
                    Throw New Exception("No ha especificado los datos de la plantilla.")
                End If
            Else
                Throw New Exception("Ya existe un book con ese nombre.")
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function CreateBookOnlyWithFixedFields(BookName As String, Description As String, IsMonthlyBook As Boolean, TemplateId As Integer, ConnectionString As String) As Integer
        Try

            Dim bc As New CLS_Book With {.ConnectionString = ConnectionString}
            If Not bc.ChkifBookExists(BookName) Then
                If TemplateId > 0 Then
                    Dim bookInfo As New CLS_BookInfo
                    With bookInfo
                        .InitialFolio = 1
                        .ActualFolio = 1
                        .Description = Description
                        .isMonthlyBook = IsMonthlyBook
                        .Name = BookName
                        .TemplateId = TemplateId
                        ' Fixed-field books are always flagged for module use.
                        .IsForModule = True
                    End With
                    Dim bookId As Integer = bc.Save(bookInfo)
                    If bookId < 0 Then
                        Throw New Exception("Ocurrió un problema por lo cual no se pudo crear el book.")
                    End If
                    If Not bc.CreateBookTablesOnlyFixedFields(bookId) Then
                        Throw New Exception("Ocurrió un problema por lo cual no se pudo crear la tabla de encabezado y detalle.")
                    End If
                    Return bookId
                Else
                    Throw New Exception("No ha especificado los datos de la plantilla.")
                End If
            Else
                Throw New Exception("Ya existe un book con ese nombre.")
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Funciones de ayuda "

    Public Function ParseRfcString(Rfc As String) As String
        ' Null or empty input is returned unchanged. Otherwise only hyphens and spaces are removed
        ' and case is kept, so "ABC-010101 XYZ" becomes "ABC010101XYZ".
        ParseRfcString = Rfc
        If Not String.IsNullOrEmpty(Rfc) Then
            ParseRfcString = Rfc.Trim
            ParseRfcString = Replace(ParseRfcString, "-", "")
            ParseRfcString = Replace(ParseRfcString, " ", "")
        End If
    End Function

    Public Function gfncIsTimeValid(ByVal strTime As String,
                                    Optional ByVal strTimeOptional As Boolean = True) As Boolean
        ' All spaces are removed first, so " 12 : 30 " is checked as "12:30".
        strTime = Replace(Trim$(strTime), " ", "")
        Dim strTimeSplited(0 To 2) As String
        Dim hourSplitChar As String = ":"

        If strTime = "" Then
            ' An empty time is valid only when strTimeOptional is True.
            Return strTimeOptional
        End If

        If Len(strTime) < 5 Or Len(strTime) > 8 Then Return False
        ' Hours must be two digits: "9:30" fails here, while "09:30" passes.
        If strTime.Substring(2, 1) <> hourSplitChar Then Return False

        ' Only hours and minutes are read. Up to three characters after the minutes, such as ":45"
        ' in "12:30:45", are not validated.
        strTimeSplited(0) = strTime.Substring(0, 2)
        strTimeSplited(1) = strTime.Substring(3, 2)

        If Not (IsNumeric(strTimeSplited(0)) And IsNumeric(strTimeSplited(1))) Then
            Return False
        End If


        If strTimeSplited(0) < "0" Or strTimeSplited(1) < "0" Then
            Return False
        End If

        ' Both parts are compared as two-character strings, which orders like numbers for "00" to
        ' "59".
        If strTimeSplited(0) < "0" Or strTimeSplited(0) > "23" Then
            Return False
        End If

        If strTimeSplited(1) < "0" Or strTimeSplited(1) > "59" Then
            Return False
        End If

        Return True
    End Function

    ' ----------------------------------------------------------------------------------
    ' RegistrationKey functions
    ' ----------------------------------------------------------------------------------
    ' Parameters: ApplicationKey - The Key Chosen for the Application that needs to be unlocked with a Key. NO SPACES please.
    '             UserName - A Username string unique to the end user.
    '             sFormat - The format of the output key. Each ampersand (&) is replaced with a key character.
    '             ValidCharacters - The characters which will become part of the eventual output key.
    ' Usage:  dim myvar as string or variant
    '         Key can be assigned like this:
    '         myvar = CreateKey("ApplicationKey", "TheUserName")
    '
    '         Check to see if key is good by using:
    '         myvar = IsGoodKey("ApplicationKey", "TheUserName", "UserRegistrationKey")
    '
    ' ----------------------------------------------------------------------------------

    Public Function CreateKey(ApplicationKey As String, UserName As String, Optional ByVal sFormat As String = DEFAULT_FORMAT, Optional ByVal ValidCharacters As String = VALID_CHARACTERS) As String
        Dim mysub As Integer = 0
        Dim mychar As String = String.Empty
        Dim mystring As String = String.Empty
        Dim myassoc As String = String.Empty
        Dim myValidString As String = String.Empty
        Dim x As Integer
        Dim sCleanUserName As String = String.Empty

        ' Make the name all lowercase.
        sCleanUserName = LCase(Trim(UserName))

        ' And if there is no user name, Raise and Error
        If Len(sCleanUserName) = 0 Then Throw New Exception("Nombre de usuario no valido")

        ' One key character is produced per ampersand in sFormat; DEFAULT_FORMAT gives 16.
        ' Characters are picked at position x Mod length + 1, so the first character is used last.
        ' With a 4-character name, x = 1, 2, 3, 4 picks positions 2, 3, 4, 1. An empty
        ' ApplicationKey makes Mod divide by zero and throws. The name is trimmed and lowercased
        ' first, but the second mixing step uses Len of the raw UserName. So surrounding spaces
        ' change the key, while letter case does not.
        For x = 1 To CountAmpersands(sFormat)

            ' What character from the User name?
            mychar = Mid$(sCleanUserName, x Mod Len(sCleanUserName) + 1, 1)

            ' Get the key to work with. One letter at a time.
            myValidString = Mid$(ApplicationKey, x Mod Len(ApplicationKey) + 1, 1)

            ' The first answer is generated algoritmically. 
            ' In this case by combining the sequence number, the length of the Application Key, and the Key letter itself.
            mysub = ((Asc(myValidString) * x * Len(ApplicationKey)) + 1) Mod Len(ValidCharacters) + 1

            ' Make the character in the Clean User Name different.
            mychar = Chr(Asc(mychar) Xor mysub)

            ' Combine it also with the length of the UserName.
            mysub = ((Asc(myValidString) * x * Len(UserName)) + 1) Mod Len(ValidCharacters) + 1

            ' Make the character in the Clean User Name different.
            mychar = Chr(Asc(mychar) Xor mysub)

            ' What is the valid letter from the valid string?
            ' The character is combined with the letter in the Key and the result is mapped (using mod)
            ' into the valid character string. The letter found is concatenated with the final string.
            mystring = CStr((Asc(mychar) Xor Asc(myValidString)) Mod Len(ValidCharacters) + 1)
            ' mystring holds a 1-based index from 1 to Len(ValidCharacters), which is 34 by
            ' default; Mid converts it back to a number. Both XOR masks also fall in that range, 1
            ' to 34.
            myassoc = myassoc & Mid$(ValidCharacters, mystring, 1)
        Next x

        ' Now, just format it like you want it to look and get on with life.
        Return Format(myassoc, sFormat)

    End Function

    ''' <summary>
    ''' Counts the "&amp;" placeholders. A format with none yields an empty key.
    ''' </summary>
    Private Function CountAmpersands(Format As String) As Integer
        Dim x As Integer = 0
        For j = 1 To Len(Format)
            If Mid(Format, j, 1) = "&" Then
                x = x + 1
            End If
        Next
        Return x
    End Function

    Public Function IsGoodKey(ApplicationKey As String, UserName As String, Key As String, Optional ByVal sFormat As String = DEFAULT_FORMAT, Optional ByVal ValidCharacters As String = VALID_CHARACTERS) As Boolean

        ' The comparison ignores case and surrounding spaces in Key. The same sFormat and
        ' ValidCharacters used to create the key must be passed here, or the recomputed key
        ' differs.
        If LCase(Trim(Key)) = LCase(CreateKey(ApplicationKey, UserName, sFormat, ValidCharacters)) Then
            Return True
        Else
            Return False
        End If

    End Function


#End Region

#Region " Files and Directory "

    ''' <summary>
    ''' Regresa todo el contenido de un archivo. Se puede emplear para recuperar el contenido de un XML
    ''' </summary>
    ''' <param name="FullPath">Directorio y nombre del archivo</param>
    ''' <param name="ErrInfo">Mensaje de error, en caso de haberlo</param>
    ''' <returns>Contenido del archivo</returns>
    ''' <remarks></remarks>
    Public Function GetFileContents(ByVal FullPath As String,
                           Optional ByRef ErrInfo As String = "") As String

        Dim strContents As String = Nothing
        Dim objReader As StreamReader
        Try

            objReader = New StreamReader(FullPath)
            strContents = objReader.ReadToEnd()
            objReader.Close()
            Return strContents

        Catch Ex As Exception
            ' On failure the error text goes to ErrInfo and the function returns Nothing.
            ErrInfo = Ex.Message
        End Try

    End Function

#End Region

#Region " DataSet Functions "

    ''' <summary>
    ''' Establece los valores nulos a un valor por default dependiendo del tipo de dato de la columna
    ''' </summary>
    ''' <param name="dsXML">Dataset al que se le van a establecer los campos por default</param>
    ''' <returns>0 en caso de error</returns>
    ''' <remarks></remarks>
    Public Function SetNullToDefaultValues(dsXML As DataSet) As Integer

        Try

            If (dsXML IsNot Nothing) AndAlso (dsXML.Tables.Count > 0) Then
                Dim defaultDate As DateTime

                For Each dt As DataTable In dsXML.Tables
                    If (dt.Rows.Count > 0) Then
                        For Each row As DataRow In dt.Rows
                            For Each col As DataColumn In dt.Columns
                                ' Whitespace-only values count as empty too and are overwritten.
                                If (row(col.ColumnName) Is DBNull.Value) OrElse (row(col.ColumnName).ToString.Trim = String.Empty) Then
                                    ' Dates default to 1 January 2000, strings to ".", numbers to
                                    ' 0 and booleans to False.
                                    defaultDate = New DateTime(2000, 1, 1)
                                    If col.DataType Is Type.GetType("System.String") Then
                                        row(col.ColumnName) = "."
                                    ElseIf col.DataType Is Type.GetType("System.Int32") OrElse col.DataType Is Type.GetType("System.Int64") OrElse col.DataType Is Type.GetType("System.Int16") Then
                                        row(col.ColumnName) = 0
                                    ElseIf col.DataType Is Type.GetType("System.DateTime") Then
                                        row(col.ColumnName) = defaultDate
                                    ElseIf col.DataType Is Type.GetType("System.Decimal") Then
                                        row(col.ColumnName) = 0.0
                                    ElseIf col.DataType Is Type.GetType("System.Double") OrElse col.DataType Is Type.GetType("System.Single") Then
                                        row(col.ColumnName) = 0.0
                                    ElseIf col.DataType Is Type.GetType("System.Boolean") Then
                                        row(col.ColumnName) = False
                                    Else
                                        col.DataType = Type.GetType("System.String")
                                        row(col.ColumnName) = "."
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
            End If

            ' Also returns 1 when the DataSet is null or has no tables; 0 only when an exception
            ' occurs.
            Return 1
        Catch ex As Exception
            Return 0
        End Try

    End Function

#End Region

#Region " Database para Servidor de Procesos "

    Public Function SQLIsLowerThan2005(ClientSQLVersion As String) As Boolean
        ' The major version is the part before the first dot. "8.00.2039" gives 8 and True;
        ' "9.00.1399" gives 9 and False. A non-numeric first part makes CInt throw.
        Dim sqlVersions() As String = Split(ClientSQLVersion, ".")
        If (sqlVersions IsNot Nothing) AndAlso (sqlVersions.Length > 0) Then
            Dim sqlVersion As Integer = CInt(sqlVersions(0))
            If sqlVersion < 9 Then
                Return True
            End If
        End If
        Return False
    End Function

#End Region

#Region " SQL Connection Strings "
    ''' <summary>
    ''' Devuelve la cadena de conexion del proyecto por ID
    ''' </summary>
    ''' <param name="ProjectId">ID del proyecto.</param>
    ''' <returns>Cadena de conexion. En caso de ProjectId = 0 se devuelve la cadena global. En caso de error, devuelve Nothing.</returns>
    ''' <remarks></remarks>
    Public Function GetProjectConnectionString(ProjectId As Integer) As String
        Try
            ' 0 or a negative id means the system database itself.
            If ProjectId <= 0 Then
                Return LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
            ' Inicializamos variables que requerimos.
            Dim project As CLS_ProjectInfo
            ' Invocamos el servicio de licencias.
            Dim chkProxy As New CLS_LicenseServiceProxy
            chkProxy.LicenseServiceActive()
            ' Buscamos el proyecto en la base de datos
            Dim clsChk As New CLS_Project
            ' The local system table is tried first. The license service is asked only when the
            ' project is not found there.
            project = clsChk.GetProjectFromSys(ProjectId)
            If (project Is Nothing) Then
                'Si no existe en la base de datos, buscamos en el web service
                project = chkProxy.GetProject(ProjectId)
            End If
            'en este punto ya se tiene el proyecto
            If ((project IsNot Nothing) AndAlso (project.Id > 0)) Then
                ' Built from the project's stored eBook server, user, password and database.
                Return SqlHelper.BuildSQLConnectionString(project.EbookServer, project.EbookUser, project.EbookPassword, project.EbookDatabase)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Any failure, including service errors, comes back as Nothing, so callers must check
            ' for it.
            Return Nothing
        End Try
    End Function
#End Region

#Region " Satellites "

    ''' <summary>
    ''' Verifica si el satelite esta activo en el proyecto conectado
    ''' </summary>
    ''' <param name="ProjectID">Id del proyecto</param>
    ''' <param name="ProgramCode">Codigo de aplicacion</param>
    ''' <returns>Nothing, si todo es correcto o el error encontrado</returns>
    ''' <remarks></remarks>
    Public Function GetSatelliteAlert(ProjectID As Integer, ProgramCode As String) As String
        Dim ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ' A project id of 0 or less uses the system connection.
        If (ProjectID > 0) Then
            ConnectionString = GetProjectConnectionString(ProjectID)
        End If

        Return GetSatelliteAlert(ConnectionString, ProgramCode)

    End Function

    ''' <summary>
    ''' Verifica si el satelite esta activo en el proyecto conectado
    ''' </summary>
    ''' <param name="ConnectionString">Cadena de conexion del proyecto</param>
    ''' <param name="ProgramCode">Codigo de aplicacion</param>
    ''' <returns>Nothing, si todo es correcto o el error encontrado</returns>
    ''' <remarks></remarks>
    Public Function GetSatelliteAlert(ConnectionString As String, ProgramCode As String) As String

        Try

            Dim bcSat As New CLS_SatelliteBAL With {.ConnectionString = ConnectionString}
            Dim satInfo As CLS_SatelliteInfo = bcSat.GetSatellite(ProgramCode)
            If (satInfo Is Nothing) Then
                Return String.Format("El proyecto configurado no tiene instalado {0}.", ProgramCode)
            ElseIf Not satInfo.IsActive Then
                Return String.Format("El proyecto configurado no tiene activado {0}.", ProgramCode)
            End If

            ' Nothing means the satellite is installed and active. Any text returned is a message
            ' for the user.
            Return Nothing
        Catch ex As Exception
            ' Connection and query errors come back as message text, not as exceptions.
            Return String.Format("No se pudo establecer la conexión con el proyecto configurado: {0}", ex.Message)
        End Try

    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Se ajusta el tamaño de una columna VARCHAR
    ''' </summary>
    ''' <param name="TableName">Nombre de la tabla que se va a modificar</param>
    ''' <param name="ColumnName">Nombre de la columna de la tabla</param>
    ''' <param name="NewLength">Nueva longitud de la columna</param>
    Public Sub AlterColumnVarchar(TableName As String, ColumnName As String, NewLength As Integer)
        Try
            If (Not String.IsNullOrWhiteSpace(TableName)) AndAlso (Not String.IsNullOrWhiteSpace(ColumnName)) AndAlso (NewLength > 0) Then
                Dim sqlScript As String = "declare @length int "
                ' If the table or column is not found, @length stays NULL, the comparison is not
                ' true, and nothing is altered.
                sqlScript += String.Format("select @length = character_maximum_length from information_schema.columns where table_name = '{0}' and column_name = '{1}' ", TableName, ColumnName)
                ' This only ever grows the column. It is altered only when its current length is
                ' below NewLength, so asking for 100 on a 200-character column leaves it
                ' unchanged. 4000 is the largest fixed nvarchar length in SQL Server, and anything
                ' above it switches to nvarchar(max).
                If NewLength <= 4000 Then
                    sqlScript += String.Format("if @length < {0} ", NewLength)
                    sqlScript += String.Format("alter table {0} alter column {1} nvarchar({2}) ", TableName, ColumnName, NewLength)
                Else
                    ' information_schema reports -1 for max-length columns, so a column that is
                    ' already nvarchar(max) is left alone.
                    sqlScript += "if @length <> -1 "
                    sqlScript += String.Format("alter table {0} alter column {1} nvarchar(max) ", TableName, ColumnName)
                End If
                ' Always runs against the system connection, whatever project the table belongs
                ' to.
                SqlHelper.ExecuteNonQuery(sqlScript, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("AlterColumnVarchar: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Bloquea un book existente para evitar modificaciones por parte de varios usuarios
    ''' </summary>
    ''' <param name="BookName">Nombre del book</param>
    ''' <param name="Id">Id del documento a bloquear</param>
    ''' <param name="transaction"></param>
    ''' <returns></returns>
    Public Function LockBookByUpdate(BookName As String, ByVal Id As Integer, transaction As CLS_SqlCommandWithTransaction) As Integer
        Try
            Dim bc As New CLS_MAESTRA
            Dim headerTable As String = bc.GetHeaderTableName(BookName)
            Dim detailTable As String = bc.GetDetailTableName(BookName)
            If (Not String.IsNullOrWhiteSpace(headerTable)) AndAlso (Not String.IsNullOrWhiteSpace(detailTable)) Then
                ' Setting NUM_DOC to itself changes no data. It does take update locks on the
                ' document's header and detail rows, held until the caller's transaction ends, so
                ' other writers to that document wait. Returns the combined affected-row count.
                Dim sqlScript As String = String.Format("UPDATE {0} SET NUM_DOC = NUM_DOC WHERE NUM_DOC = {1} {2}", headerTable, Id, vbCrLf)
                sqlScript += String.Format("UPDATE {0} SET NUM_DOC = NUM_DOC WHERE NUM_DOC = {1}", detailTable, Id)
                Return transaction.ExecuteNonQuery(sqlScript)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LockBookByUpdate :{0}", ex.Message))
        End Try
        ' Reached when either table name is blank. In an Integer function this yields 0.
        Return Nothing
    End Function

    Public Function GetReferenceVersionDll(ProgramCode As String, DllName As String) As String
        Try

            ' CodeBase is a URI ("file:///C:/App/x.dll"): its local path's folder is "C:\App" (on Linux "/App").
            Dim programPath As String = IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath)
            programPath = $"{programPath}{IO.Path.DirectorySeparatorChar}{ProgramCode}.exe"

            If Not IO.File.Exists(programPath) Then
                Throw New Exception($"No existe el ejecutable '{ProgramCode}'")
            End If

            ' LoadFile loads the executable into the current process just to read its references.
            Dim rfnL As IEnumerable(Of AssemblyName) = Assembly.LoadFile(programPath).GetReferencedAssemblies()
            ' Takes the highest-version reference whose name starts with DllName followed by ".v".
            ' When none matches, First throws and the method returns Nothing.
            Dim result = (From a In rfnL
                          Where a.Name.StartsWith($"{DllName}.v")
                          Order By a.Version Descending).First.Name.ToString()
            If Not String.IsNullOrEmpty(result) Then
                result += ".dll"
            End If

            Return result
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Permite crear una ayuda en caso de no existir
    ''' </summary>
    ''' <param name="bookName">Nombre del book al que se le va a crear la ayuda</param>
    ''' <param name="helpInfo">Información de la entidad a crear</param>
    ''' <param name="sufix">Se usa para la llave y descripción de la ayuda dentro de las dos cadenas se usa la cadena AF4 + idbook + sufix</param>
    ''' <returns>Id de la entidad</returns>
    Public Function GetOrCreateHelper(bookName As String, helpInfo As CLS_TabEstInfo, Optional sufix As String = "") As Integer
        Try
            If String.IsNullOrEmpty(bookName) Then Throw New Exception($"Nombre del book es nulo o vacio")
            If (helpInfo Is Nothing) Then Throw New Exception($"Entidad de la ayuda es nula")

            ' Looked up by the same description that is saved below. For example, book "Ventas"
            ' with sufix "X" gives "AYUDA-VentasX".
            Dim helpId As Integer = New CLS_HELP().GetHelpId($"AYUDA-{bookName}{sufix}")
            Dim bookInfo = New CLS_Book().GetBook(bookName)
            If (bookInfo Is Nothing) OrElse Not (bookInfo.Id > 0) Then Throw New Exception($"No existe info de la entidad del book")
            Return New CLS_HELP().Save(New CLS_TabEstInfo() With {
                                       .Id = helpId,
                                       .Header1 = helpInfo.Header1,
                                       .Field1 = helpInfo.Field1,
                                       .Header2 = helpInfo.Header2,
                                       .Field2 = helpInfo.Field2,
                                       .Code = $"AF4-{bookInfo.Id.ToString()}{sufix}",
                                       .Description = $"AYUDA-{bookName}{sufix}",
                                       .TableName = bookInfo.HeaderTableName,
                                       .FilterId = helpInfo.FilterId})
        Catch ex As Exception
            Throw New Exception($"GetOrCreateHelper: {ex.Message}{Environment.NewLine}")
        End Try
    End Function

    ''' <summary>
    ''' Permite crear un filtro en caso de no existir
    ''' </summary>
    ''' <param name="filterName">Nombre del filtro</param>
    ''' <param name="templateName">Nombre de la plantilla</param>
    ''' <param name="filterData">Información de la entidad a crear</param>
    ''' <returns>Id del nuevo filtro</returns>
    Public Function GetOrCreateFilter(filterName As String, templateName As String, filterData As List(Of CLS_TemplateFilters_Detail)) As Integer
        Try
            If String.IsNullOrEmpty(filterName) Then Throw New Exception($"Nombre del filtro es nulo o vacio")
            If String.IsNullOrEmpty(templateName) Then Throw New Exception($"Nombre de la plantilla es nulo o vacio")
            If (filterData Is Nothing) OrElse (filterData.Count = 0) Then Throw New Exception($"Entidad del filtro es nulo o vacio")

            Dim templateId As Integer = New CLS_Template(templateName).Id
            Dim filterId As Integer = 0
            Dim CLS_TemplateFiltersSmp As List(Of CLS_TemplateFilters) = CLS_TemplateFilters.FindBy(New CLS_TemplateFilters() With {.FilterDescription = filterName, .TemplateId = templateId})
            ' A filter with the same description on the same template is reused through its
            ' FilterId.
            If (CLS_TemplateFiltersSmp IsNot Nothing) AndAlso (CLS_TemplateFiltersSmp.Count > 0) Then filterId = CLS_TemplateFiltersSmp.First().FilterId

            Dim detailList As New List(Of CLS_TemplateFilters_Detail)
            Dim sec As Integer = 1
            For Each item In filterData
                ' Variables are numbered in list order as @ftro1, @ftro2 and so on, so reordering
                ' filterData renames them.
                detailList.Add(New CLS_TemplateFilters_Detail() With {.VariableName = $"@ftro{sec}",
                               .Concatena = item.Concatena, .FieldName = item.FieldName, .FieldDescription = item.FieldDescription, .FieldBookType = item.FieldBookType,
                               .SectionType = item.SectionType, .Operator = item.Operator, .DefValue = item.DefValue})
                sec += 1
            Next

            Dim clsFilter As New CLS_TemplateFilters() With {.FilterDescription = filterName, .FilterSelection = CLS_TemplateFilters.GenerateFilterString(detailList, True),
                .TemplateId = templateId, .FilterCollection = detailList, .FilterId = filterId}

            Dim res = clsFilter.Save()
            ' For an existing filter its own id is returned; otherwise whatever Save returned.
            Return IIf(filterId = 0, res, filterId)
        Catch ex As Exception
            Throw New Exception($"GetOrCreateHelper: {ex.Message}{Environment.NewLine}")
        End Try
    End Function

    ''' <summary>
    ''' Copia masivamente los datos desde un DataTable a un Book existente.
    ''' </summary>
    ''' <param name="DT">Datos a insertar</param>
    ''' <param name="Columns">Listado de mappeo de columnas del DataTable con la tabla del Book.</param>
    ''' <param name="BookName">Nombre del Book destino.</param>
    ''' <param name="ConnectionString">Cadena de conexion del proyecto.</param>
    ''' <returns>numero de registro padre</returns>
    ''' <remarks>** Se requiere manejar bloqueo de tablas </remarks>
    Public Function BulkCopyDataTableToBookName(ByVal DT As DataTable, ByVal Columns As List(Of SqlBulkCopyColumnMapping), ByVal BookName As String, ByVal ConnectionString As String) As Integer
        Dim cBook As New CLS_MAESTRA
        Dim headerTable As String = cBook.GetHeaderTableName(BookName)
        Dim sqlBCopy As SqlClient.SqlBulkCopy = Nothing
        Try

            If String.IsNullOrEmpty(headerTable) Then Throw New Exception("No existe el book o nombre incorrecto!")
            If String.IsNullOrEmpty(ConnectionString) Then Throw New Exception("Cadena de conexión en blanco o nulo!")
            sqlBCopy = New SqlClient.SqlBulkCopy(ConnectionString)
            ' Rows are loaded into the header table only; no detail rows are written.
            sqlBCopy.DestinationTableName = headerTable
            Dim folioActual As Integer
            ' The script always returns one row. When no active book has this name the value is
            ' NULL, TryParse leaves 0, and the next step turns it into 1.
            Integer.TryParse(SqlHelper.ExecuteScalar(String.Format("DECLARE @NUM_DOC INT SELECT TOP 1 @NUM_DOC = FOL_ACT FROM DBCONF_BLOQ WHERE DES_BLOQ = '{0}' AND ESTATUS = 'A' SELECT @NUM_DOC", Replace(BookName, "'", "''")), ConnectionString).ToString(), folioActual)
            If folioActual = 0 Then
                folioActual = 1
            End If
            Dim cveBloq As Integer
            ' Stays 0 when the book is not found, and that 0 is then written into CVE_BLOQ of the
            ' new rows.
            Integer.TryParse(SqlHelper.ExecuteScalar(String.Format("DECLARE @CVE_BLOQ INT SELECT TOP 1 @CVE_BLOQ = CVE_BLOQ FROM DBCONF_BLOQ WHERE DES_BLOQ = '{0}' AND ESTATUS = 'A' SELECT @CVE_BLOQ", Replace(BookName, "'", "''")), ConnectionString).ToString(), cveBloq)
            Dim Usuario As String = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
            If Columns IsNot Nothing AndAlso Columns.Count > 0 Then
                For index As Integer = 0 To Columns.Count - 1
                    sqlBCopy.ColumnMappings.Add(Columns(index).SourceColumn, Columns(index).DestinationColumn)
                Next
            End If
            ' Without mappings, SqlBulkCopy matches source and destination columns by ordinal
            ' position, so DT must then follow the header table's column order.
            sqlBCopy.WriteToServer(DT)
            If folioActual > 0 Then
                ' A current folio of 1 with no numbered document in the header table is a book
                ' with no documents yet. This includes the 0 turned into 1 above. The counter then
                ' starts at 0, so the first new row gets folio 1.
                If folioActual = 1 AndAlso CInt(SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0} WHERE NUM_DOC IS NOT NULL", headerTable), ConnectionString)) = 0 Then
                    folioActual = 0
                End If
                Dim sqlUpdateHeader As String = String.Format("DECLARE @NUM_DOC NUMERIC SET @NUM_DOC = {0} ", folioActual)
                ' This uses SQL Server's combined variable-and-column assignment. Each row whose
                ' NUM_DOC is still null gets the running value plus one, and @NUM_DOC carries that
                ' value to the next row. With folioActual 5 and three new rows, they get 6, 7 and
                ' 8. Only rows left null by the bulk load are numbered, so the column mappings
                ' must not fill NUM_DOC. Every numbered row also gets the current login and the
                ' book's CVE_BLOQ.
                sqlUpdateHeader += String.Format("UPDATE {0} SET @NUM_DOC = NUM_DOC = @NUM_DOC + 1, USUARIO = '{1}', CVE_BLOQ = {2} WHERE NUM_DOC IS NULL ", headerTable, Replace(Usuario, "'", "''"), cveBloq)
                SqlHelper.ExecuteNonQuery(sqlUpdateHeader, ConnectionString)
                ' The folio kept and returned is the largest absolute NUM_DOC in the whole header
                ' table, not just in this batch. After the 6 to 8 example it is 8, and that value
                ' is also written to FOL_ACT below.
                Integer.TryParse(SqlHelper.ExecuteScalar(String.Format("DECLARE @NUM_DOC INT SELECT TOP 1 @NUM_DOC = MAX(ABS(NUM_DOC)) FROM {0} SELECT @NUM_DOC", headerTable), ConnectionString).ToString(), folioActual)
            End If
            SqlHelper.ExecuteNonQuery(String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT = {0} WHERE CVE_BLOQ = {1} ", folioActual, cveBloq), ConnectionString)
            Return folioActual

        Catch ex As Exception
            Throw New Exception($"BulkCopyDataTableToBookName: {ex.Message}{Environment.NewLine}")
        Finally
            ' Closed on success and on failure. The bulk copy opened its own connection from
            ' ConnectionString.
            If sqlBCopy IsNot Nothing Then sqlBCopy.Close()
        End Try
    End Function


#End Region

End Module
End Namespace
