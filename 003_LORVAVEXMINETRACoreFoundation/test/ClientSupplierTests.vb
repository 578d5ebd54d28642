Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks

''' <summary>
''' Clientes y proveedores por Client y CLS_SupplierBAL contra el sustituto de SQL Server.
''' </summary>
Public Class ClientSupplierTests
    ''' <summary>
    ''' Every client and supplier test uses this system catalog unless a BAL is given another
    ''' connection.
    ''' </summary>
    Private Const Sys As String = "Data Source=127.0.0.1,14330;Initial Catalog=T003;User ID=sa;Password=minetra;"
    Private Shared ReadOnly Rnd As New Random
    ''' <summary>
    ''' Client BAL shared by the tests of one instance; the constructor points it at Sys.
    ''' </summary>
    Private ReadOnly Bal As New Client

    Public Sub New()
        ' GLOBAL.CONFIG is set only when empty, so a configuration left by another test class
        ' stays; Bal still uses Sys through its own ConnectionString.
        If [GLOBAL].CONFIG Is Nothing Then [GLOBAL].CONFIG = New CLS_ConfigInfo With {.SystemConnectionString = Sys}
        Bal.ConnectionString = Sys
    End Sub

    ''' <summary>
    ''' Uppercase hex characters from a new GUID; Length can be at most 32.
    ''' </summary>
    Private Shared Function Code(Length As Integer) As String
        Return Guid.NewGuid.ToString("N").Substring(0, Length).ToUpper
    End Function

    ' Clave 0000 no cambia la clave mayor que lee Client.GetNextClientCode.
    Private Function NewClient() As CLS_ClientInfo
        ' The fixed Ids 3 to 8 and the random RFC, name and phone are the values that
        ' SimpleSearchAppliesEachOfItsTwelveFilters searches for.
        Dim Info As New CLS_ClientInfo With {.RFC = Code(13), .Clave = "0000", .NombreComercial = "Cliente " & Code(8), .CveCtaContable = "", .Telefono = "55" & Code(8),
            .CoreBusinessId = 3, .ExecutiveId = 4, .MarketSegmentId = 5, .StatusId = 6, .IdPais = 7, .IdEstado = 8}
        ' Id is 0 here, so Save inserts and returns the new NUM_DOC.
        Info.Id = Bal.Save(Info)
        Return Info
    End Function

    <Fact> Public Sub SaveGetAndFindClient()
        Dim Info = NewClient()
        Assert.True(Info.Id > 0)
        Info.Municipio = "Mérida"
        ' Id is set now, so Save updates and returns 1.
        Assert.Equal(1, Bal.Save(Info))
        Assert.Equal("Mérida", Bal.GetClient(Info.Id).Municipio)
        Assert.Equal(Info.Id, Bal.GetClient(Info.RFC).Id)
        ' GetClient(RFC, Id) returns the client only when both match; Id + 1 gives Nothing.
        Assert.Equal(Info.Id, Bal.GetClient(Info.RFC, Info.Id).Id)
        Assert.Null(Bal.GetClient(Info.RFC, Info.Id + 1))
        Assert.True(Bal.ClientExists(Info.RFC))
        Assert.Contains(Bal.GetClients, Function(c) c.Id = Info.Id)
        ' The RFC and Municipio become the filters; the row stored as "Mérida" is still found with
        ' "mérida", because the SQL equality decides the match.
        Assert.Equal(Info.Id, Bal.FindBy(New CLS_ClientInfo With {.RFC = Info.RFC, .Municipio = "mérida"}).Single.Id)
    End Sub

    <Fact> Public Sub UpdateObservacion()
        Dim Info = NewClient()
        ' UpdateObservacion returns the affected-row count, 1 for an existing Id.
        Assert.Equal(1, Bal.UpdateObservacion(Info.Id, "Nota"))
        Assert.Equal("Nota", Bal.GetClient(Info.Id).Observaciones)
    End Sub

    <Fact> Public Sub HelpTableAndClientsByClave()
        Dim Info = NewClient()
        Assert.Equal(Info.RFC, Bal.GetSimpleHelpTable.Select("Id = " & Info.Id).Single()("RFC"))
        ' Many test clients share Clave "0000", so the result is narrowed by NUM_DOC.
        Assert.Single(Bal.GetClientsByClave(Info.Clave).Select("NUM_DOC = " & Info.Id))
    End Sub

    <Fact> Public Sub SimpleSearchAppliesEachOfItsTwelveFilters()
        Dim Info = NewClient(), Campaign = Rnd.Next(1000, Integer.MaxValue), Contact = "Contacto " & Code(8)
        Functions.InsertinBook("eEndUser", New List(Of CLS_FieldValues) From {New CLS_FieldValues("ClientId", Info.Id, FieldType.Numero), New CLS_FieldValues("Nombre", Contact, FieldType.Texto)}, Nothing, Sys)
        SqlHelper.ExecuteNonQuery("insert into dbCampanasClientes (CampaignId, ClientId) values (@Campaign, @Id)", Sys, 30, New SqlParameter("@Campaign", Campaign), New SqlParameter("@Id", Info.Id))
        ' Positional wrapper around the twelve GetSimpleSearchTable arguments; it counts rows for
        ' this client only.
        Dim Search = Function(A As Object()) Bal.GetSimpleSearchTable(A(0), A(1), A(2), A(3), A(4), A(5), A(6), A(7), A(8), A(9), A(10), A(11)).Select("Id = " & Info.Id).Length
        ' The name, contact and phone are cut to substrings, so those three filters are shown to
        ' match partial text; the other arguments are exact values.
        Dim Args As Object() = {Info.NombreComercial.Substring(3), Info.RFC, Info.Clave, 3, 4, 5, 6, Contact.Substring(2), 7, 8, Info.Telefono.Substring(2), Campaign}
        Assert.Equal(1, Search(Args))
        ' Empty strings and zeros disable every filter, so the client still appears.
        Assert.Equal(1, Search({"", "", "", 0, 0, 0, 0, "", 0, 0, "", 0}))
        For i = 0 To 11
            Dim Wrong = CType(Args.Clone, Object())
            ' Changing one argument at a time to "zz" or 99 must drop the client, which shows that
            ' each of the twelve arguments is applied.
            Wrong(i) = If(TypeOf Args(i) Is String, "zz", 99)
            Assert.Equal(0, Search(Wrong))
        Next
    End Sub

    <Fact> Public Sub UpdateClientTreeSavesTheParent()
        Dim Parent = NewClient(), Child = NewClient()
        Dim Row = Bal.GetSimpleTreeReport.Select("Id = " & Child.Id).Single
        ' Only ParentId changes in the row taken from the tree report; UpdateClientTree writes it
        ' back.
        Row("ParentId") = Parent.Id
        Assert.True(Bal.UpdateClientTree({Row}))
        Assert.Equal(Parent.Id, Bal.GetSimpleTreeReport.Select("Id = " & Child.Id).Single()("ParentId"))
    End Sub

    <Fact> Public Sub TreeProductionAndStatisticReport()
        Dim Info = NewClient(), Hotel = Rnd.Next(1000, Integer.MaxValue)
        For Each Fecha In {#1/10/2024#, #1/20/2024#, #2/5/2024#}
            SqlHelper.ExecuteNonQuery("insert into dbProduccionClientes (HotelId, ClientId, Fecha, CuartosNoche, Ingreso) values (@Hotel, @Id, @Day, 2, 150.5)", Sys, 30,
                New SqlParameter("@Hotel", Hotel), New SqlParameter("@Id", Info.Id), New SqlParameter("@Day", Fecha))
        Next
        For Each Stat In {New Object() {#1/31/2024#, "CN", 10}, New Object() {#1/31/2024#, "ING", 500}, New Object() {#1/30/2024#, "CN", 7}}
            SqlHelper.ExecuteNonQuery("insert into dbEstadisticaClientes (HotelId, ClientId, FechaCierre, StatCode, Valor) values (@Hotel, @Id, @Day, @Code, @Value)", Sys, 30,
                New SqlParameter("@Hotel", Hotel), New SqlParameter("@Id", Info.Id), New SqlParameter("@Day", Stat(0)), New SqlParameter("@Code", Stat(1)), New SqlParameter("@Value", Stat(2)))
        Next
        ' January 1 to 31 covers only the 1/10 and 1/20 rows, so the nights are 2 + 2 = 4 and the
        ' income is 150.5 + 150.5 = 301; the February row is left out.
        Dim Production = Bal.GetClientTreeProduction(Hotel, #1/1/2024#, #1/31/2024#).Select("Id = " & Info.Id).Single
        Assert.Equal({4D, 301D}, {CDec(Production("CuartosNoche")), CDec(Production("Ingreso"))})
        ' The closing date 1/31 picks CN = 10 as Estadistica1 and ING = 500 as Estadistica2; the
        ' CN = 7 row dated 1/30 is ignored.
        Dim Statistic = Bal.GetStatisticReport(#1/31/2024#, Hotel, "CN", "ING").Select("Id = " & Info.Id).Single
        Assert.Equal({10D, 500D}, {CDec(Statistic("Estadistica1")), CDec(Statistic("Estadistica2"))})
    End Sub

    <Fact> Public Sub ClientsWithoutAccount()
        Dim Without = NewClient(), Owing = NewClient()
        ' NewClient stores an empty CveCtaContable; giving this client an account must remove it
        ' from the list of clients without one.
        Owing.CveCtaContable = "105.01.001"
        Bal.Save(Owing)
        Dim Table = Client.cxc_ObtenClientesSinCuenta
        Assert.Single(Table.Select("NUM_DOC = " & Without.Id))
        Assert.Empty(Table.Select("NUM_DOC = " & Owing.Id))
    End Sub

    <Fact> Public Sub SupplierSaveGetFindAndObservacion()
        Dim Suppliers As New CLS_SupplierBAL, Info As New CLS_SupplierInfo With {.RFC = Code(13), .NombreComercial = "Proveedor " & Code(8)}
        Info.Id = Suppliers.Save(Info)
        Info.Colonia = "Centro"
        Assert.Equal(1, Suppliers.Save(Info))
        Assert.Equal("Centro", Suppliers.GetSupplier(Info.Id).Colonia)
        ' The lookup by RFC must return the supplier whose Id was assigned by the first Save.
        Assert.Equal(Info.Id, Suppliers.GetEntityObjectByRfc(Info.RFC).Id)
        Assert.Contains(Suppliers.GetSuppliers, Function(s) s.Id = Info.Id)
        Assert.Equal(1, Suppliers.UpdateObservacion(Info.Id, "Nota"))
        ' FindBy returns the stored row, so the observation written by UpdateObservacion comes
        ' back.
        Assert.Equal("Nota", Suppliers.FindBy(New CLS_SupplierInfo With {.RFC = Info.RFC}).Single.Observaciones)
    End Sub

    <Fact> Public Sub SupplierSaveGoesToTheDatabaseOfTheBal()
        ' Same server and credentials, but catalog T003B.
        Dim Other = Sys.Replace("T003", "T003B"), Info As New CLS_SupplierInfo With {.RFC = Code(13)}
        Info.Id = New CLS_SupplierBAL With {.ConnectionString = Other}.Save(Info)
        Assert.Equal(Info.Id, New CLS_SupplierBAL With {.ConnectionString = Other}.GetEntityObjectByRfc(Info.RFC).Id)
        ' The default BAL reads Sys, so the supplier saved in T003B is not found there.
        Assert.Null(New CLS_SupplierBAL().GetEntityObjectByRfc(Info.RFC))
    End Sub

    <Fact> Public Sub FindByInTransactionSeesUncommittedRowsUntilRollback()
        ' The NUM_DOC is chosen by hand because the rows bypass InsertinBook and are written
        ' straight into both header tables inside the transaction.
        Dim Rfc = Code(13), Id = Rnd.Next(1000000, 2000000)
        Using Tx As New CLS_SqlCommandWithTransaction(Sys)
            For Each Table In {"dbEmpresasENC", "dbProveedoresENC"}
                Tx.ExecuteNonQuery("insert into " & Table & " (NUM_DOC, RFC, NombreComercial) values (@Id, @RFC, 'En transacción')", New SqlParameter("@Id", Id), New SqlParameter("@RFC", Rfc))
            Next
            ' FindBy given Tx sees the uncommitted rows.
            Assert.Equal(Id, Bal.FindBy(New CLS_ClientInfo With {.RFC = Rfc}, Tx).Single.Id)
            Assert.Equal(Id, (New CLS_SupplierBAL).FindBy(New CLS_SupplierInfo With {.RFC = Rfc}, Tx).Single.Id)
            Tx.Rollback()
        End Using
        ' After the rollback, FindBy returns Nothing rather than an empty list.
        Assert.Null(Bal.FindBy(New CLS_ClientInfo With {.RFC = Rfc}))
        Assert.Null((New CLS_SupplierBAL).FindBy(New CLS_SupplierInfo With {.RFC = Rfc}))
    End Sub

    <Fact> Public Sub UnknownRfcGivesNothing()
        Dim Rfc = Code(13)
        ' Each lookup by an RFC nobody has reports absence as Nothing or False, not as an
        ' exception.
        Assert.Null(Bal.GetClient(Rfc))
        Assert.False(Bal.ClientExists(Rfc))
        Assert.Null((New CLS_SupplierBAL).GetEntityObjectByRfc(Rfc))
    End Sub

    <Fact> Public Sub SaveOfNothingIsRefused()
        ' The whole message is compared, so any change to its wording breaks this test.
        Assert.Equal("Client.Save: No recibí el parámetro correcto para guardar los datos.", Assert.Throws(Of Exception)(Function() Bal.Save(Nothing)).Message)
    End Sub
End Class
