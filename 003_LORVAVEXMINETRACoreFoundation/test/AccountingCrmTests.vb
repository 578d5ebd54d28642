Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects
Imports LORVAVEX.MINETRA.BackEndCore

''' <summary>
''' Contabilidad electrónica (Guardata, licencias) y CRM de hoteles contra el sustituto de SQL Server.
''' </summary>
Public Class AccountingCrmTests
    ''' <summary>
    ''' Shared random source for the hotel and project Ids, which are drawn from 1000 upward, so
    ''' reruns against the same databases seldom reuse an existing key.
    ''' </summary>
    Private Shared ReadOnly Rnd As New Random
    ''' <summary>
    ''' Builds a connection to catalog Db on the fixed test server; Sys, G and D differ only in the
    ''' catalog.
    ''' </summary>
    Private Shared Function Cs(Db As String) As String
        Return "Data Source=127.0.0.1,14330;Initial Catalog=" & Db & ";User ID=sa;Password=minetra;"
    End Function
    Private ReadOnly Sys As String = Cs("T003"), G As String = Cs("T003G"), D As String = Cs("T003D")

    ''' <summary>
    ''' Each test in this class starts by replacing GLOBAL.CONFIG, so the BALs and DAOs that read it
    ''' get Sys as the system database along with the license service URL given here.
    ''' </summary>
    Public Sub New()
        [GLOBAL].CONFIG = New CLS_ConfigInfo With {.SystemConnectionString = Sys, .LicenseServiceUrl = "http://127.0.0.1:5092"}
    End Sub

    ''' <summary>
    ''' Writes a row with a single text field into Book on database Cs and returns the result of
    ''' InsertinBook, which the tests use as the new NUM_DOC.
    ''' </summary>
    Private Function Insert(Book As String, Cs As String, Field As String, Value As Object) As Integer
        Return Functions.InsertinBook(Book, New List(Of CLS_FieldValues) From {New CLS_FieldValues(Field, Value, FieldType.Texto)}, Nothing, Cs)
    End Function

    <Fact> Public Sub GuardataProjectAndPath()
        Dim Bal As New CLS_ContabilidadElectronicaSINFbal
        Assert.Equal(1, Bal.GetIdGuardataProject())
        Assert.Equal("guardata", Bal.GetPathGuardataProject())
    End Sub

    <Fact> Public Sub StringConexionFromLocalProject()
        Dim Id = Rnd.Next(1000, Integer.MaxValue)
        ' The project row has two sets of columns: Ebook* point at catalog T003G and Password* at
        ' T003P, so the next asserts can tell which set was used.
        SqlHelper.ExecuteNonQuery("insert into chkProyectos (IdProyecto, EbookServer, EbookUser, EbookPassword, EbookDatabase, PasswordServer, PasswordUser, PasswordPassword, PasswordDatabase) values (@Id, 'srv', 'sa', 'x', 'T003G', 'srv', 'sa', 'x', 'T003P')",
            Sys, 30, New SqlParameter("@Id", Id))
        Dim Bal As New CLS_ContabilidadElectronicaSINFbal
        ' With no second argument the Ebook* columns build the string, in the order server,
        ' catalog, user, password.
        Assert.Equal("Data Source=srv;Initial Catalog=T003G;User ID=sa;Password=x", Bal.GetStringConexionGuardata(Id))
        ' Passing "PASS" switches to the Password* columns, recognised here only by their catalog.
        Assert.Contains("Initial Catalog=T003P", Bal.GetStringConexionGuardata(Id, "PASS"))
    End Sub

    <Fact> Public Sub StringConexionRefusedByLicenseService()
        ' Project -1 is refused by the license service; the message carries the proxy method name
        ' and the 403 status.
        Dim ex = Assert.Throws(Of Exception)(Function() New CLS_ContabilidadElectronicaSINFbal().GetStringConexionGuardata(-1))
        Assert.Matches("CLS_LicenseServiceProxy.LicenseServiceActive: .*403", ex.Message)
        ' Una carpeta con las respuestas del servicio no es el servicio.
        Dim Folder = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(Folder, "projects"))
        IO.File.WriteAllText(IO.Path.Combine(Folder, "active"), "")
        Dim Project As New LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo With {.EbookServer = "srv", .EbookDatabase = "T003G"}
        ' The file is named after the requested project Id, -1, inside the projects folder.
        Using Writer As New IO.StreamWriter(IO.Path.Combine(Folder, "projects", "-1"))
            Call New Xml.Serialization.XmlSerializer(Project.GetType).Serialize(Writer, Project)
        End Using
        ' The URL is now a folder path, so the proxy rejects it for not being http or https,
        ' whatever files the folder holds; the constructor restores the URL before the next test
        ' in this class.
        [GLOBAL].CONFIG.LicenseServiceUrl = Folder
        ex = Assert.Throws(Of Exception)(Function() New CLS_ContabilidadElectronicaSINFbal().GetStringConexionGuardata(-1))
        Assert.Equal("CLS_LicenseServiceProxy.LicenseServiceActive: El servicio de licencias debe estar en una dirección http o https.", ex.Message)
    End Sub

    <Fact> Public Sub IdsXMLsAgrupados()
        ' A fresh GUID as the group name means exactly one row in gGruposComprobantes can match.
        Dim Group = Guid.NewGuid.ToString
        Insert("gGruposComprobantes", G, "GruposNombreId", Group)
        Assert.Equal(1, New CLS_ContabilidadElectronicaSINFbal().GetIdsXMLsAgrupados(Group, G).Rows.Count)
    End Sub

    <Fact> Public Sub IdGudardataByUUID()
        Dim UUID = Guid.NewGuid.ToString
        ' IdGudardata must return the NUM_DOC of the gMaestra row holding the UUID, and 0 for an
        ' unknown UUID.
        Dim Id = Insert("gMaestra", G, "UUID", UUID)
        Dim Bal As New CLS_ContabilidadElectronicaSINFbal
        Assert.Equal(Id, Bal.IdGudardata(UUID, G))
        Assert.Equal(0, Bal.IdGudardata(Guid.NewGuid.ToString, G))
    End Sub

    <Fact> Public Sub UpdateIdGuardataOnPoliza()
        ' The póliza is written to Sys with IDGUARDATA 0; the assert then reads epolizaENC, which
        ' is the book's header table, to see the 77.
        Dim Poliza = Functions.InsertinBook("epoliza", New List(Of CLS_FieldValues) From {New CLS_FieldValues("IDGUARDATA", 0, FieldType.Numero)}, Nothing, Sys)
        Call New CLS_ContabilidadElectronicaSINFbal().UpdateIdGuardata(77, Poliza)
        Assert.Equal(77, SqlHelper.ExecuteScalar("select IDGUARDATA from epolizaENC where NUM_DOC = @Id", Sys, New SqlParameter("@Id", Poliza)))
    End Sub

    <Fact> Public Sub OrigenDatosExist()
        ' Only the listed spelling counts: "clientes" is an origin and "Clients" is not.
        Assert.True(CLS_gMaestraInfo.OrigenDatos.Exist("clientes"))
        Assert.False(CLS_gMaestraInfo.OrigenDatos.Exist("Clients"))
    End Sub

    <Fact> Public Sub ReplicationChains()
        Dim Company As New CLS_HotelCompanyInfo With {.CveCia = "A1", .NomCia = "Hotel", .TypTab = "T", .OriEmp = 1}
        ' Pairs follow the order CLAVE, DESC, TYPTAB, ORIEMP, each ending in Chr(17) except the
        ' last, which ends the chain with Chr(20); OriEmp 1 is written as "1".
        Assert.Equal("008 010 0000002628 CLAVE=A1" & Chr(17) & "DESC=Hotel" & Chr(17) & "TYPTAB=T" & Chr(17) & "ORIEMP=1" & Chr(20), CLS_HotelCompanyBAL.GetTabEstChain(Company))
        ' Only the opening is checked; the company fields in this chain carry the 73 suffix.
        Assert.StartsWith("008 011 0000020180 CVECIA73=A1" & Chr(17) & "NOMCIA73=Hotel", CLS_HotelCompanyBAL.GetTabCiaChain(Company))
    End Sub

    <Fact> Public Sub LocalHotelCompanies()
        Dim Hotel = Rnd.Next(1000, Integer.MaxValue)
        ' The key "C" plus the random hotel number is unique to this run, so row 0 can only be
        ' this company once it is related to that hotel.
        Dim Company = Insert("crmHotelCompany", Sys, "CveCia", "C" & Hotel)
        CLS_HotelCompanyRelationBAL.Save(New CLS_HotelCompanyRelationInfo With {.IdHotel = Hotel, .IdCompany = Company})
        Assert.Equal("C" & Hotel, CLS_HotelCompanyBAL.GetLocalHotelCompanies(Hotel).Rows(0)("CveCia"))
    End Sub

    <Fact> Public Sub RelationSaveAndFindBy()
        Dim Relation As New CLS_HotelCompanyRelationInfo With {.IdHotel = Rnd.Next(1000, Integer.MaxValue), .IdCompany = 1}
        ' With Id 0, Save inserts and returns the new Id; once Id is set, Save updates and returns
        ' the affected-row count, 1.
        Relation.Id = CLS_HotelCompanyRelationBAL.Save(Relation)
        Relation.IdCompany = 2
        Assert.Equal(1, CLS_HotelCompanyRelationBAL.Save(Relation))
        ' Filtering by IdHotel alone must return just the one relation, now carrying IdCompany 2.
        Dim Found = Assert.Single(CLS_HotelCompanyRelationBAL.FindBy(New CLS_HotelCompanyRelationInfo With {.IdHotel = Relation.IdHotel}))
        Assert.Equal({Relation.Id, 2}, {Found.Id, Found.IdCompany})
    End Sub

    <Fact> Public Async Function UpdateTabEstCreatesThenUpdates() As Task
        Dim Hotel As New CLS_HotelInfo, be As New CLS_BackEndMinetra With {.ConnectionString = D}
        Dim Company As New CLS_HotelCompanyInfo With {.CveCia = Guid.NewGuid.ToString, .NomCia = "Uno", .TypTab = "T", .OriEmp = 1}
        ' The first call creates the F_TAB_EST row for a new CveCia, and the second updates the
        ' same row, so Single later proves no duplicate was made.
        Assert.True(Await CLS_HotelCompanyBAL.UpdateTab_est(Hotel, Company, be))
        Company.NomCia = "Dos"
        Assert.True(Await CLS_HotelCompanyBAL.UpdateTab_est(Hotel, Company, be))
        ' The hotel passed in is marked "Replicando..." by UpdateTab_est.
        Assert.Equal("Replicando...", Hotel.ConnectionStatus)
        Dim Rows = SqlHelper.ExecuteDatatable("select desc1, oriemp from F_TAB_EST where clave = @c", D, New SqlParameter("@c", Company.CveCia))
        ' oriemp is read back as True from the value 1.
        Assert.Equal({"Dos", True}, {Rows.Rows.Cast(Of DataRow).Single()("desc1"), Rows.Rows(0)("oriemp")})
    End Function

    <Fact> Public Async Function UpdateTabCiaCreatesThenUpdates() As Task
        Dim be As New CLS_BackEndMinetra With {.ConnectionString = D}
        Dim Company As New CLS_HotelCompanyInfo With {.CveCia = Guid.NewGuid.ToString, .NomCia = "Uno", .TypTab = "T", .RFC = "XAXX010101000"}
        Assert.True(Await CLS_HotelCompanyBAL.UpdateTabCia(New CLS_HotelInfo, Company, be))
        Company.NomCia = "Dos"
        Assert.True(Await CLS_HotelCompanyBAL.UpdateTabCia(New CLS_HotelInfo, Company, be))
        Dim Row = SqlHelper.ExecuteDatatable("select * from F_TABCIA73 where cvecia73 = @c", D, New SqlParameter("@c", Company.CveCia)).Rows.Cast(Of DataRow).Single()
        ' After two calls the row holds the latest name and the RFC, and its status is "A".
        Assert.Equal({"Dos", "XAXX010101000", "A"}, {Row("nomcia73"), Row("rfc___73"), Row("status73")})
    End Function

    <Fact> Public Sub RelationSaveWithoutRelationFails()
        ' Save(Nothing) throws an exception whose message begins with the class and method name.
        Assert.Contains("HotelCompanyRelationBAL.Save: No recibí", Assert.Throws(Of Exception)(Function() CLS_HotelCompanyRelationBAL.Save(Nothing)).Message)
    End Sub

    <Fact> Public Async Function UpdateTabEstWithoutBackEndConnectionFails() As Task
        ' A back end with no ConnectionString makes UpdateTab_est throw, with the method name as
        ' the message prefix.
        Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() CLS_HotelCompanyBAL.UpdateTab_est(New CLS_HotelInfo, New CLS_HotelCompanyInfo, New CLS_BackEndMinetra))
        Assert.StartsWith("HotelCompanyBAL.UpdateTab_est:", ex.Message)
    End Function
End Class
