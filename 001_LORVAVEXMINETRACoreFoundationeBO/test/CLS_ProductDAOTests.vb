Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks

Public Class CLS_ProductDAOTests
    Const Cs = "Data Source=127.0.0.1,14330;Initial Catalog=T001;User ID=sa;Password=minetra;"
    Private Dao As CLS_ProductDAO

    ''' <summary>
    ''' GLOBAL.CONFIG has to be set before the DAO is used, since Functions.GetHeaderTableName falls
    ''' back to its SystemConnectionString when given no connection string.
    ''' </summary>
    Public Sub New()
        [GLOBAL].CONFIG = New CLS_ConfigInfo With {.SystemConnectionString = Cs}
        Dao = New CLS_ProductDAO
    End Sub

    ''' <summary>
    ''' Uses a random 12-hex-character Code so repeated runs don't collide on Code, and stores the
    ''' Id returned by Insert back into the product.
    ''' </summary>
    Private Function Nuevo() As CLS_ProductInfo
        Dim Product As New CLS_ProductInfo With {.Code = "P" & Guid.NewGuid.ToString("N").Substring(0, 12), .Name = "Tornillo", .Price = 12.5D, .CurrencyId = 1, .CategoryId = 1, .Esrecurrente = True}
        Product.Id = Dao.Insert(Product)
        Return Product
    End Function

    <Fact> Sub GetEntityObjectPorIdYClave()
        Dim Product = Nuevo()
        ' Relies on InsertinBook's folio rule. With folio 35 and MAX(NUM_DOC) 40, folio becomes
        ' 41; with folio 50, it becomes 51; so each insert gets a larger NUM_DOC.
        Assert.True(Nuevo().Id > Product.Id)
        ' The CLng argument selects the lookup by Id, while the String overload below looks up by
        ' Code.
        Assert.Equal(Product.Code, Dao.GetEntityObject(CLng(Product.Id)).Code)
        Dim Found = Dao.GetEntityObject(Product.Code)
        Assert.Equal(Product.Id, Found.Id)
        Assert.Equal(12.5D, Found.Price)
        Assert.True(Found.Esrecurrente)
    End Sub

    <Fact> Sub UpdateConIdNegativoBorra()
        Dim Product = Nuevo()
        Product.Name = "Tuerca"
        ' Negating the Id sends the update to the row whose NUM_DOC is the negative value.
        Product.Id = -Product.Id
        Assert.Equal(1, Dao.Update(Product))
        Assert.Null(Dao.GetEntityObject(Product.Code))
        Assert.Equal("Tuerca", Dao.GetEntityObject(CLng(Product.Id)).Name)
    End Sub

    <Fact> Sub FindByEjemplo()
        Dim Product = Nuevo()
        Dim Found = Dao.FindBy(New CLS_ProductInfo With {.Code = Product.Code, .Price = 12.5D, .CategoryId = 1})
        Assert.Equal(Product.Id, Found.Single.Id)
    End Sub

    <Fact> Sub FindByEnTransaccionVeSusRenglones()
        Dim Code = "T" & Guid.NewGuid.ToString("N").Substring(0, 12)
        Using Transaction As New CLS_SqlCommandWithTransaction(Cs)
            ' Inserts a random NUM_DOC between 1,000,000 and 2,000,000,000 inside the transaction,
            ' so only the FindBy call that receives this transaction can see the row.
            Transaction.ExecuteNonQuery("INSERT INTO eProductENC (NUM_DOC, Clave, Descripcion) VALUES (@Id, @Code, 'X')", New SqlParameter("@Id", New Random().Next(1000000, 2000000000)), New SqlParameter("@Code", Code))
            Assert.Equal(Code, Dao.FindBy(New CLS_ProductInfo With {.Code = Code}, Transaction).Single.Code)
            Transaction.Rollback()
        End Using
        ' After the rollback the row is gone, and FindBy is expected to return Nothing rather than
        ' an empty list.
        Assert.Null(Dao.FindBy(New CLS_ProductInfo With {.Code = Code}))
    End Sub

    <Fact> Sub GetReportUneMonedaYCategoria()
        Dim Product = Nuevo()
        ' Expects currency 1 and category 1 in the test database to be named MXN and General.
        Dim Row = Dao.GetReport.Select(String.Format("Code = '{0}'", Product.Code)).Single
        Assert.Equal("MXN", Row("Currency"))
        Assert.Equal("General", Row("Category"))
    End Sub

    <Fact> Sub GetSimpleHelpTable()
        Dim Product = Nuevo()
        Assert.Single(Dao.GetSimpleHelpTable.Select(String.Format("Code = '{0}' AND Id = {1}", Product.Code, Product.Id)))
    End Sub

    <Fact> Sub FindByCodes()
        Dim Codes = New List(Of String) From {Nuevo().Code, Nuevo().Code, "NOEXISTE"}
        ' "NOEXISTE" is dropped without error, and both sides are sorted because the result order
        ' isn't asserted.
        Assert.Equal(Codes.Take(2).OrderBy(Function(C) C), Dao.FindByCodes(Codes).Select(Function(P) P.Code).OrderBy(Function(C) C))
    End Sub

    <Fact> Sub CreateIndexProductosNUM_DOCAndClave()
        ' The second call must also return True, so creating indexes that already exist must not
        ' fail.
        Assert.True(Dao.CreateIndexProductosNUM_DOCAndClave(Cs))
        Assert.True(Dao.CreateIndexProductosNUM_DOCAndClave(Cs))
    End Sub

    <Fact> Sub ClaveInexistenteDevuelveNothing()
        Assert.Null(Dao.GetEntityObject("NOEXISTE-" & Guid.NewGuid.ToString))
    End Sub

    <Fact> Sub BookSinRegistroFalla()
        ' Switches to a separate database so that deleting the registry row doesn't break the
        ' other tests. The expected message is the one thrown by Functions.GetTableName.
        Dao.ConnectionString = Cs.Replace("T001", "T001N")
        SqlHelper.ExecuteNonQuery("DELETE FROM dbBLOQUES WHERE des_bloq = 'eProduct'", Dao.ConnectionString)
        Assert.Equal("No encontré la tabla de encabezado del book [eProduct].", Assert.Throws(Of Exception)(Function() Dao.GetEntityObject(1L)).Message)
    End Sub

    <Fact> Sub InsertSinProductoFalla()
        Assert.StartsWith("No recibí los parámetros", Assert.Throws(Of Exception)(Function() Dao.Insert(Nothing)).Message)
    End Sub
End Class
