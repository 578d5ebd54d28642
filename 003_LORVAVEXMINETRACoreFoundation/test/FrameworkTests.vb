Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

' Las clases de prueba comparten GLOBAL.CONFIG: corren una tras otra.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Marco de books detrás de Client y CLS_SupplierBAL contra el sustituto de SQL Server.
''' </summary>
Public Class FrameworkTests
    ''' <summary>
    ''' Connection string for the T003 catalog. The constructor installs it in GLOBAL.CONFIG, and
    ''' the direct SqlHelper checks query the same catalog, so the framework and the assertions see
    ''' the same rows.
    ''' </summary>
    Const Cs = "Data Source=127.0.0.1,14330;Initial Catalog=T003;User ID=sa;Password=minetra;"

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test starts with this configuration and
    ''' user, even after a test has replaced GLOBAL.CONFIG. GLOBAL is shared by all test classes,
    ''' which is why parallel runs are switched off.
    ''' </summary>
    Public Sub New()
        [GLOBAL].CONFIG = New CLS_ConfigInfo With {.SystemConnectionString = Cs, .LicenseServiceUrl = "http://127.0.0.1:5092"}
        ' The login set here is the value EstructurasDeBooks expects back as the book's LastUser.
        [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Login = "prueba"}
    End Sub

    ''' <summary>
    ''' Finds a template field by template id and field name. Single throws when there is no match
    ''' or more than one, so each assertion built on it also requires exactly one row.
    ''' </summary>
    Private Shared Function Campo(TemplateId As Integer, Name As String) As CLS_Template_Fields
        Return CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.TemplateId = TemplateId, .FieldName = Name}).Single
    End Function

    <Fact> Sub AyudasSeCreanUnaVez()
        ' The first round may create the helps. The second round in the next line must return the
        ' same ids, which shows each getter creates its help only once.
        Dim Ids = {Client.GetOrCreateHelp(), Client.GetOrCreateRFCHelp(), Client.GetHelpCatalogoBancosSAT(), CLS_SupplierBAL.GetSupplierHelpConfiguration()}
        Assert.Equal(Ids, {Client.GetOrCreateHelp(), Client.GetOrCreateRFCHelp(), Client.GetHelpCatalogoBancosSAT(), CLS_SupplierBAL.GetSupplierHelpConfiguration()})
        ' Ids that are zero or negative are dropped before Distinct. A getter that returned 0, or
        ' two getters sharing an id, would leave the count below 4.
        Assert.Equal(4, Ids.Where(Function(i) i > 0).Distinct.Count)
        Assert.Equal(1, SqlHelper.ExecuteScalar("select count(*) from dbTAB_EST where Description = 'AYUDA-Empresas2'", Cs))
        ' The binding-table id of the cveEjecutivo field must equal the executive help id obtained
        ' through a different class.
        Dim Ejecutivos = New Client().GetBindingTable("cveEjecutivo")
        Assert.True(Ejecutivos > 0)
        Assert.Equal(Ejecutivos, CLS_EjecutivoVentasBAL.GetOrCreateHelpCveEjecutivo())
        Assert.Equal(1, SqlHelper.ExecuteScalar("select count(*) from dbTAB_EST where Description = 'AYUDA-EjecutivosVentas'", Cs))
    End Sub

    <Fact> Sub CamposDePlantillaSeGuardan()
        Dim Help As New CLS_HELP, Ids As New List(Of Integer)
        ' Makes sure both ledger-account helps exist before the field setup runs. It reuses the
        ' first match or else saves a new one, and Ids keeps their ids in this order for the final
        ' comparison.
        For Each Description In {"AYUDA-eCuentasContablesClientes(Nivel8)", "AYUDA-eCuentasContablesProveedores(Nivel8)"}
            Dim Found = Help.FindBy(New CLS_TabEstInfo With {.Description = Description})
            Ids.Add(If(Found.Count > 0, Found(0).Id, Help.Save(New CLS_TabEstInfo With {.Description = Description})))
        Next
        Dim Client As New Client, Supplier As New CLS_SupplierBAL
        ' The five setup calls all run before any assertion. The checks then read the resulting
        ' field rows of templates 150 and 151 directly.
        Client.VerifyHelpinFields()
        Client.OcultarCamposCliente()
        Supplier.OcultarCamposProveedores()
        Client.cxcCampo_CveCtaContable()
        CLS_SupplierBAL.cxpCampo_CveCtaContable()
        Assert.Equal(Country.GetOrCreateHelp(), Campo(150, "IdPais").HelpId)
        ' In template 150, the IdEstado field is expected to be filtered by the IdPais field.
        Assert.Equal("IdPais", Campo(150, "IdEstado").FilterField)
        Assert.True(Campo(150, "UsoCFDI").Hide AndAlso Campo(151, "UsoCFDI").Hide)
        ' Template 150's CveCtaContable must point at the client-account help and template 151's
        ' at the supplier-account help, matching the order of Ids.
        Assert.Equal(Ids, {Campo(150, "CveCtaContable").HelpId, Campo(151, "CveCtaContable").HelpId})
    End Sub

    <Fact> Sub EstructurasDeBooks()
        Dim Supplier As New CLS_SupplierBAL
        Dim Structure1 = New Client().GetClientsBookStructure("Minetra")
        ' The client and supplier structures are each expected to have 57 fields.
        Assert.Equal(57, Structure1.Template.Fields.Count)
        Assert.Equal("prueba", Structure1.BookInfo.LastUser)
        Assert.Equal(57, Supplier.GetBookStructure("Minetra").Template.Fields.Count)
        Assert.Equal("eSupplierUser", Supplier.GetBookStructureSupplierUsers("Minetra").BookInfo.Name)
        ' Field 159 is inserted only when that id is absent, so rerunning against the same catalog
        ' does not hit a duplicate key.
        SqlHelper.ExecuteNonQuery("IF NOT EXISTS (select Id from dbPLANTILLAS_CAMPOS where Id = 159) insert into dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName) values (159, 150, 'CampoManual')", Cs)
        Dim Template = Supplier.GetBookStructure("Minetra").Template
        ' After VerifyManualFields, the fetched template's Fields must contain the manually
        ' inserted field, looked up by its lowercase name.
        Supplier.VerifyManualFields(Template)
        Assert.True(Template.Fields.Contains("campomanual"))
        Dim Book As New CLS_Book, Info = Book.GetBook("eSupplier")
        ' Sets a wrong template id on the eSupplier book so that AssignTemplateSupplier has
        ' something to change. The assertion below expects it back at 151.
        Info.TemplateId = 999
        Book.Save(Info)
        Supplier.AssignTemplateSupplier()
        Assert.Equal(151, Book.GetBook("eSupplier").TemplateId)
    End Sub

    <Fact> Sub InterfazPredeterminadaUnaVez()
        Dim Client As New Client, Supplier As New CLS_SupplierBAL, Tabs As New CLS_IntegradorPestanasBAL
        Dim C = Client.GetOrCreateDefaultIntegrador(), S = Supplier.GetOrCreateDefaultIntegrador()
        ' Second calls must return the same ids as the first, so each default integrator exists
        ' once.
        Assert.Equal({C.Id, S.Id}, {Client.GetOrCreateDefaultIntegrador().Id, Supplier.GetOrCreateDefaultIntegrador().Id})
        Assert.Equal(Client.GetOrCreateDefaultSchedule().Id, C.ScheduleId)
        Assert.Equal("Todos los Proveedores", Supplier.GetOrCreateDefaultSubset().Title)
        Assert.Equal("Contactos", Tabs.FindBy(New CLS_IntegradorPestanasInfo With {.IdConfiguracion = C.Id}).Single.PageName)
        Assert.Equal(CLS_IntegradorPestanasInfo.eRelationType.HeaderVsDetailFilter, Tabs.FindBy(New CLS_IntegradorPestanasInfo With {.IdConfiguracion = S.Id}).Single.RelationType)
        Assert.Equal(1, SqlHelper.ExecuteScalar("select count(*) from dbSUBCONJUNTOS where Code = 'eSubconjuntoClientes'", Cs))
    End Sub

    <Fact> Sub BookYPlantillaInexistentes()
        Assert.Equal(0, New CLS_Book().GetBook("NoExiste").Id)
        Dim Template As New CLS_Template("NoExiste")
        Assert.Equal(0, Template.Id)
        Assert.Empty(Template.Fields)
        ' En un catálogo propio sin eSupplier registrado no se crea la ayuda de proveedores; sin Agenda_Sistema
        ' el integrador de clientes se crea sin agenda.
        Dim Config = [GLOBAL].CONFIG, Other = Cs.Replace("T003", "T003S")
        ' Points the framework at the T003S catalog. The earlier CONFIG, kept in Config, is put
        ' back in Finally even when an assertion throws.
        [GLOBAL].CONFIG = New CLS_ConfigInfo With {.SystemConnectionString = Other}
        Try
            ' With no eSupplier row in dbBLOQUES, the supplier help configuration returns 0 and no
            ' AYUDA-PROVEEDORES row is created.
            SqlHelper.ExecuteNonQuery("delete from dbBLOQUES where des_bloq = 'eSupplier'", Other)
            Assert.Equal(0, CLS_SupplierBAL.GetSupplierHelpConfiguration())
            Assert.Equal(0, SqlHelper.ExecuteScalar("select count(*) from dbTAB_EST where Description = 'AYUDA-PROVEEDORES'", Other))
            ' With Agenda_Sistema removed, the client integrator is still created, but with
            ' ScheduleId 0.
            SqlHelper.ExecuteNonQuery("delete from dbBLOQUES where des_bloq = 'Agenda_Sistema'", Other)
            Dim Integrador = New Client().GetOrCreateDefaultIntegrador()
            Assert.True(Integrador.Id > 0 AndAlso Integrador.ScheduleId = 0)
        Finally
            [GLOBAL].CONFIG = Config
        End Try
    End Sub

    <Fact> Sub UltimaClaveSinTablaEsNothing()
        ' A table that does not exist is expected to yield Nothing rather than an exception.
        Assert.Null(SQLFunctions.GetLastAssignedKey("NoExisteENC", "clave", "num_doc > 0", Cs))
    End Sub
End Class

''' <summary>
''' A named collection with parallelization disabled. Classes tagged with it run one at a time.
''' </summary>
<CollectionDefinition("Secuencial", DisableParallelization:=True)> Public Class Secuencial
End Class

''' <summary>
''' Las claves de cliente de otras pruebas en T003 no son numéricas: GetNextClientCode se prueba solo, en T003D.
''' </summary>
<Collection("Secuencial")> Public Class ClaveDeClienteTests
    <Fact> Sub SiguienteClaveDeCliente()
        Const Cs = "Data Source=127.0.0.1,14330;Initial Catalog=T003D;User ID=sa;Password=minetra;"
        Dim Config = [GLOBAL].CONFIG
        ' Swaps the configuration for this test only. The previous one is restored in Finally.
        [GLOBAL].CONFIG = New CLS_ConfigInfo With {.SystemConnectionString = Cs}
        Try
            Dim Code = Client.GetNextClientCode()
            Functions.InsertinBook("eClient", New List(Of CLS_FieldValues) From {New CLS_FieldValues("Clave", Code, FieldType.Clave)}, Nothing, Cs)
            ' Worked example: if GetNextClientCode gives "0007", inserting that key makes the next
            ' code "0008". ToString("0000") pads to four digits, so the expected codes are four
            ' digits wide.
            Assert.Equal((CInt(Code) + 1).ToString("0000"), Client.GetNextClientCode())
        Finally
            [GLOBAL].CONFIG = Config
        End Try
    End Sub
End Class
