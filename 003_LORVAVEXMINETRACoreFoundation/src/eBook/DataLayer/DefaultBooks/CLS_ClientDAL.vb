Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer.DefaultBooks
    ''' <summary>
    ''' Acceso a datos del book "eClient" (tabla de empresas) y de sus reportes de árbol y producción por hotel.
    ''' </summary>
    Public Class CLS_ClientDAL
        Inherits CLS_CompanyDAO
        ''' <summary>
        ''' Passed to the base constructor, which ties this class to the eClient book. The queries
        ''' below leave {0} for GetDataTable to fill in.
        ''' </summary>
        Public Const BookName As String = "eClient"

        Public Sub New()
            MyBase.New(BookName)
        End Sub

        ''' <summary>
        ''' Matches num_doc alone, without the num_doc &gt; 0 test the other lookups apply, and
        ''' gives Nothing when no row has that number.
        ''' </summary>
        Public Function GetClient(ByVal Id As Long) As CLS_ClientInfo
            Return GetList(Of CLS_ClientInfo)("num_doc = @Id", Nothing, New SqlParameter("@Id", Id)).FirstOrDefault
        End Function

        ''' <summary>
        ''' Only rows with num_doc &gt; 0. If several share the RFC, the first in query order is
        ''' returned, and no order is given.
        ''' </summary>
        Public Function GetClient(ByVal RFC As String) As CLS_ClientInfo
            Return GetList(Of CLS_ClientInfo)("RFC = @RFC and num_doc > 0", Nothing, New SqlParameter("@RFC", RFC)).FirstOrDefault
        End Function

        ''' <summary>
        ''' Both RFC and num_doc must match, so a number that belongs to another RFC yields Nothing.
        ''' </summary>
        Public Function GetClient(ByVal RFC As String, ByVal ID As Integer) As CLS_ClientInfo
            Return GetList(Of CLS_ClientInfo)("RFC = @RFC and num_doc = @Id", Nothing, New SqlParameter("@RFC", RFC), New SqlParameter("@Id", ID)).FirstOrDefault
        End Function

        ''' <summary>
        ''' True only for a row with num_doc &gt; 0 and that RFC, through the same lookup.
        ''' </summary>
        Public Function ClientExists(ByVal RFC As String) As Boolean
            Return Not GetClient(RFC) Is Nothing
        End Function

        Public Function GetClients() As List(Of CLS_ClientInfo)
            Return GetList(Of CLS_ClientInfo)("num_doc > 0", Nothing)
        End Function

        Public Function FindBy(ByVal Client As CLS_ClientInfo) As List(Of CLS_ClientInfo)
            Return FindByExample(Client, Nothing)
        End Function

        ''' <summary>
        ''' Same example search, run on the given transaction; the overload above passes Nothing.
        ''' </summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo, ByVal Transaction As CLS_SqlCommandWithTransaction) As List(Of CLS_ClientInfo)
            Return FindByExample(Client, Transaction)
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return GetDataTable("select num_doc as Id, Clave, NombreComercial, RFC from {0} where num_doc > 0")
        End Function

        ''' <summary>
        ''' Clave is not assumed to be unique here: every live row with it comes back.
        ''' </summary>
        Public Function GetClientsByClave(ByVal Clave As String) As DataTable
            Return GetDataTable("select * from {0} where Clave = @Clave and num_doc > 0", New SqlParameter("@Clave", Clave))
        End Function

        ''' <summary>
        ''' Columns Id and ParentId are the pair that UpdateClientTree reads back from edited rows.
        ''' </summary>
        Public Function GetSimpleTreeReport() As DataTable
            Return GetDataTable("select num_doc as Id, ParentId, Clave, NombreComercial from {0} where num_doc > 0 ORDER BY NombreComercial")
        End Function

        ''' <summary>
        ''' Guarda el padre de cada renglón editado del árbol (columnas Id y ParentId de GetSimpleTreeReport), todos en una transacción.
        ''' </summary>
        Public Function UpdateClientTree(ByVal Rows() As DataRow) As Boolean
            Dim MaesterTablename = GetTableName()
            ' Commit runs only after every update has succeeded. An exception leaves the loop
            ' before Commit, and the Using still disposes the transaction.
            Using Transaction As New CLS_SqlCommandWithTransaction(Me.ConnectionString)
                For Each Row As DataRow In Rows
                    ' Each row's ParentId and Id go as parameters. A row without those columns
                    ' fails and stops the whole batch before Commit.
                    Transaction.ExecuteNonQuery(String.Format("UPDATE {0} SET ParentId = @ParentId WHERE num_doc = @Id", MaesterTablename), New SqlParameter("@ParentId", Row.Item("ParentId")), New SqlParameter("@Id", Row.Item("Id")))
                Next
                Transaction.Commit()
            End Using
            ' Always True when it returns; failures come out as exceptions, not as False.
            Return True
        End Function

        ''' <summary>
        ''' Búsqueda de clientes; un filtro con su valor por omisión ("", Nothing o 0) no se aplica. ContactName busca en los contactos (book eEndUser) y CampainId en dbCampanasClientes.
        ''' </summary>
        Public Function GetSimpleSearchTable(ByVal ComercialName As String, ByVal RFC As String, ByVal Code As String, ByVal CoreBusinessId As Integer, ByVal ExecutiveId As Integer, ByVal MarketSegmentId As Integer,
                                             ByVal StatusId As Integer, ByVal ContactName As String, ByVal CountryId As Integer, ByVal StateId As Integer, ByVal Phone As String, ByVal CampainId As Integer) As DataTable
            ' Each row pairs a WHERE fragment with its value, and row index i names its parameter
            ' @p i, so fragment and index must agree. The phone row uses @p10 twice with one
            ' parameter. A new filter goes at the end with the next number.
            Dim Filters As Object(,) = {{"A.NombreComercial like '%' + @p0 + '%'", ComercialName}, {"A.RFC = @p1", RFC}, {"A.Clave = @p2", Code},
                {"A.CoreBusinessId = @p3", CoreBusinessId}, {"A.ExecutiveId = @p4", ExecutiveId}, {"A.MarketSegmentId = @p5", MarketSegmentId}, {"A.StatusId = @p6", StatusId},
                {"A.num_doc in (select ClientId from " & Functions.GetHeaderTableName("eEndUser", Me.ConnectionString) & " where num_doc > 0 and Nombre like '%' + @p7 + '%')", ContactName},
                {"A.IdPais = @p8", CountryId}, {"A.IdEstado = @p9", StateId}, {"(A.Telefono like '%' + @p10 + '%' or A.Telefono2 like '%' + @p10 + '%')", Phone},
                {"A.num_doc in (select ClientId from dbCampanasClientes where CampaignId = @p11)", CampainId}}
            ' Starts with the live-row condition so that every applied filter can be appended with
            ' a leading and.
            Dim MyWhere As New System.Text.StringBuilder("A.num_doc > 0")
            Dim Parameters As New List(Of SqlParameter)
            For i = 0 To Filters.GetUpperBound(0)
                ' A filter is skipped when its value is Nothing, "" or an Integer 0, so an id of 0
                ' cannot be searched for. Example: ComercialName "Sol", StatusId 3 and everything
                ' else at its default give A.num_doc > 0 and A.NombreComercial like '%' + @p0 +
                ' '%' and A.StatusId = @p6, with @p0 = "Sol" and @p6 = 3.
                If Not (IsNothing(Filters(i, 1)) OrElse Filters(i, 1).Equals("") OrElse Filters(i, 1).Equals(0)) Then
                    MyWhere.Append(" and " & Filters(i, 0))
                    Parameters.Add(New SqlParameter("@p" & i, Filters(i, 1)))
                End If
            Next
            Return GetDataTable("select A.num_doc as Id, A.Clave, A.NombreComercial, A.RazonSocial, A.RFC, A.Telefono from {0} A where " & MyWhere.ToString & " ORDER BY A.NombreComercial", Parameters.ToArray)
        End Function

        ''' <summary>
        ''' Producción del hotel por cliente entre las fechas (dbProduccionClientes), con el padre de cada cliente para el árbol.
        ''' </summary>
        Public Function GetClientTreeProduction(ByVal HotelId As Integer, ByVal InitialDate As Date, ByVal FinalDate As Date) As DataTable
            ' The left join, with its tests in ON, keeps clients that have no production, and
            ' ISNULL turns their sums into 0. Both dates are inclusive.
            Return GetDataTable("select A.num_doc as Id, A.ParentId, A.Clave, A.NombreComercial, ISNULL(SUM(B.CuartosNoche), 0) as CuartosNoche, ISNULL(SUM(B.Ingreso), 0) as Ingreso from {0} A " &
                                "left join dbProduccionClientes B on B.ClientId = A.num_doc and B.HotelId = @HotelId and B.Fecha >= @InitialDate and B.Fecha <= @FinalDate " &
                                "where A.num_doc > 0 group by A.num_doc, A.ParentId, A.Clave, A.NombreComercial ORDER BY A.NombreComercial",
                                New SqlParameter("@HotelId", HotelId), New SqlParameter("@InitialDate", InitialDate), New SqlParameter("@FinalDate", FinalDate))
        End Function

        ''' <summary>
        ''' Estadísticas StatCode1 y StatCode2 del hotel por cliente al cierre CloseDate (dbEstadisticaClientes), con el padre de cada cliente para el árbol.
        ''' </summary>
        Public Function GetStatisticReport(ByVal CloseDate As DateTime, ByVal HotelId As Integer, ByVal StatCode1 As String, ByVal StatCode2 As String) As DataTable
            ' The CASE has no ELSE, so it yields NULL for other codes, which SUM skips. Each
            ' column therefore sums only its own code, and ISNULL gives 0 when none matched. The
            ' left join keeps clients that have no statistics.
            Return GetDataTable("select A.num_doc as Id, A.ParentId, A.Clave, A.NombreComercial, ISNULL(SUM(CASE WHEN B.StatCode = @StatCode1 THEN B.Valor END), 0) as Estadistica1, " &
                                "ISNULL(SUM(CASE WHEN B.StatCode = @StatCode2 THEN B.Valor END), 0) as Estadistica2 from {0} A " &
                                "left join dbEstadisticaClientes B on B.ClientId = A.num_doc and B.HotelId = @HotelId and B.FechaCierre = @CloseDate " &
                                "where A.num_doc > 0 group by A.num_doc, A.ParentId, A.Clave, A.NombreComercial ORDER BY A.NombreComercial",
                                New SqlParameter("@CloseDate", CloseDate), New SqlParameter("@HotelId", HotelId), New SqlParameter("@StatCode1", StatCode1), New SqlParameter("@StatCode2", StatCode2))
        End Function

        ''' <summary>
        ''' Clientes vivos sin cuenta contable (CveCtaContable vacía), en la base del sistema.
        ''' </summary>
        Public Shared Function cxc_ObtenClientesSinCuenta() As DataTable
            ' Shared, so it makes its own instance. ISNULL makes a NULL and an empty
            ' CveCtaContable both count as missing.
            Return New CLS_ClientDAL().GetDataTable("select * from {0} where num_doc > 0 and ISNULL(CveCtaContable, '') = ''")
        End Function
    End Class
End Namespace
