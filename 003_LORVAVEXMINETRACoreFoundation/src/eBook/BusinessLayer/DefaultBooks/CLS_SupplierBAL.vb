Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBOOK.BusinessLayer.DefaultBooks
    ''' <summary>
    ''' Business layer of the eSupplier book. It reads and saves suppliers through CLS_SupplierDAO,
    ''' defines the supplier template fields, and creates the default subset, integrador, tab and
    ''' lookup help when they are missing.
    ''' </summary>
    Public Class CLS_SupplierBAL
        Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_BaseDefaultBook
        ''' <summary>
        ''' Name of the supplier book. It is used to find the book and its template, and with "User"
        ''' appended it names the supplier users book.
        ''' </summary>
        Public Const BookName As String = "eSupplier"
        ''' <summary>
        ''' Within this class this DAO only holds ConnectionString. GetSupplier, Save, FindBy and
        ''' the other data methods each create their own CLS_SupplierDAO and copy the string into
        ''' it, so no supplier is read or written through this instance.
        ''' </summary>
        Dim m_SupplierDAO As New CLS_SupplierDAO
        ''' <summary>
        ''' The connection string is stored on m_SupplierDAO. Each method, Save included, copies it
        ''' from there into its own DAO, so it has to be set before any call.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                ' The value is read from the field's DAO and is not cached on this class. A later
                ' Set is therefore seen by the next call of any data method, because each of them
                ' reads this property when it starts.
                Return m_SupplierDAO.ConnectionString
            End Get
            Set(value As String)
                ' A write affects only calls that begin after it. A DAO that a running method has
                ' already created keeps the string it copied, so changing this mid-call does not
                ' redirect that call.
                m_SupplierDAO.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Each call builds its own DAO and copies only the connection string, so calls share no
        ''' other DAO state.
        ''' </summary>
        Public Function GetSupplier(Id As Integer) As CLS_SupplierInfo
            ' A new DAO per call makes the connection string a call-time value: set
            ' ConnectionString to another value between two GetSupplier calls and the second call
            ' uses the new one, while the first call's result is untouched.
            Dim l_SupplierDAO As CLS_SupplierDAO
            l_SupplierDAO = New CLS_SupplierDAO
            l_SupplierDAO.ConnectionString = ConnectionString
            ' The DAO's entity is returned as it is. Whatever the DAO yields for an Id it cannot
            ' find reaches the caller unchanged, because this layer adds no check.
            Return l_SupplierDAO.GetEntityObject(Id)
        End Function
        ''' <summary>
        ''' Same per-call DAO pattern as GetSupplier, keyed by the Rfc text instead of the numeric
        ''' Id. The string is passed on without trimming or case changes, so any normalization is
        ''' left to the DAO.
        ''' </summary>
        Public Function GetEntityObjectByRfc(Rfc As String) As CLS_SupplierInfo
            Dim l_SupplierDAO As CLS_SupplierDAO
            l_SupplierDAO = New CLS_SupplierDAO
            l_SupplierDAO.ConnectionString = ConnectionString
            Return l_SupplierDAO.GetEntityObjectByRfc(Rfc)
        End Function
        ''' <summary>
        ''' Calls GetEntityObjects with no filter and returns the DAO's list directly. To narrow the
        ''' result, FindBy takes a CLS_SupplierInfo filter instead.
        ''' </summary>
        Public Function GetSuppliers() As List(Of CLS_SupplierInfo)
            Dim l_SupplierDAO As CLS_SupplierDAO
            l_SupplierDAO = New CLS_SupplierDAO
            l_SupplierDAO.ConnectionString = ConnectionString
            Return l_SupplierDAO.GetEntityObjects
        End Function

        ''' <summary>
        ''' Shadows hides any base-class member with the same name. A call made through a
        ''' CLS_BaseDefaultBook reference does not reach this method.
        ''' </summary>
        Public Shadows Function UpdateObservacion(id As Integer, observ As String) As Integer
            ' The id and text go to the DAO untouched, and its integer result comes back as it is.
            ' This method adds no check on id or observ, so the DAO decides what an unknown id or
            ' an empty text does.
            Dim l_SupplierDAO As CLS_SupplierDAO
            l_SupplierDAO = New CLS_SupplierDAO
            l_SupplierDAO.ConnectionString = ConnectionString
            Return l_SupplierDAO.UpdateObservacion(id, observ)
        End Function
        ''' <summary>
        ''' Id 0 marks a new supplier and goes to Insert. Any other Id, including a negative one,
        ''' goes to Update. The DAO's result is returned unchanged.
        ''' </summary>
        Public Function Save(SupplierInfo As CLS_SupplierInfo) As Integer
            ' Creating the DAO and testing the Id both happen inside the Try. A Nothing
            ' SupplierInfo therefore raises a NullReferenceException at the Id test, and the Catch
            ' passes it on to the caller.
            Try
                Dim l_SupplierDAO As New CLS_SupplierDAO
                With l_SupplierDAO
                    .ConnectionString = ConnectionString
                    ' Worked cases: a supplier object whose Id is still 0 goes to Insert, and one
                    ' whose Id is 15 goes to Update. Inserting therefore needs Id left at 0 on a
                    ' new object.
                    If SupplierInfo.Id = 0 Then
                        ' Returning inside the With block leaves both the With and the Try
                        ' straight away, so no code after the If runs on either branch.
                        Return .Insert(SupplierInfo)

                    Else
                        Return .Update(SupplierInfo)
                    End If
                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' A Visual Basic class member with no access modifier is Public, so other code can call
        ''' this overload. It reads ConnectionString when it is called, like the other lookups, and
        ''' hands the filter object to the DAO unchanged.
        ''' </summary>
        Function FindBy(SupplierInfo As CLS_SupplierInfo) As List(Of CLS_SupplierInfo)
            Dim l_SupplierDAO As CLS_SupplierDAO
            l_SupplierDAO = New CLS_SupplierDAO
            l_SupplierDAO.ConnectionString = ConnectionString
            Return l_SupplierDAO.FindBy(SupplierInfo)
        End Function
        ''' <summary>
        ''' Uses the caller's transaction instead of a connection string, so the search runs inside
        ''' that transaction.
        ''' </summary>
        Function FindBy(SupplierInfo As CLS_SupplierInfo, Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As List(Of CLS_SupplierInfo)
            ' This overload takes the same filter as the one above but gives the DAO the caller's
            ' transaction. ConnectionString is not read anywhere in this method.
            Dim l_SupplierDAO As CLS_SupplierDAO
            l_SupplierDAO = New CLS_SupplierDAO
            l_SupplierDAO.Transaction = Transaction
            Return l_SupplierDAO.FindBy(SupplierInfo)
        End Function

        ''' <summary>
        ''' These codes are the lookup keys for the default integrador and subset. Changing one
        ''' makes the GetOrCreate methods miss the existing record and create a new one.
        ''' </summary>
        Public Const m_DefaultIntegradorCode As String = "eIntegradorProveedores"
        ''' <summary>
        ''' Both codes are Public constants, so other code can use these same strings to look up the
        ''' default records that the methods below create.
        ''' </summary>
        Public Const m_DefaultSubsetCode As String = "eSubconjuntoProveedores"
        ''' <summary>
        ''' Version stamped on the eSupplier template built by GetBookStructure.
        ''' </summary>
        Public Const TemplateVersion As String = "4.7.0.9"
        ''' <summary>
        ''' Returns the default supplier subset. On first use it creates the subset with edit, new,
        ''' e-mail, Excel and preview enabled and the eSupplier book as source.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
            ' Starts as Nothing, which is the value returned when no subset is found and the
            ' eSupplier book has no id above 0.
            Dim l_SubsetInfo As CLS_SubsetInfo = Nothing
            ' The same CLS_SubSet instance does both the lookup below and the later Save.
            Dim l_SubsetBAL As New CLS_SubSet
            ' The subset is looked up by m_DefaultSubsetCode. The saved subset carries that Code,
            ' so later calls find it instead of creating another.
            Dim l_SubsetConfiguration As CLS_SubsetInfo = l_SubsetBAL.GetSubSetConfiguration(m_DefaultSubsetCode)
            ' A subset that is found is returned exactly as stored. None of the flags or the title
            ' set on the create path are applied to it again, so changes made to it elsewhere are
            ' kept.
            If l_SubsetConfiguration Is Nothing = False Then
                l_SubsetInfo = l_SubsetConfiguration
            Else
                Dim l_Book As New CLS_Book
                ' The book id is looked up only on the create path, so returning an existing
                ' subset needs no book lookup.
                Dim l_BookId = l_Book.GetId(BookName)
                ' While the eSupplier book is not registered, nothing is created and the method
                ' returns Nothing.
                If l_BookId > 0 Then
                    l_SubsetInfo = New CLS_SubsetInfo
                    l_SubsetInfo.AllowEdit = True
                    l_SubsetInfo.AllowNew = True
                    l_SubsetInfo.Code = m_DefaultSubsetCode
                    l_SubsetInfo.DisplayEmailButton = True
                    l_SubsetInfo.DisplayExcelButton = True
                    l_SubsetInfo.DisplayPreviewButton = True
                    ' SourceId together with SourceType Book ties the subset to the eSupplier book
                    ' found above. For example, a book id of 7 gives SourceId 7.
                    l_SubsetInfo.SourceId = l_BookId
                    l_SubsetInfo.SourceType = CLS_SubsetInfo.eSubSetSourceType.Book
                    ' GetOrCreateDefaultIntegrador copies this title into SubconjuntoName when it
                    ' links the subset to the integrador.
                    l_SubsetInfo.Title = "Todos los Proveedores"
                    ' The Id returned by Save is kept on the object so callers can link the
                    ' subset, as GetOrCreateDefaultIntegrador does with its Id and Title.
                    l_SubsetInfo.Id = l_SubsetBAL.Save(l_SubsetInfo)
                End If
            End If
            Return l_SubsetInfo
        End Function
        ''' <summary>
        ''' Returns the default supplier integrador. On first use it saves the configuration, links
        ''' the default subset to it and, when the users book exists, adds its first tab.
        ''' </summary>
        Public Function GetOrCreateDefaultIntegrador() As CLS_IntegradorConfigInfo
            ' Stays Nothing unless a configuration is found with an Id above 0 or one is created.
            ' Nothing is returned when the eSupplier book has no id above 0.
            Dim l_IntegradorConfigInfo As CLS_IntegradorConfigInfo = Nothing
            Dim l_IntegradorConfigBAL As New CLS_IntegradorConfigBAL
            ' The lookup uses m_DefaultIntegradorCode, and the create path writes that same value
            ' into Clave before saving. That is how a later call finds the saved configuration
            ' instead of creating another.
            Dim l_Configuration As CLS_IntegradorConfigInfo = l_IntegradorConfigBAL.GetEntityObject(m_DefaultIntegradorCode)
            ' An existing configuration counts only when its Id is above 0. A record returned with
            ' Id 0 is not discarded: it is filled in below and saved, keeping any other values it
            ' already held.
            If l_Configuration Is Nothing = False AndAlso l_Configuration.Id > 0 Then
                ' A configuration that is found is returned without checking its subset link or
                ' its tab. Both of those are set up only on the create path below.
                l_IntegradorConfigInfo = l_Configuration
            Else
                Dim l_Book As New CLS_Book
                ' The same CLS_Book instance is used again further down to look up the users book.
                Dim l_BookId = l_Book.GetId(BookName)
                ' While the eSupplier book is not registered, nothing is created and the method
                ' returns Nothing.
                If l_BookId > 0 Then
                    If l_Configuration Is Nothing Then
                        l_Configuration = New CLS_IntegradorConfigInfo
                    End If
                    ' On this path these five assignments overwrite whatever a reused
                    ' configuration held in BookId, Clave, Descripcion, Nombre and UsarAgenda. The
                    ' record that gets saved carries these values whatever it had before.
                    l_Configuration.BookId = l_BookId
                    l_Configuration.Clave = m_DefaultIntegradorCode
                    l_Configuration.Descripcion = "Integrador default del sistema para ver los Proveedores."
                    l_Configuration.Nombre = "Integrador Proveedores"
                    l_Configuration.UsarAgenda = True
                    ' The Id returned by Save is needed before the subset link and the tab lookup
                    ' below, because both key on it.
                    l_Configuration.Id = l_IntegradorConfigBAL.Save(l_Configuration)
                    ' This runs only after BookName resolved to an id above 0, the same condition
                    ' GetOrCreateDefaultSubset needs to create its subset. An existing subset is
                    ' reused and a missing one is created here.
                    Dim l_Subset = GetOrCreateDefaultSubset()
                    ' The link record joins the integrador and the subset by their ids and stores
                    ' the subset title as its name. It is built fresh, so it carries nothing from
                    ' earlier link records.
                    Dim l_CLS_SubConjuntosIntegradorBAL As New CLS_SubConjuntosIntegradorBAL
                    Dim l_SubConjuntosIntegradorInfo As New CLS_SubConjuntosIntegradorInfo
                    l_SubConjuntosIntegradorInfo.IntegradorId = l_Configuration.Id
                    ' l_Subset comes from GetOrCreateDefaultSubset. Its Id is either the stored Id
                    ' of a subset that was found or the value returned by that method's Save.
                    l_SubConjuntosIntegradorInfo.SubconjuntoId = l_Subset.Id
                    l_SubConjuntosIntegradorInfo.SubconjuntoName = l_Subset.Title
                    ' This link is saved only on this create path, that is, when no configuration
                    ' with Id above 0 was found.
                    l_CLS_SubConjuntosIntegradorBAL.Save(l_SubConjuntosIntegradorInfo)
                    ' The tab belongs to the supplier users book, named as in
                    ' GetBookStructureSupplierUsers. If that book is not registered, the
                    ' integrador is still returned, only without the tab.
                    Dim l_UserBookId = l_Book.GetId(BookName & "User")
                    If l_UserBookId > 0 Then
                        Dim l_IntegradorPestanasBAL As New CLS_IntegradorPestanasBAL
                        ' Only BookId and IdConfiguracion are set on the filter before the search.
                        ' The tab fields are filled in later, and only when nothing is found.
                        Dim l_IntegradorPestanasInfoFilter As New CLS_IntegradorPestanasInfo
                        l_IntegradorPestanasInfoFilter.BookId = l_UserBookId
                        l_IntegradorPestanasInfoFilter.IdConfiguracion = l_Configuration.Id

                        ' A tab is added only when none exists for this book and configuration, so
                        ' repeated runs do not stack duplicates.
                        Dim l_ExistingPestanas As List(Of CLS_IntegradorPestanasInfo) = l_IntegradorPestanasBAL.FindBy(l_IntegradorPestanasInfoFilter)

                        ' A Nothing result and an empty list both count as no tab, so either one
                        ' leads to the create branch.
                        If l_ExistingPestanas Is Nothing OrElse l_ExistingPestanas.Count <= 0 Then

                            ' The search filter object is reused as the record to save. BookId and
                            ' IdConfiguracion already hold these values from the search.
                            l_IntegradorPestanasInfoFilter.BookId = l_UserBookId
                            l_IntegradorPestanasInfoFilter.IdConfiguracion = l_Configuration.Id
                            ' The single tab created here gets OrderIndex 1, a page name and a
                            ' description. The search filter keeps these values because it is the
                            ' object that gets saved.
                            l_IntegradorPestanasInfoFilter.OrderIndex = 1
                            l_IntegradorPestanasInfoFilter.PageDescription = "Pestaña de creación de contactos de los clientes."
                            l_IntegradorPestanasInfoFilter.PageName = "Contactos"
                            ' The tab relates to the header through the field named ClientId,
                            ' using the header-versus-detail filter relation.
                            l_IntegradorPestanasInfoFilter.RelationFieldName = "ClientId"
                            l_IntegradorPestanasInfoFilter.RelationType = CLS_IntegradorPestanasInfo.eRelationType.HeaderVsDetailFilter
                            ' The result of this Save is not kept. The method returns the
                            ' configuration, not the tab.
                            l_IntegradorPestanasBAL.Save(l_IntegradorPestanasInfoFilter)
                        End If
                    End If
                    ' The configuration now holds the Id from its own Save, so a caller can use it
                    ' as a key right away.
                    l_IntegradorConfigInfo = l_Configuration
                End If
            End If
            Return l_IntegradorConfigInfo
        End Function
        ''' <summary>
        ''' Builds the full field list of the eSupplier template. Columns sit at X 0, 325, 600 and
        ''' 900, with rows 20 apart. Fields with Hide = True stay in the template.
        ''' </summary>
        Public Shared Function SuppliersFieldCollection() As CLS_Template_Field_Collection
            ' Shared, so GetBookStructure and other code can build the field list without an
            ' instance. Every field is built and added inside one Try, so a single failure, such
            ' as a help lookup, discards the whole list and no partial collection is returned.
            Try

                Dim SupplierFieldCollection As New CLS_Template_Field_Collection

                Dim TemplateFiel As New eBook.BusinessLayer.CLS_Template_Fields


                'PTA000LTK

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' A new CLS_Template_Fields object is made for each field, so setting properties
                ' for the next field cannot change one that has already been added. The first
                ' three fields sit in the right-hand columns and are all created with Hide = True.
                TemplateFiel.BaseField = 0
                TemplateFiel.Coord_X = 900
                TemplateFiel.Coord_Y = 100
                TemplateFiel.Description = "Desc Departamento"
                TemplateFiel.FieldName = "DescDepartamento"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 255
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 0
                TemplateFiel.Width = 150
                TemplateFiel.Hide = True
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.BaseField = 0
                TemplateFiel.Coord_X = 900
                ' Departamento at Y 80 and DescDepartamento at Y 100 are one 20-unit row apart in
                ' the X 900 column.
                TemplateFiel.Coord_Y = 80
                TemplateFiel.Description = "Departamento"
                TemplateFiel.FieldName = "Departamento"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 255
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 0
                TemplateFiel.Width = 150
                TemplateFiel.Hide = True
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.BaseField = 0
                TemplateFiel.Coord_X = 600
                ' DescCtaContable sits in column 600 at Y 310. CveCtaContable, further down the
                ' list, sits in the same column at Y 230.
                TemplateFiel.Coord_Y = 310
                TemplateFiel.Description = "Desc Cta Contable"
                TemplateFiel.FieldName = "DescCtaContable"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 255
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 0
                TemplateFiel.Width = 150
                TemplateFiel.Hide = True
                SupplierFieldCollection.Add(TemplateFiel)

                'Fin PTA000LTK


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields

                ' RFC is base field 1 and RazonSocial is base field 2; the other fields use 0 or
                ' the default. RFC is mandatory, limited to 20 characters and checked by the
                ' PersonaFisica_RFC special validation.
                TemplateFiel.BaseField = 1
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 0
                TemplateFiel.Description = "RFC"
                TemplateFiel.Documentation = "Rfc de la compania"
                TemplateFiel.FieldName = "RFC"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 20
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.SpecialValidation = "PersonaFisica_RFC"
                TemplateFiel.TabIndex = 0
                TemplateFiel.Width = 112
                SupplierFieldCollection.Add(TemplateFiel)
                '-- Default fields
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' NombreComercial takes row Y 20 and RazonSocial row Y 40 in column 0, directly
                ' under RFC at Y 0. Both are 437 wide against RFC's 112, which spans the width up
                ' to the next column at X 325 and beyond.
                TemplateFiel.BaseField = 0
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 20
                TemplateFiel.Description = "Nombre Comercial"
                TemplateFiel.Documentation = "Nombre Comercial de la compania"
                TemplateFiel.FieldName = "NombreComercial"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                ' In column 0 the tab order starts here and rises by 4 per row: NombreComercial 4,
                ' RazonSocial 8, Calle 12, Referencia 16, Colonia 20.
                TemplateFiel.TabIndex = 4
                TemplateFiel.Width = 437
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields

                TemplateFiel.BaseField = 2
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 40
                TemplateFiel.Description = "Razon Social"
                TemplateFiel.Documentation = "Razon Social de la compania"
                TemplateFiel.FieldName = "RazonSocial"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 8
                TemplateFiel.Width = 437
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' Calle begins the address block at Y 60 of column 0. Referencia, Colonia,
                ' Localidad, Municipio, Estado and Pais follow at Y 80 through 180, 20 apart.
                ' Calle and the fields after it leave BaseField unset.
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 60
                TemplateFiel.Description = "Calle"
                TemplateFiel.Documentation = "Calle"
                TemplateFiel.FieldName = "Calle"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 500
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 12
                TemplateFiel.Width = 437
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' The order of Add calls differs from the layout here: NoExterior is added before
                ' NoInterior but placed below it, at Y 120 against Y 100.
                TemplateFiel.Coord_X = 325
                TemplateFiel.Coord_Y = 120
                TemplateFiel.Description = "No. Exterior"
                TemplateFiel.Documentation = "Numero Exterior"
                TemplateFiel.FieldName = "NoExterior"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 32
                TemplateFiel.Width = 112
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 325
                TemplateFiel.Coord_Y = 100
                TemplateFiel.Description = "No. Interior"
                TemplateFiel.Documentation = "Numero Interior"
                TemplateFiel.FieldName = "NoInterior"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                ' From Colonia on, the tab order moves between column 0 and column 325 on each
                ' row: Colonia 20, NoInterior 24, Localidad 28, NoExterior 32, Municipio 36,
                ' CodigoPostal 40, Estado 44, Telefono 48, Pais 52, Fax 56, then Email 60.
                TemplateFiel.TabIndex = 24
                TemplateFiel.Width = 112
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 80
                TemplateFiel.Description = "Referencia"
                TemplateFiel.Documentation = "Referencia"
                TemplateFiel.FieldName = "Referencia"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 16
                TemplateFiel.Width = 437
                SupplierFieldCollection.Add(TemplateFiel)
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 100
                TemplateFiel.Description = "Colonia"
                TemplateFiel.Documentation = "Colonia"
                TemplateFiel.FieldName = "Colonia"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 20
                TemplateFiel.Width = 200
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 120
                TemplateFiel.Description = "Localidad"
                TemplateFiel.Documentation = "Localidad"
                TemplateFiel.FieldName = "Localidad"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 28
                TemplateFiel.Width = 200
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 140
                TemplateFiel.Description = "Municipio"
                TemplateFiel.Documentation = "Municipio"
                TemplateFiel.FieldName = "Municipio"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 36
                TemplateFiel.Width = 200
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 160
                TemplateFiel.Description = "Estado"
                TemplateFiel.Documentation = "Estado"
                TemplateFiel.FieldName = "Estado"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 44
                TemplateFiel.Width = 200
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 180
                TemplateFiel.Description = "Pais"
                TemplateFiel.Documentation = "Pais"
                TemplateFiel.FieldName = "Pais"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 300
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 52
                TemplateFiel.Width = 200
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' CodigoPostal is mandatory but has Length 100, compared with 300 for the address
                ' texts in column 0. It is 112 wide, like the other column 325 fields.
                TemplateFiel.Coord_X = 325
                TemplateFiel.Coord_Y = 140
                TemplateFiel.Description = "Codigo Postal"
                TemplateFiel.Documentation = "Codigo Postal"
                TemplateFiel.FieldName = "CodigoPostal"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Length = 100

                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 40
                TemplateFiel.Width = 112
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' ResidenciaFiscal, NumRegIdTrib, UsoCFDI and AgrupadorSAT run down column 600
                ' from Y 20 to Y 80. NumRegIdTrib is set slightly left, at X 585.
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 20
                TemplateFiel.Description = "Residencia Fiscal"
                TemplateFiel.Documentation = "ResidenciaFiscal"
                TemplateFiel.FieldName = "ResidenciaFiscal"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 100
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 42
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 585
                TemplateFiel.Coord_Y = 40
                TemplateFiel.Description = "Numero Registro Fiscal"
                TemplateFiel.Documentation = "NumRegIdTrib"
                TemplateFiel.FieldName = "NumRegIdTrib"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                ' Only two fields in this list set ActualizaChecka to True: NumRegIdTrib here and
                ' CveEjecutivo near the end.
                TemplateFiel.ActualizaChecka = True
                TemplateFiel.Length = 100
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 44
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)
                ' UsoCFDI is created visible and mandatory here, but OcultarCamposProveedores
                ' hides it on the stored template.
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 60
                TemplateFiel.Description = "UsoCFDI"
                TemplateFiel.Documentation = "UsoCFDI"
                TemplateFiel.FieldName = "UsoCFDI"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = True
                TemplateFiel.Hide = False
                TemplateFiel.Length = 100
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 46
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 325
                TemplateFiel.Coord_Y = 160
                TemplateFiel.Description = "Telefono"
                TemplateFiel.Documentation = "Telefono"
                TemplateFiel.FieldName = "Telefono"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 100
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 48
                TemplateFiel.Width = 112
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 325
                TemplateFiel.Coord_Y = 180
                TemplateFiel.Description = "Fax"
                TemplateFiel.Documentation = "Fax"
                TemplateFiel.FieldName = "Fax"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 100
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 56
                TemplateFiel.Width = 112
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' IsEmail is set only on this field, and Email is also mandatory. Its Length of
                ' 500 matches Calle, the longest text limit in the list.
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 201
                TemplateFiel.Description = "Email"
                TemplateFiel.Documentation = "Email"
                TemplateFiel.FieldName = "Email"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.IsEmail = True
                TemplateFiel.Length = 500
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 60
                TemplateFiel.Width = 437
                SupplierFieldCollection.Add(TemplateFiel)

                'PTA000NAK'
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' Web and Observaciones share the position (0, 360), and both have Hide = True.
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 360
                TemplateFiel.Description = "Web"
                TemplateFiel.Documentation = "Web"
                TemplateFiel.FieldName = "Web"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 255
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 255
                TemplateFiel.Width = 437
                TemplateFiel.Hide = True
                SupplierFieldCollection.Add(TemplateFiel)
                'Fin PTA000NAK'

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 360
                TemplateFiel.Description = "Observaciones"
                TemplateFiel.Documentation = "Observaciones"
                TemplateFiel.FieldName = "Observaciones"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 250
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 62
                TemplateFiel.Width = 437
                SupplierFieldCollection.Add(TemplateFiel)
                '---------------------------------
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' ClaveCliente at X 325 and ClaveProveedor at X 600 are hidden and use Length 50.
                ' Together with RFC at X 0 and CveEjecutivo at X 900, they fill row Y 0 across all
                ' four columns.
                TemplateFiel.Coord_X = 325
                TemplateFiel.Coord_Y = 0
                TemplateFiel.Description = "Clave [Cliente]:"
                TemplateFiel.Documentation = "Nombre Comercial de la compania"
                TemplateFiel.FieldName = "ClaveCliente"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 50
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 65
                TemplateFiel.Width = 112
                TemplateFiel.Hide = True
                SupplierFieldCollection.Add(TemplateFiel)

                ''Campo Llave
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 0
                TemplateFiel.Description = "Clave [Proveedor]:"
                TemplateFiel.Documentation = "Nombre Comercial de la compania"
                TemplateFiel.FieldName = "ClaveProveedor"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Length = 50
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 70
                TemplateFiel.Width = 112
                TemplateFiel.Hide = True
                SupplierFieldCollection.Add(TemplateFiel)

                'Campo Clave - 20110404
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' Clave is hidden, read-only and has Length 4. GetSupplierHelpConfiguration names
                ' Clave and NombreComercial as the two columns of the supplier help it creates, so
                ' that help depends on these field names.
                TemplateFiel.Coord_X = 900
                TemplateFiel.Coord_Y = 60
                TemplateFiel.Width = 150
                TemplateFiel.Description = "Clave"
                TemplateFiel.Documentation = "clave de la empresa."
                TemplateFiel.FieldName = "Clave"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 4
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = True
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 75
                SupplierFieldCollection.Add(TemplateFiel)
                '''''''''''Campos llave-Primaria GED '''''''''''
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' The NUMERO fields from here through MarketSegmentId all set a DefaultValue: 0
                ' for each of them except IsActive, which gets 1. IdPais, IdEstado and StatusId
                ' further down set none.
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 250
                TemplateFiel.DefaultValue = 0
                TemplateFiel.Description = "EmpresaPadre"
                TemplateFiel.Documentation = "Id de la empresa padre de esta empresa."
                TemplateFiel.DefaultValue = 0
                TemplateFiel.FieldName = "ParentId"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "C"

                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 80
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                ' New records default to 1, which the field's documentation reads as active.
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' IsActive, RFCType, IdPais, IdEstado and Telefono2 all use X 290, a column
                ' between 0 and 325, and each of the five is created with Hide = True.
                TemplateFiel.Coord_X = 290
                TemplateFiel.Coord_Y = 290
                TemplateFiel.DefaultValue = 1
                TemplateFiel.Description = "Activo"
                TemplateFiel.Documentation = "Indica si la empresa está activa o no."
                TemplateFiel.FieldName = "IsActive"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "D"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 85
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                ' Per the documentation, 0 is national and 1 is foreign. New records default to 0.
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 290
                TemplateFiel.Coord_Y = 310
                TemplateFiel.DefaultValue = 0
                TemplateFiel.Description = "Tipo"
                TemplateFiel.Documentation = "En este campo se guarda si la empresa es nacional o extranjera, 0-Nacional, 1-Extranjera"
                TemplateFiel.FieldName = "RFCType"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "E"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 90
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 290
                TemplateFiel.DefaultValue = 0
                TemplateFiel.Description = "Giro"
                TemplateFiel.Documentation = "En este campo se guarda el id del giro correspondiente a esta empresa."
                TemplateFiel.FieldName = "CoreBusinessId"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "F"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 95
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 895
                TemplateFiel.Coord_Y = 20
                TemplateFiel.DefaultValue = 0
                TemplateFiel.Description = "Ejecutivo"
                TemplateFiel.Documentation = "En este campo se guarda el id del ejecutivo que atiende a este cliente."
                TemplateFiel.FieldName = "ExecutiveId"


                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "G"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 100
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 270
                TemplateFiel.DefaultValue = 0
                TemplateFiel.Description = "Segmento Mercado"
                TemplateFiel.Documentation = "En este campo se guarda el id del segmento de mercado a utilizar.."
                TemplateFiel.FieldName = "MarketSegmentId"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "H"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 105
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' IdPais and IdEstado are hidden NUMERO fields that sit alongside the TEXTO fields
                ' Pais and Estado. The template keeps both forms of country and state.
                TemplateFiel.Coord_X = 290
                TemplateFiel.Coord_Y = 230
                TemplateFiel.Description = "Pais"
                TemplateFiel.Documentation = "Pais en donde esta el domicilio Fiscal."
                TemplateFiel.FieldName = "IdPais"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 100
                TemplateFiel.Letter = "B"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 110
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 290
                TemplateFiel.Coord_Y = 250
                TemplateFiel.Description = "Estado"
                TemplateFiel.Documentation = "Estado del domicilio fiscal de la empresa."
                TemplateFiel.FieldName = "IdEstado"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 100
                TemplateFiel.Letter = "C"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 115
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 290
                TemplateFiel.Coord_Y = 270
                TemplateFiel.Description = "Telefono 2"
                TemplateFiel.Documentation = "Segundo Telefono de la empresa."
                TemplateFiel.FieldName = "Telefono2"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 100
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 120
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 230
                TemplateFiel.Description = "Estatus"
                TemplateFiel.Documentation = "Campo que sirve para indicar el estatus del cliente."
                TemplateFiel.FieldName = "StatusId"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "I"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 125
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' CveCtaContable is hidden here, and OcultarCamposProveedores hides it again on
                ' the stored template. Both that method and cxpCampo_CveCtaContable find the field
                ' by the name CveCtaContable and section E, so both lookups depend on this exact
                ' name.
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 230
                TemplateFiel.Description = "Cuenta Contable"
                TemplateFiel.Documentation = "CveCtaContable del producto para Catalogo de Cuentas SINF cxp."
                TemplateFiel.FieldName = "CveCtaContable"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "I"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 130
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 900
                TemplateFiel.Coord_Y = 130
                TemplateFiel.Description = "Campo RefCliente"
                TemplateFiel.Documentation = "Campo RefCliente"
                TemplateFiel.FieldName = "RefCliente"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "I"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 125
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)


                ' cxpFormaPago sits at X 901, next to the 900 column. OcultarCamposProveedores
                ' looks it up by this exact name to hide it on the stored template.
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 901
                TemplateFiel.Coord_Y = 250
                TemplateFiel.Description = "Forma De Pago (cxp)"
                TemplateFiel.Documentation = "Forma de Pago hacia el Proveedor SINF cxp."
                TemplateFiel.FieldName = "cxpFormaPago"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 100
                TemplateFiel.Letter = "I"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 125
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' DiasCredito is set explicitly visible, Hide = False, unlike the hidden numeric
                ' fields around it. It is placed at (0, 310), below the hidden numeric block of
                ' column 0.
                TemplateFiel.Coord_X = 0
                TemplateFiel.Coord_Y = 310
                TemplateFiel.Description = "Dias Crédito"
                TemplateFiel.Documentation = "Dias de credito para el cliente."
                TemplateFiel.FieldName = "DiasCredito"
                TemplateFiel.FieldType = "NUMERO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = False
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "J"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 125
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' The three bank destination fields sit near column 600 at Y 140, 160 and 180, at
                ' X 580, 600 and 576, and all are hidden. Only BancoDestNalSAT, the middle one,
                ' gets a help id.
                TemplateFiel.Coord_X = 580
                TemplateFiel.Coord_Y = 140
                TemplateFiel.Description = "Cuenta Bancaria Destino"
                TemplateFiel.Documentation = "Cuenta Bancaria Destino SAT2015"
                TemplateFiel.FieldName = "CtaDestSAT"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Width = 150
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 120
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 160
                TemplateFiel.Description = "Banco SAT Destino"
                TemplateFiel.Documentation = "Banco SAT Destino"
                TemplateFiel.FieldName = "BancoDestNalSAT"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "I"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 125
                ' The help id is resolved every time the collection is built, so that call must
                ' succeed for the template to build. An exception there is rethrown by the Catch
                ' below with this method's name.
                TemplateFiel.HelpId = Client.GetHelpCatalogoBancosSAT()
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 576
                TemplateFiel.Coord_Y = 180
                TemplateFiel.Description = "Banco Destino Extranjero"
                TemplateFiel.Documentation = "Banco Destino Extranjero SAT2015"
                TemplateFiel.FieldName = "BancoDestExtranjeroSAT"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 150
                TemplateFiel.Width = 150
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 120
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' CveCtaContableExtra and CveDeptoContableExtra sit near column 900 at Y 290 and Y
                ' 270. Both are hidden CLAVE fields, with Letters K and L.
                TemplateFiel.Coord_X = 885
                TemplateFiel.Coord_Y = 290
                TemplateFiel.Description = "Cuenta Contable [Extra]"
                TemplateFiel.Documentation = "CveCtaContableExtra del cliente/proveedor para Catalogo de Cuentas SINF CxC/CxP."
                TemplateFiel.FieldName = "CveCtaContableExtra"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "K"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 145
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 892
                TemplateFiel.Coord_Y = 270
                TemplateFiel.Description = "Depto Contable [Extra]"
                TemplateFiel.Documentation = "CveDeptoContableExtra del cliente/proveedor para Catalogo de Cuentas SINF CxC/CxP."
                TemplateFiel.FieldName = "CveDeptoContableExtra"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "L"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 150
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' NumCtaPago is a hidden CLAVE field at (900, 230) with TabIndex 155.
                TemplateFiel.Coord_X = 900
                TemplateFiel.Coord_Y = 230
                TemplateFiel.Width = 150
                TemplateFiel.Description = "Numero Cta Pago"
                TemplateFiel.Documentation = "Numero de cuenta default que usa el cliente para pagar."
                TemplateFiel.FieldName = "NumCtaPago"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 155
                SupplierFieldCollection.Add(TemplateFiel)

                'Se agrega campo AgrupadorSAT
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' AgrupadorSAT is visible with Length 10 and, unlike most fields above it, sets no
                ' Letter, so Letter keeps the class's own default.
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 80
                TemplateFiel.Description = "AgrupadorSAT"
                TemplateFiel.Documentation = "Código agrupador del SAT"
                TemplateFiel.FieldName = "AgrupadorSAT"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = False
                TemplateFiel.Length = 10
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 160
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                'Se agrega campo ValidaCtaContable
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 121
                TemplateFiel.Description = "Valida Cuenta Contable"
                TemplateFiel.Documentation = "Campo para indicar si se valida cuenta contable"
                TemplateFiel.FieldName = "ValidaCtaContable"
                TemplateFiel.FieldType = "SINO"
                ' This SINO field defaults to "1", given as text, unlike the numeric defaults of
                ' the NUMERO fields.
                TemplateFiel.DefaultValue = "1"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = False
                TemplateFiel.Length = 10
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 165
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)
                'Se agrega Campo de 'Cuenta Moneda Extranjera'
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' CtaMonedaExtran and CtaComplementar both default to an empty string. Both share
                ' TabIndex 165 with ValidaCtaContable.
                TemplateFiel.Coord_X = 575
                TemplateFiel.Coord_Y = 100
                TemplateFiel.Description = "CuentaMonedaExtranjera"
                TemplateFiel.Documentation = "CuentaMonedaExtranjera"
                TemplateFiel.FieldName = "CtaMonedaExtran"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.DefaultValue = ""
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = False
                TemplateFiel.Length = 10
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 165
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' CtaComplementar sets no Width, so it keeps the class default instead of the 150
                ' used by the fields around it.
                TemplateFiel.Coord_X = 601
                TemplateFiel.Coord_Y = 214
                TemplateFiel.Description = "Cuenta complementaria M.EXT"
                TemplateFiel.Documentation = "Cuenta complementaria M.EXT"""
                TemplateFiel.FieldName = "CtaComplementar"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.DefaultValue = ""
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = False
                TemplateFiel.Length = 10
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 165
                SupplierFieldCollection.Add(TemplateFiel)
                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields()
                ' Grupo sets only the properties shown. isMandatory, Hide, Letter and
                ' Documentation keep the class defaults. Its TabIndex of 304 is the highest in the
                ' list.
                TemplateFiel.Description = "Grupo"
                TemplateFiel.SectionType = "E"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.Length = 50
                TemplateFiel.TabIndex = 304
                TemplateFiel.FieldName = "Grupo"
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 250
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                ' The two payment-flow keys are hidden CLAVE fields with Length 50. Their Letters,
                ' IC and IP, are the only two-character Letters in the list.
                TemplateFiel.Coord_X = 575
                TemplateFiel.Coord_Y = 340
                TemplateFiel.Width = 150
                TemplateFiel.Description = "Cve Flujo Pagos Clientes"
                TemplateFiel.Documentation = "Cve Flujo Pagos Clientes"
                TemplateFiel.FieldName = "CveFlujoPagosClientes"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "IC"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 130
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 549
                TemplateFiel.Coord_Y = 360
                TemplateFiel.Width = 150
                TemplateFiel.Description = "Cve Flujo Pagos Proveedores"
                TemplateFiel.Documentation = "Cve Flujo Pagos Proveedores"
                TemplateFiel.FieldName = "CveFlujoPagosProv"
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.isMandatory = False
                TemplateFiel.Hide = True
                TemplateFiel.Length = 50
                TemplateFiel.Letter = "IP"
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 130
                SupplierFieldCollection.Add(TemplateFiel)


                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields()
                ' ValInterna, like Grupo, sets only its type, length, tab index, name, position
                ' and width. Everything else keeps the class defaults.
                TemplateFiel.Description = "ValInterna"
                TemplateFiel.SectionType = "E"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.Length = 100
                TemplateFiel.TabIndex = 134
                TemplateFiel.FieldName = "ValInterna"
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 270
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields()
                ' CveEjecutivo is the only field marked isKeyField and the only one with a
                ' BindingField, cveEjecutivo. It is a CLAVE text field, while ExecutiveId above
                ' holds a number, and the template keeps both.
                TemplateFiel.FieldName = "CveEjecutivo"
                TemplateFiel.Description = "Ejecutivo de Ventas"
                TemplateFiel.isMandatory = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.ParentField = ""
                TemplateFiel.FilterField = ""
                TemplateFiel.BindingField = "cveEjecutivo"
                TemplateFiel.isKeyField = True
                TemplateFiel.FieldType = "CLAVE"
                TemplateFiel.Hide = False
                TemplateFiel.ActualizaChecka = True
                TemplateFiel.isPassword = False
                TemplateFiel.PasswordTable = 0
                TemplateFiel.Length = 50
                TemplateFiel.Validation = ""
                TemplateFiel.TabIndex = 152
                TemplateFiel.BaseField = 0
                TemplateFiel.WebService = ""
                TemplateFiel.Unique = False
                TemplateFiel.Multiple = False
                TemplateFiel.Formula = ""
                TemplateFiel.Letter = ""
                TemplateFiel.CalculationOrder = 0
                TemplateFiel.Read_Only = False
                TemplateFiel.Definitive = False
                TemplateFiel.Documentation = ""
                TemplateFiel.SpecialValidation = ""
                TemplateFiel.SpecialFunction = ""
                TemplateFiel.AutomaticSpecialFunction = False
                TemplateFiel.View = False
                TemplateFiel.DefaultValue = ""
                TemplateFiel.HourType = False
                TemplateFiel.PageIndex = 0
                TemplateFiel.Coord_X = 900
                TemplateFiel.Coord_Y = 0
                TemplateFiel.Width = 150
                TemplateFiel.isTotalizable = False
                TemplateFiel.MultiLine = False
                ' The help id is likewise obtained at build time from GetOrCreateHelpCveEjecutivo.
                ' Every property of this field is set explicitly rather than left at its default.
                TemplateFiel.HelpId = CLS_EjecutivoVentasBAL.GetOrCreateHelpCveEjecutivo
                SupplierFieldCollection.Add(TemplateFiel)

                TemplateFiel = New eBook.BusinessLayer.CLS_Template_Fields
                TemplateFiel.Coord_X = 600
                TemplateFiel.Coord_Y = 290
                TemplateFiel.Description = "Regimen Fiscal"
                TemplateFiel.Documentation = "Regimen Fiscal"
                ' Mandatory and visible. The tax regime is stored under the name
                ' RegimenFiscalReceptor.
                TemplateFiel.FieldName = "RegimenFiscalReceptor"
                TemplateFiel.FieldType = "TEXTO"
                TemplateFiel.isMandatory = True
                TemplateFiel.Hide = False
                TemplateFiel.Length = 100
                TemplateFiel.Letter = ""
                TemplateFiel.Read_Only = False
                TemplateFiel.SectionType = "E"
                TemplateFiel.TabIndex = 156
                TemplateFiel.Width = 150
                SupplierFieldCollection.Add(TemplateFiel)


                ' The collection is created anew on each call, so a caller that changes the
                ' returned list does not affect what any other caller receives.
                Return SupplierFieldCollection
            Catch ex As Exception
                ' Callers get a plain Exception that carries only the prefixed message. The
                ' message is also written to the console.
                Dim l_mensaje As String
                l_mensaje = String.Format("CLS_SupplierBAL.SuppliersFieldCollection: {0}", ex.Message)
                Console.WriteLine(l_mensaje)
                Throw New Exception(l_mensaje)
            End Try
        End Function
        'Se agrega este método para ocultar campos que no se usaran en Proveedores
        Public Sub OcultarCamposProveedores()
            ' The three hide steps do not depend on each other. A name that is not found is
            ' skipped, and the remaining steps still run.
            Try
                Dim l_Book As New CLS_Book
                ' The book's current TemplateId decides which stored template is changed, and all
                ' three searches use it. They reach the eSupplier template only once the book
                ' points at it, which AssignTemplateSupplier sets up.
                Dim l_BookInfo = l_Book.GetBook(BookName)
                ' Only FieldName, SectionType and TemplateId are set on the filter object.
                Dim l_FoundFields = CLS_Template_Fields.FindBy(New CLS_Template_Fields() With {.FieldName = "CveCtaContable", .SectionType = "E", .TemplateId = l_BookInfo.TemplateId})
                ' When more than one stored field matches, only the first one returned is hidden.
                If l_FoundFields IsNot Nothing AndAlso l_FoundFields.Count > 0 Then
                    Dim fiel = l_FoundFields(0)
                    fiel.Hide = True
                    ' Save writes the found record back, so the new Hide value is stored and not
                    ' just held in this object.
                    fiel.Save()
                End If
                l_FoundFields = CLS_Template_Fields.FindBy(New CLS_Template_Fields() With {.FieldName = "cxpFormaPago", .SectionType = "E", .TemplateId = l_BookInfo.TemplateId})
                If l_FoundFields IsNot Nothing AndAlso l_FoundFields.Count > 0 Then
                    Dim fiel = l_FoundFields(0)
                    fiel.Hide = True
                    fiel.Save()
                End If

                ' SuppliersFieldCollection builds UsoCFDI visible, so this step changes how that
                ' field is shown. CveCtaContable and cxpFormaPago are already built hidden, and
                ' the steps above only set the same flag on their stored records.
                l_FoundFields = CLS_Template_Fields.FindBy(New CLS_Template_Fields() With {.FieldName = "UsoCFDI", .SectionType = "E", .TemplateId = l_BookInfo.TemplateId})
                If l_FoundFields IsNot Nothing AndAlso l_FoundFields.Count > 0 Then
                    Dim fiel = l_FoundFields(0)
                    fiel.Hide = True
                    fiel.Save()
                End If

            Catch ex As Exception
                ' Any failure, including one while reading the book, comes back with the method
                ' name prefixed.
                Throw New Exception(String.Format("CLS_SupplierBAL.OcultarCamposProveedores: {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Builds the book definition and template for eSupplier, with folios starting at 1.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure

            ' Declared outside the Try so that it is still in scope for the Return after End Try.
            Dim l_BookStructure As eBook.BusinessLayer.CLS_BookStructure
            Try
                Dim BookDescription As String = "Book para almacenar la configuración de los supplier."
                Dim l_BookInfo As New eBook.EntityObjects.CLS_BookInfo
                ' The book description built here starts both its actual and its initial folio at
                ' 1.
                l_BookInfo.ActualFolio = 1
                l_BookInfo.InitialFolio = 1
                ' Reads the login of the global current user, so a user must be signed in before
                ' this runs. Otherwise the failure is rethrown with the method-name prefix.
                l_BookInfo.LastUser = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
                ' The book is named by the eSupplier constant, while Proveedores is only its
                ' Description text.
                l_BookInfo.Name = BookName
                l_BookInfo.Description = "Proveedores"
                l_BookInfo.Status = eBook.EntityObjects.CLS_BookInfo.eStatus.Activo
                Dim BookTemplate As New eBook.BusinessLayer.CLS_Template
                With BookTemplate
                    ' The template description is also BookName, the name that New
                    ' CLS_Template(BookName) uses below and in AssignTemplateSupplier to look the
                    ' template up.
                    .Description = BookName
                    ' The field list is rebuilt from SuppliersFieldCollection on every call, so
                    ' the help lookups it triggers run here too.
                    .Fields = SuppliersFieldCollection()
                    .Version = TemplateVersion
                End With

                ' The template is looked up by the name eSupplier. An Id of 0 means no supplier
                ' template exists yet.
                Dim l_oTemplate As New eBook.BusinessLayer.CLS_Template(BookName)
                ' The eClient template is loaded by name only to check its Id. The fields actually
                ' merged come from VerifyManualFields, which reaches eClient through its book's
                ' TemplateId.
                Dim l_oTemplateClient As eBook.BusinessLayer.CLS_Template = New eBook.BusinessLayer.CLS_Template("eClient")

                ' eClient fields are merged only when the supplier template is first created. The
                ' eClient template must exist (Id > 0) and the eSupplier one must not (Id = 0).
                ' Once the supplier template exists, fields added later to eClient are not copied
                ' by this method.
                If l_oTemplateClient.Id > 0 Then
                    If l_oTemplate.Id = 0 Then
                        ' VerifyManualFields adds to BookTemplate.Fields in place, so the
                        ' structure built next already contains the merged eClient fields.
                        VerifyManualFields(BookTemplate)
                    End If
                End If

                ' The caller's assembly name is passed straight into the structure, together with
                ' the book info, the description and the template built above.
                l_BookStructure = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, l_BookInfo, BookDescription, BookTemplate)

            Catch ex As Exception
                Dim l_mensaje As String
                l_mensaje = String.Format("CLS_SupplierBAL.GetBookStructure: {0}", ex.Message)
                Console.WriteLine(l_mensaje)
                Throw New Exception(l_mensaje)
            End Try

            ' Reached only when the structure was built, since any failure above has already been
            ' rethrown.
            Return l_BookStructure


        End Function

        ''' <summary>
        ''' Builds the book definition for supplier users, reusing the EndUser field collection as
        ''' its template.
        ''' </summary>
        Public Function GetBookStructureSupplierUsers(AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            ' Follows the same steps as GetBookStructure for the supplier users book. It does no
            ' eClient merge and no template lookup.
            Dim l_BookStructure As eBook.BusinessLayer.CLS_BookStructure
            Try
                Dim BookDescription As String = "Book para almacenar la configuración de usuarios de los supplier."
                Dim l_BookInfo As New eBook.EntityObjects.CLS_BookInfo
                l_BookInfo.ActualFolio = 1
                l_BookInfo.InitialFolio = 1
                ' This method also reads the login of the global current user, so it likewise
                ' needs a signed-in user when it runs.
                l_BookInfo.LastUser = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
                ' This name must stay BookName & "User" ("eSupplierUser"). It is the same name
                ' GetOrCreateDefaultIntegrador looks up to attach its tab.
                l_BookInfo.Name = BookName & "User"
                l_BookInfo.Description = "Usuarios Proveedores"
                l_BookInfo.Status = eBook.EntityObjects.CLS_BookInfo.eStatus.Activo
                Dim BookTemplate As New eBook.BusinessLayer.CLS_Template
                With BookTemplate
                    ' The template is described as eEndUser and takes its fields from
                    ' EndUserFieldCollection, so the users book carries the end-user fields rather
                    ' than the supplier ones.
                    .Description = "eEndUser"
                    .Fields = eBook.BusinessLayer.DefaultBooks.EndUser.EndUserFieldCollection()
                    ' This template has its own version string, independent of TemplateVersion,
                    ' which is used for the supplier template.
                    .Version = "4.2.7.2"
                End With
                ' The structure is assembled the same way as in GetBookStructure, with this
                ' method's own book info and template.
                l_BookStructure = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, l_BookInfo, BookDescription, BookTemplate)

            Catch ex As Exception
                Dim l_mensaje As String
                l_mensaje = String.Format("CLS_SupplierBAL.GetBookStructure: {0}", ex.Message)
                Console.WriteLine(l_mensaje)
                Throw New Exception(l_mensaje)
            End Try

            Return l_BookStructure
        End Function
        ''' <summary>
        ''' Copies into the supplier template every field of the eClient template whose name it
        ''' lacks. A field that is already present keeps the supplier definition, because a name
        ''' match is skipped. The object passed in is changed in place.
        ''' </summary>
        Public Sub VerifyManualFields(ByRef TemplateSupplier As eBook.BusinessLayer.CLS_Template)
            ' GetBookStructure calls this only when the eClient template exists and the eSupplier
            ' one does not, so the merge goes into a template that is still being built.
            Try
                Dim l_Book As New CLS_Book
                ' The eClient book is read by name, and its TemplateId picks the template whose
                ' fields are copied.
                Dim l_BookInfo = l_Book.GetBook("eClient")
                ' The template is taken by the id stored on the eClient book, not by name as
                ' GetBookStructure does.
                Dim l_oTemplate As New eBook.BusinessLayer.CLS_Template(l_BookInfo.TemplateId)
                ' Equal field counts are taken as nothing to merge, and names are not compared in
                ' that case. For example, two templates with 40 fields each leave the supplier
                ' template as it is.
                If l_oTemplate.Fields.Count = TemplateSupplier.Fields.Count Then Exit Sub
                ' The fields are visited in the order the eClient collection yields them, and each
                ' one is tested against the supplier collection by FieldName.
                For Each item As eBook.BusinessLayer.CLS_Template_Fields In l_oTemplate.Fields
                    ' Worked case: with 60 eClient fields and 55 supplier fields, of which 50
                    ' share names, the counts differ, so the loop runs and adds the 10 eClient
                    ' fields whose names the supplier template lacks.
                    If TemplateSupplier.Fields.Contains(item.FieldName) = False Then
                        ' The field added is the object taken from the eClient template, not a new
                        ' one built here.
                        TemplateSupplier.Fields.Add(item)
                    End If
                Next
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_SupplierBAL.VerifyManualFields: {0}", ex.Message))
            End Try
        End Sub
        ''' <summary>
        ''' Points the eSupplier book at the template named eSupplier. The book is saved only when
        ''' the ids differ, so repeated calls write nothing.
        ''' </summary>
        Public Sub AssignTemplateSupplier()
            Try
                Dim l_Book As New CLS_Book
                ' The template is found by the name eSupplier, which is the Description
                ' GetBookStructure gives the supplier template.
                Dim l_Template As New eBook.BusinessLayer.CLS_Template(BookName)
                Dim l_BookInfo = l_Book.GetBook(BookName)
                ' Worked case: a book with TemplateId 3 and a template with Id 5 gets TemplateId 5
                ' and is saved. When both hold 5, nothing is written.
                If l_BookInfo.TemplateId <> l_Template.Id Then
                    ' OcultarCamposProveedores and cxpCampo_CveCtaContable both read the book's
                    ' TemplateId, so they act on the eSupplier template only after this
                    ' assignment.
                    l_BookInfo.TemplateId = l_Template.Id
                    l_Book.Save(l_BookInfo)
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_SupplierBAL.AssignTemplateSupplier: {0}", ex.Message))
            End Try
        End Sub
        Public Shared Function VerifyData() As Boolean

        End Function

        ''' <summary>
        ''' Returns the id of the supplier lookup help, creating it on first use. If the eSupplier
        ''' book Id is not above 0, no branch returns and the function yields 0, the Visual Basic
        ''' default for Integer.
        ''' </summary>
        Public Shared Function GetSupplierHelpConfiguration() As Integer
            Try
                Dim l_Book As CLS_Book
                l_Book = New CLS_Book

                ' The book is read by name. Its Id, HeaderTableName and the help lookup are all
                ' used only when that Id is above 0.
                Dim l_BookInfo = l_Book.GetBook(BookName)

                If l_BookInfo.Id > 0 Then
                    ' The same CLS_HELP instance runs both the search below and the Save in the
                    ' create branch.
                    Dim l_HelpBAL As CLS_HELP = New CLS_HELP
                    Dim l_HelpFilter As New CLS_TabEstInfo

                    ' The description is the search key. Because the same object is saved below,
                    ' it is also the stored description, so the next call finds the record created
                    ' here.
                    l_HelpFilter.Description = "AYUDA-PROVEEDORES"

                    ' The search key is only the description set above. The other values are added
                    ' to the filter later, and only when nothing is found.
                    Dim l_Help As List(Of CLS_TabEstInfo) = l_HelpBAL.FindBy(l_HelpFilter)

                    If l_Help IsNot Nothing AndAlso l_Help.Count > 0 Then

                        ' If several helps share the description, the first one returned is used.
                        Return l_Help(0).Id

                    Else
                        ' Field1 and Field2 name columns of the header table. They must match the
                        ' template fields Clave and NombreComercial.
                        l_HelpFilter.Field1 = "Clave"
                        l_HelpFilter.Field2 = "NombreComercial"
                        ' The code combines a fixed prefix with the book id. For example, book Id
                        ' 12 gives "AF4-12".
                        l_HelpFilter.Code = String.Format("AF4-{0}", l_BookInfo.Id.ToString)
                        l_HelpFilter.Header1 = "Clave"
                        l_HelpFilter.Header2 = "NombreComercial"
                        ' TableName is the eSupplier book's header table. The help's Clave and
                        ' NombreComercial columns are read from that table.
                        l_HelpFilter.TableName = l_BookInfo.HeaderTableName
                        ' The filter object, now holding the description, fields, headers, code
                        ' and table, is the record that gets saved. Save's result is returned as
                        ' the help id.
                        Return l_HelpBAL.Save(l_HelpFilter)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Overrides the base property, so code working through a CLS_BaseDefaultBook reference
        ''' gets eSupplier from it.
        ''' </summary>
        Public Overrides ReadOnly Property Book_Name As String
            Get
                Return BookName
            End Get
        End Property
        Public Overrides Sub VerifyHelpinFields()

        End Sub

        ''' <summary>
        ''' Attaches the existing help "AYUDA-eCuentasContablesProveedores(Nivel8)" to the
        ''' CveCtaContable field of the current supplier template. It does not create the help. If
        ''' the help is missing or the field is not found, nothing changes.
        ''' </summary>
        Public Shared Sub cxpCampo_CveCtaContable() 'PTA000NUK
            ' The book and help lookups run outside the Try, so their exceptions propagate without
            ' the method-name prefix.
            Dim l_Book As New CLS_Book
            ' The template id is read from the eSupplier book at call time, so the help is
            ' attached to whichever template the book points at then.
            Dim l_BookInfo = l_Book.GetBook(BookName)

            Dim l_TemplateFieldInfo As New CLS_Template_Fields
            ' Stays 0 when the help is not found, and a value of 0 skips all the template work
            ' inside the Try.
            Dim l_HelpId As Integer = 0

            Dim l_HelpBAL As CLS_HELP = New CLS_HELP
            Dim l_HelpFilter As New CLS_TabEstInfo

            l_HelpFilter.Description = "AYUDA-eCuentasContablesProveedores(Nivel8)"

            Dim l_Help As List(Of CLS_TabEstInfo) = l_HelpBAL.FindBy(l_HelpFilter)

            If l_Help IsNot Nothing AndAlso l_Help.Count > 0 Then
                ' If several helps share this description, the first one returned is the one
                ' attached.
                l_HelpId = l_Help(0).Id
            End If

            Try
                If l_HelpId > 0 Then

                    l_TemplateFieldInfo.FieldName = "CveCtaContable"
                    l_TemplateFieldInfo.SectionType = "E"
                    l_TemplateFieldInfo.TemplateId = l_BookInfo.TemplateId

                    ' The filter names the field, section E and the book's template, the same
                    ' three keys OcultarCamposProveedores uses for this field.
                    Dim l_foundFields = CLS_Template_Fields.FindBy(l_TemplateFieldInfo)
                    If l_foundFields IsNot Nothing AndAlso l_foundFields.Count > 0 Then

                        ' The found field replaces the filter object, so the save writes the
                        ' stored definition with only HelpId changed.
                        l_TemplateFieldInfo = l_foundFields(0)
                        l_TemplateFieldInfo.HelpId = l_HelpId
                        l_TemplateFieldInfo.Save()

                    End If
                End If

            Catch ex As Exception
                ' Failures during the field search or the save come back with the method name as a
                ' prefix.
                Throw New Exception(String.Format("CLS_SupplierBAL.cxpCampo_CveCtaContable: {0}", ex.Message))
            End Try
        End Sub
    End Class
End Namespace
