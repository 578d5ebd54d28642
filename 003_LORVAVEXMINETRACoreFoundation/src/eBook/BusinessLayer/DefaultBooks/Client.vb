Imports LORVAVEX.MINETRA.CoreFoundation.eBarcode.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBOOK.BusinessLayer.DefaultBooks
    ''' <summary>
    ''' Manages the client book named by BookName. Instance data methods pass client reads,
    ''' searches, saves and reports straight to the CLS_ClientDAL made in the constructor, while the
    ''' other members define the book and its surrounding configuration. ClientsFieldCollection
    ''' builds the field list that GetClientsBookStructure wraps with the book record, and building
    ''' it can already create lookup helps. The GetOrCreate members find records by a fixed
    ''' Description or code and create them only when missing, in most cases only while the client
    ''' book is registered. GetOrCreateDefaultIntegrador chains the schedule, the integrador save,
    ''' the subset link and the contacts tab in that order. Three methods patch fields of the
    ''' template already saved for the book.
    ''' </summary>
    Public Class Client
        Inherits CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_BaseDefaultBook
#Region "Variables Privadas"

        ''' <summary>
        ''' The only field this class declares besides its constants. Most non-Shared data methods
        ''' hand their arguments to this object unchanged, with no null or range checks of their
        ''' own, so the DAL decides what happens on Nothing, 0 or an empty string. Save is the
        ''' exception, because it tests for Nothing first. The Shared methods cannot reach this
        ''' instance. They work through book lookups or the global system connection string instead.
        ''' </summary>
        Dim m_ClientDAL As CLS_ClientDAL
        ''' <summary>
        ''' Every client-book lookup in this class goes through this name, whether by CLS_Book.GetId
        ''' or GetBook. So do Functions.GetHeaderTableName in the help methods and the binding
        ''' lookup in GetBindingTable. If GetId returns 0 for a renamed value, the GetOrCreate
        ''' methods that depend on the client book return 0 or Nothing and create nothing.
        ''' </summary>
        Public Const BookName As String = "eClient"
        ''' <summary>
        ''' These public codes are the lookup keys for the default integrador, subset and schedule.
        ''' Changing one makes the GetOrCreate methods miss the existing record and create a new
        ''' one.
        ''' </summary>
        Public Const m_DefaultIntegradorCode As String = "eIntegradorClientes"
        Public Const m_DefaultSubsetCode As String = "eSubconjuntoClientes"
        Public Const m_DefaultScheduleCode As String = "eAgendaCRM"
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' This version is written onto the template built in GetClientsBookStructure.
        ''' </summary>
        Public Const TemplateVersion As String = "4.7.0.9"

        ''' <summary>
        ''' The book name "eClient" is also used as the template description and the header table
        ''' name when the book structure is built.
        ''' </summary>
        Public Overrides ReadOnly Property Book_Name As String
            Get
                Return BookName
            End Get
        End Property
        ''' <summary>
        ''' Reads and writes the DAL's connection string directly. Each Client instance owns its own
        ''' DAL, so setting it affects only that instance.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_ClientDAL.ConnectionString
            End Get
            Set(ByVal Value As String)
                m_ClientDAL.ConnectionString = Value
            End Set
        End Property
#End Region

#Region "Constructores"
        ''' <summary>
        ''' The DAL is created here, and every instance member delegates to it. The Shared members
        ''' do not use it.
        ''' </summary>
        Sub New()
            m_ClientDAL = New CLS_ClientDAL
        End Sub
#End Region

#Region "Metodos Privados"
        ''' <summary>
        ''' Links the IdPais and IdEstado fields of the saved client template to their lookup helps.
        ''' Each field is changed only while its HelpId is still 0, so a help that was already
        ''' configured is never overwritten and the method can run again safely.
        ''' </summary>
        Public Overrides Sub VerifyHelpinFields()
            ' Both template fields go through the same steps: build a search object, take the
            ' first FindBy match, and save only when HelpId is still 0. The two help lookups run
            ' on every call, even when both fields already carry a help, so each call can still
            ' create a missing country or state help.
            Try

                ' The country and state helps are fetched or created before the template fields
                ' are looked up. They therefore exist even when the fields are missing from the
                ' template.
                Dim paisHelpId As Integer = Country.GetOrCreateHelp()
                Dim bookBAL As New CoreFoundation.eBook.BusinessLayer.CLS_Book
                ' bookInfo is used without a Nothing check, so the client book has to be
                ' registered before this runs. If GetBook comes back with Nothing, reading
                ' TemplateId raises a NullReferenceException, which the Catch below turns into a
                ' prefixed message.
                Dim bookInfo As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = bookBAL.GetBook(Client.BookName)

                Dim templateField As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                ' FieldName, SectionType and TemplateId are the values set on the search object
                ' handed to FindBy. "E" is the section type that every entry in
                ' ClientsFieldCollection is given, so it matches the fields created from that
                ' list.
                templateField.FieldName = "IdPais"
                templateField.SectionType = "E"
                templateField.TemplateId = bookInfo.TemplateId

                Dim templateFields As CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(templateField)
                ' A missing field, or a Nothing or empty result, is skipped silently, and only the
                ' first match is updated.
                If IsNothing(templateFields) = False AndAlso templateFields.Count > 0 Then
                    templateField = templateFields(0)
                    If templateField.HelpId = 0 Then
                        templateField.HelpId = paisHelpId
                        templateField.Save()
                    End If
                End If

                ' The state help is fetched only after the IdPais field has been saved. A failure
                ' from here on leaves IdPais linked and IdEstado untouched. A rerun then passes
                ' over IdPais, because its HelpId is no longer 0, and retries only the state side.
                Dim estadoHelpId As Integer = State.GetOrCreateHelp()

                ' The same variable is reused for a fresh search object for IdEstado. The object
                ' holding the IdPais result is not modified again.
                templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                templateField.FieldName = "IdEstado"
                templateField.SectionType = "E"
                templateField.TemplateId = bookInfo.TemplateId
                templateFields = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(templateField)
                If IsNothing(templateFields) = False AndAlso templateFields.Count > 0 Then
                    templateField = templateFields(0)
                    If templateField.HelpId = 0 Then
                        ' IdEstado is tied to IdPais so the state help is filtered by the chosen
                        ' country. The filter column is the country-id column of the state table.
                        ' The IdPais help is set up first so the parent exists.
                        templateField.ParentField = "IdPais"
                        templateField.FilterField = CoreFoundation.eBOOK.DataLayer.DefaultBooks.State.CountryIdField
                        templateField.HelpId = estadoHelpId
                        templateField.Save()
                    End If
                End If
            Catch ex As Exception
                ' Every exception from the lookups or saves ends here. Its message gets a prefix,
                ' is written to the console and is rethrown as a plain Exception with no
                ' InnerException, so callers receive the text but not the original exception type.
                Dim msg As String = String.Format("CompanyInfo.VerifyHelpinFields: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Devuelve el Id de la ayuda generada para el book, si no existe la crea.
        ''' </summary>
        Public Shared Function GetOrCreateHelp() As Integer
            ' The client book id is resolved first. When GetId gives 0 or less, nothing is
            ' searched or created and the method returns helpId's default of 0. Unlike
            ' GetOrCreateRFCHelp, this function has no Try, so errors from the book or help
            ' classes reach the caller unwrapped. GetOrCreateDefaultSchedule stores the result as
            ' Help1Id.
            Dim bookBAL As New CLS_Book
            Dim bookId As Integer = bookBAL.GetId(Client.BookName)
            ' The help is created over the client book's header table, whose name
            ' Functions.GetHeaderTableName derives from BookName. The name is computed before the
            ' bookId check, but only the create branch reads it.
            Dim tableName As String = Functions.GetHeaderTableName(Client.BookName)
            Dim helpId As Integer

            If bookId > 0 Then
                Dim helpBAL As New CoreFoundation.eBook.DataLayer.CLS_HELP
                Dim help As New CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo
                ' Only Description is set on the search object, so Description alone decides
                ' whether an existing help is reused. Field1, Code, Header1 and TableName are set
                ' on the same object after the search has missed, which turns the search object
                ' into the record that gets inserted.
                help.Description = "AYUDA-Empresas"
                Dim helps As List(Of CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo) = helpBAL.FindBy(help)
                ' Only the first match is used, so duplicates with the same Description do not
                ' cause an error.
                If IsNothing(helps) = False AndAlso helps.Count > 0 Then
                    helpId = helps(0).Id
                Else
                    help.Field1 = "NombreComercial"
                    ' Code embeds the client book id, so a book id of 12 gives the code "AF4-12".
                    ' GetOrCreateRFCHelp builds the identical code for its own help, so the two
                    ' helps are told apart only by their Description.
                    help.Code = String.Format("AF4-{0}", bookId.ToString)
                    help.Header1 = "Empresa"
                    help.TableName = tableName
                    ' The value Insert returns is what the caller receives as the help id. No
                    ' second lookup is made to confirm it.
                    helpId = helpBAL.Insert(help)
                End If
            End If
            Return helpId
        End Function

        ''' <summary>
        ''' Devuelve el Id de la ayuda generada para el book, si no existe la crea.
        ''' </summary>
        Public Shared Function GetOrCreateRFCHelp() As Integer
            ' Follows the same find-or-create pattern as GetOrCreateHelp, but for a two-column
            ' help, RFC then NombreComercial, stored under the Description "AYUDA-Empresas2". Here
            ' errors are caught, written to the console and rethrown as a new Exception with a
            ' message prefix.
            Try
                Dim bookBAL As New CLS_Book
                Dim bookId As Integer = bookBAL.GetId(Client.BookName)
                Dim tableName As String = Functions.GetHeaderTableName(Client.BookName)
                Dim helpId As Integer

                ' When the client book has no positive id, helpId keeps its default of 0, and that
                ' 0 is returned from inside the Try without any error.
                If bookId > 0 Then
                    Dim helpBAL As New CoreFoundation.eBook.DataLayer.CLS_HELP
                    Dim help As New CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo
                    help.Description = "AYUDA-Empresas2"
                    Dim helps As List(Of CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo) = helpBAL.FindBy(help)
                    If IsNothing(helps) = False AndAlso helps.Count > 0 Then
                        helpId = helps(0).Id
                    Else
                        ' Field1 with Header1 and Field2 with Header2 each pair a column name with
                        ' its header text. The second header, "Nombre Comercial", differs from its
                        ' column name only by the space.
                        help.Field1 = "RFC"
                        help.Field2 = "NombreComercial"
                        help.Code = String.Format("AF4-{0}", bookId.ToString)
                        help.Header1 = "RFC"
                        help.Header2 = "Nombre Comercial"
                        help.TableName = tableName
                        helpId = helpBAL.Insert(help)
                    End If
                End If
                Return helpId
            Catch ex As Exception
                Dim msg As String = String.Format("Client.GetOrCreateHelp: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Regresa el objeto de empresas por su ID
        ''' </summary>
        Public Function GetClient(ByVal Id As Long) As CLS_ClientInfo
            ' An Integer id passed by a caller widens to Long and resolves to this overload, not
            ' to the String overload that searches by RFC. The DAL decides what comes back when no
            ' client has that id.
            Return m_ClientDAL.GetClient(Id)
        End Function

        ''' <summary>
        ''' Permite obtener la tabla de empresas
        ''' </summary>
        Public Function GetClients() As List(Of CLS_ClientInfo)
            ' Returns the list the DAL builds. This method adds no filtering, ordering or error
            ' wrapping of its own.
            Return m_ClientDAL.GetClients()
        End Function

        ''' <summary>
        ''' Actualiza el campo de observacion del cliente indicado.
        ''' </summary>
        Public Function UpdateObservacion(id As Integer, observ As String) As Integer
            ' The id is an Integer here, while GetClient takes a Long. Both values go to the DAL
            ' unchanged, and its Integer result is returned as is.
            Return m_ClientDAL.UpdateObservacion(id, observ)
        End Function

        ''' <summary>
        ''' Buscar el cliente por RFC.
        ''' </summary>
        Public Function GetClient(ByVal RFC As String) As CLS_ClientInfo
            ' A String argument selects this overload over the Long one. The RFC text is passed on
            ' as given, with no trimming or case change in this class.
            Return m_ClientDAL.GetClient(RFC)
        End Function

        ''' <summary>
        ''' permite saber si el cliente por RFC ya existe.
        ''' </summary>
        Public Function ClientExists(ByVal RFC As String) As Boolean
            ' Save does not call this method. A caller that wants to avoid a second client with
            ' the same RFC has to check here before saving.
            Return m_ClientDAL.ClientExists(RFC)
        End Function

        ''' <summary>
        ''' Guarda los datos de la empresa
        ''' </summary>
        Public Function Save(ByVal Client As CLS_ClientInfo) As Integer
            ' The Id decides the branch: 0 inserts, and any other value, negative ones included,
            ' updates. For example, a new CLS_ClientInfo left at Id 0 is inserted and the DAL's
            ' Insert result is returned, while one read back with Id 57 is updated. The Id on the
            ' passed object is not set from the insert result here.
            Dim response As Integer
            Try
                If IsNothing(Client) = False Then
                    If Client.Id = 0 Then
                        response = m_ClientDAL.Insert(Client)
                    Else
                        response = m_ClientDAL.Update(Client)
                    End If
                Else
                    ' This Throw is caught by the Catch below. Callers therefore see "Client.Save:
                    ' No recibí el parámetro correcto..." and not the bare text.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                ' Both DAL failures and the Nothing check end here. The console line and the
                ' rethrown message carry the same prefixed text.
                Dim msg As String = String.Format("Client.Save: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return response
        End Function

        ''' <summary>
        ''' Resolves the binding id for a field of this book by passing the same field name for both
        ''' name arguments.
        ''' </summary>
        Public Function GetBindingTable(ByVal FieldName As String) As Integer
            ' A new CLS_TAB_EST is made on every call. It is given the constant BookName, so the
            ' lookup is for the client book whichever instance calls it, and the Integer
            ' GetBindingId returns is passed back unchanged.
            Dim help As New CLS_TAB_EST
            Return help.GetBindingId(BookName, FieldName, FieldName)
        End Function

        ''' <summary>
        ''' Genera la coleccion de campos para el book de empresas.
        ''' </summary>
        Public Shared Function ClientsFieldCollection() As CLS_Template_Field_Collection
            Try
                ' A new collection is built on every call, so each caller gets its own list. The
                ' helps resolved inside are looked up again each time, and created if they are
                ' missing.
                Dim collection As New CLS_Template_Field_Collection
                Dim field As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '--   Nota: La columna W no debe de usarse, 
                '-- ya que se usa para saber si el fiel se importa o no
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                'Campo auxiliar para Departamento
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                ' Each entry starts from a fresh CLS_Template_Fields before its properties are
                ' set, so no values carry over from one entry to the next. Any property a block
                ' does not set stays at a new instance's initial value, not at the previous
                ' entry's value.
                field.BaseField = 0
                field.Coord_X = 900
                field.Coord_Y = 100
                field.Description = "Desc Departamento"
                field.FieldName = "DescDepartamento"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 255
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 0
                field.Width = 150
                field.Hide = True
                collection.Add(field)

                'Campo auxiliar para Departamento
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.BaseField = 0
                field.Coord_X = 900
                field.Coord_Y = 80
                field.Description = "Departamento"
                field.FieldName = "Departamento"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 255
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 0
                field.Width = 150
                field.Hide = True
                collection.Add(field)


                'Campo auxiliar para la Descripcion de la Cuenta Contable
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.BaseField = 0
                field.Coord_X = 600
                field.Coord_Y = 310
                field.Description = "Desc Cta Contable"
                field.FieldName = "DescCtaContable"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 255
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 0
                field.Width = 150
                field.Hide = True
                collection.Add(field)

                ' RFC is given BaseField 1 and RazonSocial BaseField 2, while NombreComercial and
                ' the auxiliary fields above set 0.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.BaseField = 1
                field.Coord_X = 0
                field.Coord_Y = 0
                field.Description = "RFC"
                field.Documentation = "Rfc de la compania"
                field.FieldName = "RFC"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 20
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                ' The RFC is the only mandatory field here that has a special validation, and it
                ' is limited to 20 characters.
                field.SpecialValidation = "PersonaFisica_RFC"
                field.TabIndex = 0
                field.Width = 112
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.BaseField = 0
                field.Coord_X = 0
                field.Coord_Y = 20
                field.Description = "Nombre Comercial"
                field.Documentation = "Nombre Comercial de la compania"
                field.FieldName = "NombreComercial"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 4
                field.Width = 437
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.BaseField = 2
                field.Coord_X = 0
                field.Coord_Y = 40
                field.Description = "Razon Social"
                field.Documentation = "Razon Social de la compania"
                field.FieldName = "RazonSocial"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 8
                field.Width = 437
                collection.Add(field)

                ' From Calle on, the entries do not set BaseField, which leaves it at the value a
                ' new CLS_Template_Fields starts with.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 60
                field.Description = "Calle"
                field.Documentation = "Calle"
                field.FieldName = "Calle"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 500
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 12
                field.Width = 437
                collection.Add(field)

                ' The Coord_X 0 and Coord_X 325 entries interleave in the TabIndex sequence, which
                ' rises in steps of 4: Calle 12, Referencia 16, Colonia 20, NoInterior 24,
                ' Localidad 28, NoExterior 32, Municipio 36, CodigoPostal 40. A new field placed
                ' among them can take an unused number in a gap.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 325
                field.Coord_Y = 120
                field.Description = "No. Exterior"
                field.Documentation = "Numero Exterior"
                field.FieldName = "NoExterior"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 32
                field.Width = 112
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 325
                field.Coord_Y = 100
                field.Description = "No. Interior"
                field.Documentation = "Numero Interior"
                field.FieldName = "NoInterior"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 24
                field.Width = 112
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 80
                field.Description = "Referencia"
                field.Documentation = "Referencia"
                field.FieldName = "Referencia"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 16
                field.Width = 437
                collection.Add(field)

                ' The address block at Coord_X 0 steps down in Coord_Y by 20, from RFC at 0
                ' through Pais at 180, with Email at 201. The second column at Coord_X 325 runs
                ' from ClaveCliente at 0 down to Fax at 180.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 100
                field.Description = "Colonia"
                field.Documentation = "Colonia"
                field.FieldName = "Colonia"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 20
                field.Width = 200
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 120
                field.Description = "Localidad"
                field.Documentation = "Localidad"
                field.FieldName = "Localidad"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 28
                field.Width = 200
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 140
                field.Description = "Municipio"
                field.Documentation = "Municipio"
                field.FieldName = "Municipio"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 36
                field.Width = 200
                collection.Add(field)

                ' Estado and Pais here are free TEXTO fields. The numeric IdEstado and IdPais
                ' entries further down are the ones that VerifyHelpinFields later links to lookup
                ' helps.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 160
                field.Description = "Estado"
                field.Documentation = "Estado"
                field.FieldName = "Estado"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 44
                field.Width = 200
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 180
                field.Description = "Pais"
                field.Documentation = "Pais"
                field.FieldName = "Pais"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 300
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 52
                field.Width = 200
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 325
                field.Coord_Y = 140
                field.Description = "Codigo Postal"
                field.Documentation = "Codigo Postal"
                field.FieldName = "CodigoPostal"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Length = 100
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 40
                field.Width = 112
                collection.Add(field)

                ' ResidenciaFiscal is the first CLAVE-typed entry. Like every CLAVE field in this
                ' list except cveEjecutivo, it gets no HelpId here. CveCtaContable receives its
                ' help later, through cxcCampo_CveCtaContable.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 600
                field.Coord_Y = 20
                field.Description = "Residencia Fiscal"
                field.Documentation = "ResidenciaFiscal"
                field.FieldName = "ResidenciaFiscal"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Length = 100
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 42
                field.Width = 150
                collection.Add(field)

                ' NumRegIdTrib and the cveEjecutivo entry are the two entries in this list that
                ' set ActualizaChecka to True.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 585
                field.Coord_Y = 40
                field.Description = "Numero Registro Fiscal"
                field.Documentation = "NumRegIdTrib"
                field.FieldName = "NumRegIdTrib"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.ActualizaChecka = True
                field.Length = 100
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 44
                field.Width = 150
                collection.Add(field)

                ' UsoCFDI is mandatory and explicitly visible here. However, OcultarCamposCliente
                ' sets Hide on its saved template field, so whether it shows in a registered book
                ' depends on whether that method has been called.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 600
                field.Coord_Y = 60
                field.Description = "UsoCFDI"
                field.Documentation = "UsoCFDI"
                field.FieldName = "UsoCFDI"
                field.FieldType = "CLAVE"
                field.isMandatory = True
                field.Hide = False
                field.Length = 100
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 46
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 325
                field.Coord_Y = 160
                field.Description = "Telefono"
                field.Documentation = "Telefono"
                field.FieldName = "Telefono"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 100
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 48
                field.Width = 112
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 325
                field.Coord_Y = 180
                field.Description = "Fax"
                field.Documentation = "Fax"
                field.FieldName = "Fax"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 100
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 56
                field.Width = 112
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 201
                field.Description = "Email"
                field.Documentation = "Email"
                field.FieldName = "Email"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                ' Email is both mandatory and checked as an email address.
                field.IsEmail = True
                field.Length = 500
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 60
                field.Width = 437
                collection.Add(field)

                ' Web and Observaciones share Coord_X 0 and Coord_Y 360, and both are hidden.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 360
                field.Description = "Web"
                field.Documentation = "Web"
                field.FieldName = "Web"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 255
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 255
                field.Width = 437
                field.Hide = True
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 360
                field.Description = "Observaciones"
                field.Documentation = "Observaciones"
                field.FieldName = "Observaciones"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 250
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 62
                field.Width = 437
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 325
                field.Coord_Y = 0
                field.Description = "Clave [Cliente]:"
                field.Documentation = "Nombre Comercial de la compania"
                field.FieldName = "ClaveCliente"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 50
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 65
                field.Width = 112
                field.Hide = True
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 600
                field.Coord_Y = 20
                field.Description = "Clave [Proveedor]:"
                field.Documentation = "Nombre Comercial de la compania"
                field.FieldName = "ClaveProveedor"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Length = 50
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 70
                field.Width = 112
                field.Hide = True
                collection.Add(field)

                ' Clave is read-only and limited to 4 characters, the same length as the
                ' zero-padded strings from "0001" to "9999" that GetNextClientCode produces.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 900
                field.Coord_Y = 60
                field.Width = 150
                field.Description = "Clave"
                field.Documentation = "clave de la empresa."
                field.FieldName = "Clave"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 4
                field.Letter = ""
                field.Read_Only = True
                field.SectionType = "E"
                field.TabIndex = 75
                collection.Add(field)

                ' This entry opens a run of hidden NUMERO fields that carry the Letters C through
                ' H, from ParentId to MarketSegmentId. Each of them has a numeric DefaultValue of
                ' 0, except IsActive, which defaults to 1.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 250
                field.DefaultValue = 0
                field.Description = "EmpresaPadre"
                field.Documentation = "Id de la empresa padre de esta empresa."
                field.DefaultValue = 0
                field.FieldName = "ParentId"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "C"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 80
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 290
                field.Coord_Y = 290
                field.DefaultValue = 1
                field.Description = "Activo"
                field.Documentation = "Indica si la empresa está activa o no."
                field.FieldName = "IsActive"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "D"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 85
                field.Width = 150
                collection.Add(field)

                ' The DefaultValue of 0 is the first of the two values listed in this field's
                ' Documentation.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 290
                field.Coord_Y = 310
                field.DefaultValue = 0
                field.Description = "Tipo"
                field.Documentation = "En este campo se guarda si la empresa es nacional o extranjera, 0-Nacional, 1-Extranjera"
                field.FieldName = "RFCType"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "E"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 90
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 290
                field.DefaultValue = 0
                field.Description = "Giro"
                field.Documentation = "En este campo se guarda el id del giro correspondiente a esta empresa."
                field.FieldName = "CoreBusinessId"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "F"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 95
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 895
                field.Coord_Y = 20
                field.DefaultValue = 0
                field.Description = "Ejecutivo"
                field.Documentation = "En este campo se guarda el id del ejecutivo que atiende a este cliente."
                field.FieldName = "ExecutiveId"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "G"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 100
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 270
                field.DefaultValue = 0
                field.Description = "Segmento Mercado"
                field.Documentation = "En este campo se guarda el id del segmento de mercado a utilizar.."
                field.FieldName = "MarketSegmentId"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "H"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 105
                field.Width = 150
                collection.Add(field)

                ' IdPais and IdEstado are created here without a HelpId. VerifyHelpinFields
                ' attaches the country and state helps to the saved fields afterwards and ties
                ' IdEstado to IdPais.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 290
                field.Coord_Y = 230
                field.Description = "Pais"
                field.Documentation = "Pais en donde esta el domicilio Fiscal."
                field.FieldName = "IdPais"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 100
                field.Letter = "B"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 110
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 290
                field.Coord_Y = 250
                field.Description = "Estado"
                field.Documentation = "Estado del domicilio fiscal de la empresa."
                field.FieldName = "IdEstado"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 100
                field.Letter = "C"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 115
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 290
                field.Coord_Y = 270
                field.Description = "Telefono 2"
                field.Documentation = "Segundo Telefono de la empresa."
                field.FieldName = "Telefono2"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 100
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 120
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 230
                field.Description = "Estatus"
                field.Documentation = "Campo que sirve para indicar el estatus del cliente."
                field.FieldName = "StatusId"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "I"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 125
                field.Width = 150
                collection.Add(field)

                ' Hidden here, and hidden again by OcultarCamposCliente in the saved template. Its
                ' lookup help is attached only by cxcCampo_CveCtaContable, which matches it by the
                ' exact name "CveCtaContable".
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 600
                field.Coord_Y = 230
                field.Description = "Cuenta Contable"
                field.Documentation = "CveCtaContable del producto para Catalogo de Cuentas SINF cxc."
                field.FieldName = "CveCtaContable"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "I"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 130
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 900
                field.Coord_Y = 130
                field.Description = "Campo RefCliente"
                field.Documentation = "Campo RefCliente"
                field.FieldName = "RefCliente"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "I"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 125
                field.Width = 150
                collection.Add(field)

                ' Also one of the fields OcultarCamposCliente hides. That method finds it by the
                ' exact name "cxpFormaPago", so renaming this entry means the saved field is no
                ' longer found and is left as it is.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 901
                field.Coord_Y = 250
                field.Description = "Forma De Pago (cxp)"
                field.Documentation = "Forma de Pago hacia el Proveedor SINF cxp."
                field.FieldName = "cxpFormaPago"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = True
                field.Length = 100
                field.Letter = "I"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 125
                field.Width = 150
                collection.Add(field)

                ' DiasCredito is a visible NUMERO field with no DefaultValue set, unlike the
                ' hidden id fields above it.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 0
                field.Coord_Y = 310
                field.Description = "Dias Crédito"
                field.Documentation = "Dias de credito para el cliente."
                field.FieldName = "DiasCredito"
                field.FieldType = "NUMERO"
                field.isMandatory = False
                field.Hide = False
                field.Length = 50
                field.Letter = "J"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 125
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 580
                field.Coord_Y = 140
                field.Description = "Cuenta Bancaria Destino"
                field.Documentation = "Cuenta Bancaria Destino SAT2015"
                field.FieldName = "CtaDestSAT"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Width = 150
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 120
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 600
                field.Coord_Y = 160
                field.Description = "Banco SAT Destino"
                field.Documentation = "Banco SAT Destino"
                field.FieldName = "BancoDestNalSAT"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "I"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 125
                ' If the "eBank" book is not registered, this returns 0 and the field is left
                ' without a lookup help.
                field.HelpId = GetHelpCatalogoBancosSAT()
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 576
                field.Coord_Y = 180
                field.Description = "Banco Destino Extranjero"
                field.Documentation = "Banco Destino Extranjero SAT2015"
                field.FieldName = "BancoDestExtranjeroSAT"
                field.FieldType = "TEXTO"
                field.isMandatory = False
                field.Hide = True
                field.Length = 150
                field.Width = 150
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 120
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 885
                field.Coord_Y = 290
                field.Description = "Cuenta Contable [Extra]"
                field.Documentation = "CveCtaContableExtra del cliente/proveedor para Catalogo de Cuentas SINF CxC/CxP."
                field.FieldName = "CveCtaContableExtra"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "K"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 145
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 892
                field.Coord_Y = 270
                field.Description = "Depto Contable [Extra]"
                field.Documentation = "CveDeptoContableExtra del cliente/proveedor para Catalogo de Cuentas SINF CxC/CxP."
                field.FieldName = "CveDeptoContableExtra"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "L"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 150
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 900
                field.Coord_Y = 230
                field.Width = 150
                field.Description = "Numero Cta Pago"
                field.Documentation = "Numero de cuenta default que usa el cliente para pagar."
                field.FieldName = "NumCtaPago"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 155
                collection.Add(field)

                ' AgrupadorSAT and the two account fields after ValidaCtaContable are visible
                ' CLAVE entries limited to 10 characters.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
                field.Coord_X = 600
                field.Coord_Y = 80
                field.Description = "AgrupadorSAT"
                field.Documentation = "Código agrupador del SAT"
                field.FieldName = "AgrupadorSAT"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = False
                field.Length = 10
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 160
                field.Width = 150
                collection.Add(field)

                ' ValidaCtaContable is the only SINO-typed field in the list. It defaults to the
                ' string "1", whereas the NUMERO fields are given numeric defaults.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
                field.Coord_X = 600
                field.Coord_Y = 121
                field.Description = "Valida Cuenta Contable"
                field.Documentation = "Campo para indicar si se valida cuenta contable"
                field.FieldName = "ValidaCtaContable"
                field.FieldType = "SINO"
                field.DefaultValue = "1"
                field.isMandatory = False
                field.Hide = False
                field.Length = 10
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 165
                field.Width = 150
                collection.Add(field)
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

                field.Coord_X = 575
                field.Coord_Y = 100
                field.Description = "CuentaMonedaExtranjera"
                field.Documentation = "CuentaMonedaExtranjera"
                field.FieldName = "CtaMonedaExtran"
                field.FieldType = "CLAVE"
                field.DefaultValue = ""
                field.isMandatory = False
                field.Hide = False
                field.Length = 10
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 165
                field.Width = 150
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

                field.Coord_X = 601
                field.Coord_Y = 214
                field.Description = "Cuenta complementaria M.EXT"
                field.Documentation = "Cuenta complementaria M.EXT"""
                field.FieldName = "CtaComplementar"
                field.FieldType = "CLAVE"
                field.DefaultValue = ""
                field.isMandatory = False
                field.Hide = False
                field.Length = 10
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 165
                collection.Add(field)

                ' Grupo sets only a few properties, so isMandatory, Hide, Read_Only, Letter and
                ' Documentation stay at a new instance's initial values. Its TabIndex of 304 is
                ' the highest in the list.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Description = "Grupo"
                field.SectionType = "E"
                field.FieldType = "TEXTO"
                field.Length = 50
                field.TabIndex = 304
                field.FieldName = "Grupo"
                field.Coord_X = 600
                field.Coord_Y = 250
                field.Width = 150
                collection.Add(field)

                ' The two payment-flow keys differ in name, description, position and Letter, IC
                ' versus IP. They share TabIndex 130 and the other settings.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
                field.Coord_X = 575
                field.Coord_Y = 340
                field.Width = 150
                field.Description = "Cve Flujo Pagos Clientes"
                field.Documentation = "Cve Flujo Pagos Clientes"
                field.FieldName = "CveFlujoPagosClientes"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "IC"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 130
                collection.Add(field)

                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
                field.Coord_X = 549
                field.Coord_Y = 360
                field.Width = 150
                field.Description = "Cve Flujo Pagos Proveedores"
                field.Documentation = "Cve Flujo Pagos Proveedores"
                field.FieldName = "CveFlujoPagosProv"
                field.FieldType = "CLAVE"
                field.isMandatory = False
                field.Hide = True
                field.Length = 50
                field.Letter = "IP"
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 130
                collection.Add(field)

                ' Like Grupo, ValInterna relies on a new instance's initial values for everything
                ' it does not set.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Description = "ValInterna"
                field.SectionType = "E"
                field.FieldType = "TEXTO"
                field.Length = 100
                field.TabIndex = 134
                field.FieldName = "ValInterna"
                field.Coord_X = 600
                field.Coord_Y = 270
                field.Width = 150
                collection.Add(field)

                ' cveEjecutivo is marked as a key field and binds to a column of the same name.
                ' Resolving its HelpId may create the executive help while the list is being
                ' built.
                collection.Add(New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "cveEjecutivo", .Description = "Ejecutivo de Ventas", .isMandatory = False, .SectionType = "E", .ParentField = "", .FilterField = "", .BindingField = "cveEjecutivo", .isKeyField = True,
                         .FieldType = "CLAVE", .Hide = False, .ActualizaChecka = True, .isPassword = False, .PasswordTable = 0, .Length = 50, .Validation = "", .TabIndex = 152, .BaseField = 0,
                         .WebService = "", .Unique = False, .Multiple = False, .Formula = "", .Letter = "", .CalculationOrder = 0, .Read_Only = False, .Definitive = False, .Documentation = "",
                         .SpecialValidation = "", .SpecialFunction = "", .AutomaticSpecialFunction = False, .View = 0, .DefaultValue = "", .HourType = False, .PageIndex = 0, .Coord_X = 900,
                         .Coord_Y = 0, .Width = 150, .isTotalizable = False, .MultiLine = False, .HelpId = CLS_EjecutivoVentasBAL.GetOrCreateHelpCveEjecutivo()})

                ' RegimenFiscalReceptor is the last entry and one of the visible mandatory fields.
                ' It is plain TEXTO with no lookup help tied to it here.
                field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                field.Coord_X = 600
                field.Coord_Y = 290
                field.Description = "Regimen Fiscal"
                field.Documentation = "Regimen Fiscal"
                field.FieldName = "RegimenFiscalReceptor"
                field.FieldType = "TEXTO"
                field.isMandatory = True
                field.Hide = False
                field.Length = 100
                field.Letter = ""
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 156
                field.Width = 150
                collection.Add(field)

                Return collection
            Catch ex As Exception
                ' Any failure while building, including one from GetHelpCatalogoBancosSAT or the
                ' executive help call, discards the partial collection. Nothing here removes helps
                ' that those calls already created.
                Dim msg As String = String.Format("Client.ClientsFieldCollection: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Finds the "AYUDA-BancosSAT" help over the "eBank" book's header table, creating it with
        ''' Status 1 when it is missing. Returns 0 when that book is not registered or has no
        ''' positive Id.
        ''' </summary>
        Public Shared Function GetHelpCatalogoBancosSAT() As Integer
            Try
                Dim bookBAL As New CLS_Book
                Dim bookInfo As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = bookBAL.GetBook("eBank")
                Dim helpId As Integer
                If IsNothing(bookInfo) = False AndAlso bookInfo.Id > 0 Then
                    Dim helpBAL As New CoreFoundation.eBook.BusinessLayer.CLS_HELP
                    Dim help As New CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo
                    help.Description = "AYUDA-BancosSAT"
                    ' The search is by Description only, so an existing help is reused whatever
                    ' its table or code.
                    Dim helps As List(Of CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo) = helpBAL.FindBy(help)
                    If IsNothing(helps) = False AndAlso helps.Count > 0 Then
                        helpId = helps(0).Id
                    Else
                        help.Field1 = "Clave"
                        help.Field2 = "NombreCorto"
                        help.Header1 = "Clave"
                        help.Header2 = "NombreCorto"
                        ' The help reads from the bank book's own header table. The table name is
                        ' not derived from the client book.
                        help.TableName = bookInfo.HeaderTableName
                        help.Code = "AF4-" & bookInfo.Id.ToString
                        help.Status = 1
                        ' Creation goes through the business-layer CLS_HELP and its Save, with
                        ' Status set to 1. GetOrCreateHelp and GetOrCreateRFCHelp use the
                        ' data-layer class's Insert and set no Status. With an eBank book id of 3,
                        ' the code written here is "AF4-3".
                        helpId = helpBAL.Save(help)
                    End If
                End If
                Return helpId
            Catch ex As Exception
                ' Rethrows the caught exception object as it is, with no message prefix and no
                ' console output, unlike most other handlers in this class.
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Devuelve la estructura del book de empresas.
        ''' </summary>
        Public Function GetClientsBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Try
                ' This text goes separately to the CLS_BookStructure constructor. It is not
                ' BookInfo.Description, which is set to "Clientes".
                Dim Description As String = "Book para almacenar los datos de las empresas clientes."

                Dim BookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                ' Both folio values start at 1 on the book record built here.
                BookInfo.ActualFolio = 1
                BookInfo.InitialFolio = 1
                ' The book is stamped with the login of the current global user, so this is
                ' expected to run with a user signed in.
                BookInfo.LastUser = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
                BookInfo.Name = Client.BookName
                BookInfo.Description = "Clientes"
                BookInfo.HeaderTableName = Client.BookName
                BookInfo.Status = CoreFoundation.eBook.EntityObjects.CLS_BookInfo.eStatus.active
                ' MandatoryProcess and MandatoryParameters are stored as literal text. The
                ' &-prefixed tokens are not expanded or replaced in this method.
                BookInfo.MandatoryProcess = "SINF.EXE"
                BookInfo.MandatoryParameters = "&USR &PASS PA C &NUM_DOC"

                Dim Template As New CoreFoundation.eBook.BusinessLayer.CLS_Template
                Template.Description = Client.BookName
                ' Building the field list here can create helps in the database before the
                ' structure itself is saved.
                Template.Fields = ClientsFieldCollection()
                Template.Version = Client.TemplateVersion
                ' AssemblyName is passed through from the caller unchanged. The structure bundles
                ' it with the book record, the long description and the template whose field list
                ' was just built.
                Return New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, BookInfo, Description, Template)
            Catch ex As Exception
                Dim msg As String = String.Format("Client.GetClientBookStruct: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Obtiene todas las empresas si importar su estado.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            ' Pass-through. The DAL decides which columns and rows the help table holds.
            Return m_ClientDAL.GetSimpleHelpTable()
        End Function

        ''' <summary>
        ''' Permite obtener un DataTable de empresas obteniendolas por su clave.
        ''' </summary>
        Public Function GetClientsByClave(ByVal Clave As String) As DataTable
            ' Returns a DataTable rather than a typed list, so callers read the columns by the
            ' names the DAL gives them.
            Return m_ClientDAL.GetClientsByClave(Clave)
        End Function

        ''' <summary>
        ''' Errors are written to the console and rethrown. This overload uses the DAL's own
        ''' connection and is not part of any caller transaction.
        ''' </summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo) As List(Of CLS_ClientInfo)
            Dim response As List(Of CLS_ClientInfo) = Nothing
            Try
                ' The exception is written to the console and rethrown as the same object. The
                ' caller therefore sees the DAL's own exception type, not a wrapped one like Save
                ' produces.
                response = m_ClientDAL.FindBy(Client)
            Catch ex As Exception
                Console.WriteLine(String.Format("Clients.FindBy: {0}", ex.Message))
                Throw ex
            End Try
            Return response
        End Function

        ''' <summary>
        ''' This overload runs the search inside the caller's transaction, so it can see rows that
        ''' transaction has not yet committed.
        ''' </summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo, ByVal Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As List(Of CLS_ClientInfo)
            Dim response As List(Of CLS_ClientInfo) = Nothing
            Try
                response = m_ClientDAL.FindBy(Client, Transaction)
            Catch ex As Exception
                Console.WriteLine(String.Format("Clients.FindBy: {0}", ex.Message))
                Throw ex
            End Try
            Return response
        End Function

        ''' <summary>
        ''' Hands the rows to the DAL and returns its Boolean. This class neither checks the rows
        ''' nor changes their state itself.
        ''' </summary>
        Public Function UpdateClientTree(ByVal Rows() As DataRow) As Boolean
            Return m_ClientDAL.UpdateClientTree(Rows)
        End Function

        ''' <summary>
        ''' Regresa la siguiente clave disponible para asignar al cliente.
        ''' Siempre es numerica de cuatro digitos de longitud.
        ''' </summary>
        Public Shared Function GetNextClientCode() As String
            ' response stays Nothing unless one of the two branches below assigns it.
            Dim response As String = Nothing
            Try
                ' Reads the highest "clave" already assigned in dbEmpresasENC among rows with
                ' num_doc > 0, using the system connection string from the global configuration
                ' rather than this class's ConnectionString, since the method is Shared and has no
                ' DAL instance.
                Dim LastClientCode As Object = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLFunctions.GetLastAssignedKey("dbEmpresasENC", "clave", "num_doc > 0", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If IsNothing(LastClientCode) = False Then
                    ' DBNull means no qualifying row has a key yet, so numbering starts at "0001".
                    If IsDBNull(LastClientCode) Then
                        response = "0001"
                    ElseIf IsNumeric(LastClientCode) AndAlso CInt(LastClientCode) + 1 < 10000 Then
                        ' A numeric last key is incremented and padded to four digits. For
                        ' example, "0041" becomes 41 + 1 and is returned as "0042". When the key
                        ' is 9999 or is not numeric, neither branch assigns, and the method
                        ' returns Nothing without raising an error.
                        response = (CInt(LastClientCode) + 1).ToString("0000")
                    End If
                Else
                    ' A Nothing result from the key lookup is treated as a failure. It is rethrown
                    ' through the Catch below with the "ClientBAL.GetNextClientCode: " prefix
                    ' added.
                    Throw New Exception("No pude obtener la clave a asignar en la empresa.")
                End If
            Catch ex As Exception
                ' The throw for a Nothing lookup result and any error from the lookup itself both
                ' end here with the same prefixed message.
                Dim msg As String = String.Format("ClientBAL.GetNextClientCode: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return response
        End Function

#Region "SimpleSearch"
        ''' <summary>
        ''' The twelve filters go to the DAL in the same order they arrive. Several adjacent Integer
        ''' parameters would still compile if swapped, so the two parameter lists have to stay
        ''' aligned. How 0 or empty values are treated is decided by the DAL.
        ''' </summary>
        Public Function GetSimpleSearchTable(ByVal ComercialName As String, ByVal RFC As String, ByVal Code As String, ByVal CoreBusinessId As Integer, ByVal ExecutiveId As Integer, ByVal MarketSegmentId As Integer,
                                             ByVal StatusId As Integer, ByVal ContactName As String, ByVal CountryId As Integer, ByVal StateId As Integer, ByVal Phone As String, ByVal CampainId As Integer) As DataTable
            Return m_ClientDAL.GetSimpleSearchTable(ComercialName, RFC, Code, CoreBusinessId,
                                                    ExecutiveId, MarketSegmentId, StatusId, ContactName, CountryId, StateId, Phone, CampainId)
        End Function
#End Region

        ''' <summary>
        ''' The hotel id and date range are handed over unchanged. This method does not check that
        ''' InitialDate comes before FinalDate.
        ''' </summary>
        Public Function GetClientTreeProduction(ByVal HotelId As Integer, ByVal InitialDate As Date, ByVal FinalDate As Date) As DataTable
            Return m_ClientDAL.GetClientTreeProduction(HotelId, InitialDate, FinalDate)
        End Function

        ''' <summary>
        ''' Pass-through with no parameters. The DAL shapes the report table.
        ''' </summary>
        Public Function GetSimpleTreeReport() As DataTable
            Return m_ClientDAL.GetSimpleTreeReport()
        End Function

        ''' <summary>
        ''' Regresa el resultado del reporte de produccion para tree.
        ''' </summary>
        ''' <remarks>Similar al tree Tabla Estadistica</remarks>
        Public Function GetStatisticReport(ByVal CloseDate As DateTime, ByVal HotelId As Integer, ByVal StatCode1 As String, ByVal StatCode2 As String) As DataTable
            ' The close date, hotel id and both stat codes reach the DAL in the order given.
            ' Swapping the two code strings would still compile.
            Return m_ClientDAL.GetStatisticReport(CloseDate, HotelId, StatCode1, StatCode2)
        End Function

#Region "Configuaracion de Interface"
        ''' <summary>
        ''' Looks the integrador up by its fixed code first. An existing record with Id &gt; 0 is
        ''' returned untouched, so repeated calls create nothing. Returns Nothing when the client
        ''' book is not registered.
        ''' </summary>
        Public Function GetOrCreateDefaultIntegrador() As CLS_IntegradorConfigInfo
            Dim integrador As CLS_IntegradorConfigInfo = Nothing
            Dim integradorConfigBAL As New CLS_IntegradorConfigBAL
            ' A returned object whose Id is 0 or less counts as not found, so the create path runs
            ' for it.
            Dim integradorInfo As CLS_IntegradorConfigInfo = integradorConfigBAL.GetEntityObject(m_DefaultIntegradorCode)
            If IsNothing(integradorInfo) = False AndAlso integradorInfo.Id > 0 Then
                integrador = integradorInfo
            Else
                Dim bookBAL As New CLS_Book
                ' With no registered client book, the create path is skipped and Nothing is
                ' returned, even when the lookup above gave back an object with an Id of 0 or
                ' less.
                Dim bookId As Integer = bookBAL.GetId(Client.BookName)

                If bookId > 0 Then
                    ' The schedule has to exist before the integrador is saved, because its Id is
                    ' copied into ScheduleId below. While the "Agenda_Sistema" book is not
                    ' registered, GetOrCreateDefaultSchedule returns Nothing and ScheduleId stays 0.
                    Dim scheduleInfo As CLS_ScheduleConfigInfo = GetOrCreateDefaultSchedule()

                    ' An object returned with Id <= 0 is reused and filled in. A new instance is
                    ' created only when the lookup returned Nothing.
                    If IsNothing(integradorInfo) = True Then
                        integradorInfo = New CLS_IntegradorConfigInfo
                    End If
                    integradorInfo.BookId = bookId
                    integradorInfo.Clave = m_DefaultIntegradorCode
                    integradorInfo.Descripcion = "Integrador default del sistema para ver los clientes."
                    integradorInfo.Nombre = "Integrador Clientes"
                    integradorInfo.ScheduleId = If(scheduleInfo Is Nothing, 0, scheduleInfo.Id)
                    integradorInfo.UsarAgenda = True
                    ' Saving here assigns the Id, and both the subset link and the contacts tab
                    ' below need that Id. Keep this Save ahead of them.
                    integradorInfo.Id = integradorConfigBAL.Save(integradorInfo)

                    ' bookId was already found positive for the same book name, so
                    ' GetOrCreateDefaultSubset reaches its create branch with that id rather than
                    ' returning Nothing. Its Id and Title are read directly.
                    Dim permisosSubconjutoInfo As CLS_SubsetInfo = GetOrCreateDefaultSubset()
                    'Primero tenemos que dar de alta los permisos para todos los Subconjuntos.
                    Dim subconjuntoIntegradorBAL As New CLS_SubConjuntosIntegradorBAL()
                    Dim subconjuntoIntegradorInfo As New CLS_SubConjuntosIntegradorInfo()
                    subconjuntoIntegradorInfo.IntegradorId = integradorInfo.Id
                    subconjuntoIntegradorInfo.SubconjuntoId = permisosSubconjutoInfo.Id
                    subconjuntoIntegradorInfo.SubconjuntoName = permisosSubconjutoInfo.Title
                    ' The link is saved each time the create path runs. A rerun reaches this point
                    ' only when the integrador lookup above did not find a record with a positive
                    ' Id.
                    subconjuntoIntegradorBAL.Save(subconjuntoIntegradorInfo)

                    ' The contacts tab is added only when the "eEndUser" book exists. Without that
                    ' book, the integrador is still returned, just without the tab.
                    Dim userBookId As Integer = bookBAL.GetId("eEndUser")

                    If userBookId > 0 Then
                        Dim integradorPestanaBAL As New CLS_IntegradorPestanasBAL
                        Dim integradorPestanaInfo As New CLS_IntegradorPestanasInfo
                        integradorPestanaInfo.BookId = userBookId
                        integradorPestanaInfo.IdConfiguracion = integradorInfo.Id
                        ' Searching by BookId and IdConfiguracion before saving means a rerun does
                        ' not add a second "Contactos" tab to the same integrador.
                        Dim PestanasExistentes As List(Of CLS_IntegradorPestanasInfo) = integradorPestanaBAL.FindBy(integradorPestanaInfo)

                        If IsNothing(PestanasExistentes) = True OrElse PestanasExistentes.Count <= 0 Then
                            integradorPestanaInfo.BookId = userBookId
                            integradorPestanaInfo.IdConfiguracion = integradorInfo.Id
                            integradorPestanaInfo.OrderIndex = 1
                            integradorPestanaInfo.PageDescription = "Pestaña de creación de contactos de los clientes."
                            integradorPestanaInfo.PageName = "Contactos"
                            ' Contacts point to their client through the ClientId field, one
                            ' client to many contacts.
                            integradorPestanaInfo.RelationFieldName = "ClientId"
                            integradorPestanaInfo.RelationType = CLS_IntegradorPestanasInfo.eRelationType.one_to_many
                            integradorPestanaBAL.Save(integradorPestanaInfo)
                        End If
                    End If
                    integrador = integradorInfo
                End If
            End If
            Return integrador
        End Function

        ''' <summary>
        ''' The schedule is found only by its code, and an existing one is returned as stored. It is
        ''' created only when the "Agenda_Sistema" book is registered; otherwise the result is
        ''' Nothing.
        ''' </summary>
        Public Function GetOrCreateDefaultSchedule() As CLS_ScheduleConfigInfo
            Dim schedule As CLS_ScheduleConfigInfo = Nothing
            Dim scheduleConfigBAL As New CLS_ScheduleConfigBAL
            Dim scheduleInfo As CLS_ScheduleConfigInfo = scheduleConfigBAL.GetScheduleConfig(m_DefaultScheduleCode)
            If IsNothing(scheduleInfo) = False Then
                schedule = scheduleInfo
            Else
                Dim bookBAL As New CLS_Book
                Dim bookId As Integer = bookBAL.GetId("Agenda_Sistema")
                If bookId > 0 Then
                    scheduleInfo = New CLS_ScheduleConfigInfo
                    scheduleInfo.BookId = bookId
                    scheduleInfo.Code = m_DefaultScheduleCode
                    scheduleInfo.Description = "Agenda que permite llevar los seguimientos a los clientes."
                    ' This may create the "AYUDA-Empresas" help as a side effect. The value is 0
                    ' when the client book is not registered yet.
                    scheduleInfo.Help1Id = GetOrCreateHelp()
                    scheduleInfo.Name = "Seguimiento a Clientes"
                    scheduleInfo.EsAvanzada = "N"
                    ' Save's result becomes the schedule's Id. GetOrCreateDefaultIntegrador copies
                    ' that Id into ScheduleId.
                    scheduleInfo.Id = scheduleConfigBAL.Save(scheduleInfo)
                    schedule = scheduleInfo
                End If
            End If
            Return schedule
        End Function

        ''' <summary>
        ''' The default subset is found by code, or created over the client book (SourceType book,
        ''' SourceId = client book id). Returns Nothing when the client book is not registered.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
            Dim subset As CLS_SubsetInfo = Nothing
            Dim subsetBAL As New CLS_SubSet
            Dim subsetInfo As CLS_SubsetInfo = subsetBAL.GetSubSetConfiguration(m_DefaultSubsetCode)
            If IsNothing(subsetInfo) = False Then
                subset = subsetInfo
            Else
                Dim bookBAL As New CLS_Book
                Dim bookId As Integer = bookBAL.GetId(Client.BookName)
                If bookId > 0 Then
                    subsetInfo = New CLS_SubsetInfo
                    subsetInfo.AllowEdit = True
                    subsetInfo.AllowNew = True
                    subsetInfo.Code = m_DefaultSubsetCode
                    subsetInfo.DisplayEmailButton = True
                    subsetInfo.DisplayExcelButton = True
                    subsetInfo.DisplayPreviewButton = True
                    subsetInfo.SourceId = bookId
                    subsetInfo.SourceType = CLS_SubsetInfo.eSubSetSourceType.book
                    subsetInfo.Title = "Todos los Clientes"
                    ' The Id from Save is written back onto the returned object.
                    ' GetOrCreateDefaultIntegrador reads that Id together with Title when it links
                    ' the subset.
                    subsetInfo.Id = subsetBAL.Save(subsetInfo)
                    subset = subsetInfo
                End If
            End If
            Return subset
        End Function
#End Region

        ''' <summary>
        ''' A third GetClient overload, taking both an RFC and an Integer id. The pair goes to the
        ''' DAL unchanged, and the DAL decides how the two are combined.
        ''' </summary>
        Public Function GetClient(ByVal RFC As String, ByVal ID As Integer) As CLS_ClientInfo
            Return m_ClientDAL.GetClient(RFC, ID)
        End Function

        ''' <summary>
        ''' Oculta los campos de CveCtaContable, UsoCFDI, FormaPago
        ''' </summary>
        Public Sub OcultarCamposCliente()
            ' Runs the same find-first-and-save step for three fields, CveCtaContable,
            ' cxpFormaPago and UsoCFDI, each looked up on its own in the saved client template. A
            ' field that FindBy does not return is skipped without error, and one that is already
            ' hidden is saved again. bookInfo is read without a Nothing check, so the client book
            ' has to be registered.
            Try
                Dim bookBAL As New CLS_Book
                Dim bookInfo As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = bookBAL.GetBook(Client.BookName)

                Dim field As CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields() With
                   {
                   .FieldName = "CveCtaContable",
                   .SectionType = "E",
                   .TemplateId = bookInfo.TemplateId
                   }

                Dim cveCtaContableFields As CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(field)
                If IsNothing(cveCtaContableFields) = False AndAlso cveCtaContableFields.Count > 0 Then
                    field = cveCtaContableFields(0)
                    field.Hide = True
                    field.Save()
                End If

                Dim fieldCXPFormaPago As CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields() With
                   {
                   .FieldName = "cxpFormaPago",
                   .SectionType = "E",
                   .TemplateId = bookInfo.TemplateId
                   }

                Dim formaPagoFields As CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(fieldCXPFormaPago)
                If IsNothing(formaPagoFields) = False AndAlso formaPagoFields.Count > 0 Then
                    fieldCXPFormaPago = formaPagoFields(0)
                    fieldCXPFormaPago.Hide = True
                    fieldCXPFormaPago.Save()
                End If

                Dim fieldUsoCFDI As CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields() With
                   {
                   .FieldName = "UsoCFDI",
                   .SectionType = "E",
                   .TemplateId = bookInfo.TemplateId
                   }

                Dim usoCfdiFields As CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(fieldUsoCFDI)
                If IsNothing(usoCfdiFields) = False AndAlso usoCfdiFields.Count > 0 Then
                    fieldUsoCFDI = usoCfdiFields(0)
                    fieldUsoCFDI.Hide = True
                    fieldUsoCFDI.Save()
                End If

            Catch ex As Exception
                ' The message gets a prefix and is rethrown, but unlike the other wrapping
                ' handlers in this class, nothing is written to the console.
                Throw New Exception(String.Format("CLS_Client.OcultarCamposCliente: {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Attaches the client account help to CveCtaContable in the saved template. It never
        ''' creates that help, so nothing changes until a help with this Description exists. Unlike
        ''' VerifyHelpinFields, it replaces whatever HelpId the field already had.
        ''' </summary>
        Public Shared Sub cxcCampo_CveCtaContable()
            Dim bookBAL As New CLS_Book
            Dim bookInfo As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = bookBAL.GetBook(Client.BookName)
            Dim fieldBal As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            ' HelpIdEcc starts at 0 and controls the Try block below. A help that is found but has
            ' an Id of 0 or less is ignored as well.
            Dim HelpIdEcc As Integer = 0
            'VERIFICA SI EXISTE LA AYUDA DE Cuentas contables de clientes.
            Dim helpBAL As New CoreFoundation.eBook.BusinessLayer.CLS_HELP
            Dim help As New CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo
            help.Description = "AYUDA-eCuentasContablesClientes(Nivel8)"
            ' This lookup and GetBook run before the Try. Any exception they raise reaches the
            ' caller directly instead of going through the Catch.
            Dim helps As List(Of CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo) = helpBAL.FindBy(help)
            If helps IsNot Nothing AndAlso helps.Count > 0 Then
                HelpIdEcc = helps(0).Id
            End If

            Try
                If HelpIdEcc > 0 Then
                    fieldBal.FieldName = "CveCtaContable"
                    fieldBal.SectionType = "E"
                    ' fieldBal first serves as the search object and is then replaced by the first
                    ' match. The object that gets saved is therefore the one FindBy returned, not
                    ' the search object.
                    fieldBal.TemplateId = bookInfo.TemplateId
                    Dim templFl As CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(fieldBal)
                    If IsNothing(templFl) = False AndAlso templFl.Count > 0 Then
                        fieldBal = templFl(0)
                        fieldBal.HelpId = HelpIdEcc
                        fieldBal.Save()
                    End If
                End If

            Catch ex As Exception
                ' Rethrows the same exception object, with no prefix and no console output.
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Shared pass-through to the DAL that lists clients with no account assigned. It does not
        ''' use an instance connection string.
        ''' </summary>
        Public Shared Function cxc_ObtenClientesSinCuenta() As DataTable
            Return CLS_ClientDAL.cxc_ObtenClientesSinCuenta()
        End Function
    End Class
End Namespace
