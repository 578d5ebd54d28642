' Reads and writes products kept in the "book" named by BookName, whose real header table name is
' looked up at run time before any SQL is built. Every read builds a SQL text, runs it through
' SqlHelper or a caller's transaction, and turns each DataRow into a CLS_ProductInfo through the
' protected GetEntityObject(DataRow). Writes do not build SQL here: Insert and Update fill a list
' of CLS_FieldValues (column, value, FieldType) and pass it to InsertinBook or UpdateinBook. Rows
' with num_doc not greater than zero count as deleted and are filtered out of every read except
' the lookup by Id. ConnectionString is the state shared by the methods and must hold a usable
' value before they are called.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Public Class CLS_ProductDAO
    ''' <summary>
    ''' Key used for every header table lookup and for InsertinBook and UpdateinBook, so changing it
    ''' points the whole class at another book.
    ''' </summary>
    Public Const BookName As String = "eProduct"
    ''' <summary>
    ''' Used by every method except the transactional FindBy, which goes through the transaction,
    ''' and CreateIndexProductosNUM_DOCAndClave, which takes its own connection string.
    ''' </summary>
    Public Property ConnectionString As String
    Public Sub New()
        ' The global config is copied only when it exists and its connection string is non-empty;
        ' otherwise ConnectionString stays Nothing until a caller sets it.
        If (Not LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing) AndAlso (Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)) Then
            Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub
    ''' <summary>
    ''' Loads one product by its num_doc, e.g. Id 42 gives "select * from &lt;table&gt; where
    ''' num_doc = 42;". There is no num_doc &gt; 0 filter, so a negative Id can return a row the
    ''' other reads treat as deleted. A missing header table raises an exception, while a missing
    ''' row just returns Nothing.
    ''' </summary>
    Public Overridable Function GetEntityObject(ByVal Id As Long) As CLS_ProductInfo
        Dim Result As CLS_ProductInfo = Nothing
        ' CLS_MAESTRA is created on this instance's connection for each call, so the table name is
        ' resolved against the same database the query then runs on.
        Dim MaesterTablename = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
        If Not String.IsNullOrEmpty(MaesterTablename) Then
            Dim DATA = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where num_doc = {1};", MaesterTablename, Id), Me.ConnectionString)
            If (Not DATA Is Nothing) AndAlso (DATA.Rows.Count > 0) Then
                ' Only the first returned row is mapped; any further rows are ignored.
                Result = GetEntityObject(DATA.Rows(0))
            End If
        Else
            Throw New Exception(String.Format("No encontré la tabla de encabezado del book [{0}].", BookName))
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Loads one active product by its Clave. The code is passed through sqlEscape and wrapped in
    ''' single quotes, and num_doc &gt; 0 keeps deleted rows out. If several active rows share the
    ''' code, the first row in the database's order is returned.
    ''' </summary>
    Public Overridable Function GetEntityObject(ByVal Clave As String) As CLS_ProductInfo
        Dim Result As CLS_ProductInfo = Nothing
        Dim MaesterTablename = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
        If Not String.IsNullOrEmpty(MaesterTablename) Then
            Dim DATA = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where {1} = '{2}' and num_doc > 0;", MaesterTablename, "Clave", LORVAVEX.PROCNASA.Funciones.sqlEscape(Clave)), Me.ConnectionString)
            If (Not DATA Is Nothing) AndAlso (DATA.Rows.Count > 0) Then
                Result = GetEntityObject(DATA.Rows(0))
            End If
        Else
            Throw New Exception(String.Format("No encontré la tabla de encabezado del book [{0}].", BookName))
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Shared row mapper for every read that selects all columns. Each column named here must exist
    ''' in the row's table, because the DataRow indexer throws for an unknown column name. A Nothing
    ''' row raises an exception instead of returning Nothing.
    ''' </summary>
    Protected Overridable Function GetEntityObject(ByVal Row As DataRow) As CLS_ProductInfo
        Dim Result As CLS_ProductInfo = Nothing
        If Not Row Is Nothing Then
            Dim Item As New CLS_ProductInfo
            With Item
                ' Columns guarded by IsDBNull leave the property at its CLS_ProductInfo default
                ' when the column is null. The Object value is converted to the property's type at
                ' run time, so an incompatible stored value throws here.
                If Not IsDBNull(Row.Item("NUM_DOC")) Then .Id = Row.Item("NUM_DOC")
                If Not IsDBNull(Row.Item("IdCategoria")) Then .CategoryId = Row.Item("IdCategoria")
                ' Text columns are not guarded: ToString on DBNull yields an empty string, so a
                ' null Clave becomes "" after Trim rather than keeping the default.
                .Code = Row.Item("Clave").ToString.Trim
                .Description = Row.Item("DescripcionLarga").ToString.Trim
                If Not IsDBNull(Row.Item("Impuesto")) Then .Tax = Row.Item("Impuesto")
                .Name = Row.Item("Descripcion").ToString.Trim
                If Not IsDBNull(Row.Item("ValorUnitario")) Then .Price = Row.Item("ValorUnitario")
                If Not IsDBNull(Row.Item("IdMoneda")) Then .CurrencyId = Row.Item("IdMoneda")
                .BarCode = Row.Item("CodigoProducto").ToString.Trim
                .MeasureUnit = Row.Item("Medida").ToString.Trim
                .AccountNumber = Row.Item("CveCtaContable").ToString.Trim
                ' factor_con is read as trimmed text, matching the Texto type Insert and Update
                ' use for it.
                .FactorConversion = Row.Item("factor_con").ToString.Trim
                .ClaveIngrediente = Row.Item("Cve_Ingred").ToString.Trim
                If Not IsDBNull(Row.Item("PrecioMinimo")) Then .PrecioMinimo = Row.Item("PrecioMinimo")
                If Not IsDBNull(Row.Item("PrecioMaximo")) Then .PrecioMaximo = Row.Item("PrecioMaximo")
                If Not IsDBNull(Row.Item("IEPS")) Then .IEPS = Row.Item("IEPS")
                If Not IsDBNull(Row.Item("AfectaExistencia")) Then .AfectaExistencia = Row.Item("AfectaExistencia")
                .ClaveProdServ = Row.Item("ClaveProdServ").ToString.Trim
                .ClaveUnidad = Row.Item("ClaveUnidad").ToString.Trim
                If Not IsDBNull(Row.Item("CostoFijo")) Then .CostoFijo = Row.Item("CostoFijo")
                If Not IsDBNull(Row.Item("CuentaCompaq")) Then .CuentaCompaq = Row.Item("CuentaCompaq")
                If Not IsDBNull(Row.Item("Esrecurrente")) Then .Esrecurrente = Row.Item("Esrecurrente")
                If Not IsDBNull(Row.Item("impuesto_multid")) Then .impuesto_multid = Row.Item("impuesto_multid")
                If Not IsDBNull(Row.Item("ObjetoImp")) Then .ObjetoImpuesto = Row.Item("ObjetoImp")
                ' Empaque through AgrupadorSAT are only read: neither Insert nor Update includes
                ' these columns in its field list, so changing them on the object and saving
                ' through this class does not store them.
                If Not IsDBNull(Row.Item("Empaque")) Then .PackingUnit = Row.Item("Empaque")
                If Not IsDBNull(Row.Item("Agrupacion1")) Then .Group1 = Row.Item("Agrupacion1")
                If Not IsDBNull(Row.Item("Agrupacion2")) Then .Group2 = Row.Item("Agrupacion2")
                If Not IsDBNull(Row.Item("CanEmp")) Then .PackingQuantity = Row.Item("CanEmp")
                If Not IsDBNull(Row.Item("CanUM")) Then .MeasureUnitQuantity = Row.Item("CanUM")
                If Not IsDBNull(Row.Item("CantidadMinima")) Then .MinimumQuantity = Row.Item("CantidadMinima")
                If Not IsDBNull(Row.Item("CantidadMaxima")) Then .MaximumQuantity = Row.Item("CantidadMaxima")
                If Not IsDBNull(Row.Item("PrecioDeVenta2")) Then .Price2 = Row.Item("PrecioDeVenta2")
                If Not IsDBNull(Row.Item("PrecioDeVenta3")) Then .Price3 = Row.Item("PrecioDeVenta3")
                If Not IsDBNull(Row.Item("PrecioDeVenta4")) Then .Price4 = Row.Item("PrecioDeVenta4")
                If Not IsDBNull(Row.Item("Peso")) Then .Weight = Row.Item("Peso")
                If Not IsDBNull(Row.Item("Impuestos")) Then .ApplicableTaxes = Row.Item("Impuestos")
                If Not IsDBNull(Row.Item("Impuestos_multid")) Then .ApplicableTaxesMultId = Row.Item("Impuestos_multid")
                If Not IsDBNull(Row.Item("Exis_TeorC")) Then .MonetaryStock = Row.Item("Exis_TeorC")
                If Not IsDBNull(Row.Item("Exis_TeorU")) Then .QuantityStock = Row.Item("Exis_TeorU")
                If Not IsDBNull(Row.Item("Ult_Prec")) Then .LastEntryPrice = Row.Item("Ult_Prec")
                If Not IsDBNull(Row.Item("fha_ent")) Then .LastEntryDate = Row.Item("fha_ent")
                If Not IsDBNull(Row.Item("Ult_Prsa")) Then .LastOutputPrice = Row.Item("Ult_Prsa")
                If Not IsDBNull(Row.Item("fhaSal")) Then .LastOutputDate = Row.Item("fhaSal")
                If Not IsDBNull(Row.Item("RazonSocialProveedor")) Then .RazonSocialProveedor = Row.Item("RazonSocialProveedor")
                If Not IsDBNull(Row.Item("RFCProveedor")) Then .RFCProveedor = Row.Item("RFCProveedor")
                If Not IsDBNull(Row.Item("DesactivarProducto")) Then .DesactivarProducto = Row.Item("DesactivarProducto")
                If Not IsDBNull(Row.Item("AgrupadorSAT")) Then .AgrupadorSAT = Row.Item("AgrupadorSAT")
                If Not IsDBNull(Row.Item("Descuento")) Then .Descuento = Row.Item("Descuento")
                If Not IsDBNull(Row.Item("ValidaCtaContable")) Then .ValidaCtaContable = Row.Item("ValidaCtaContable")
            End With
            Result = Item
        Else
            Throw New Exception("No recibí un renglón para inicializar el objeto.")
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Adds a product through InsertinBook and returns that call's Integer result. NUM_DOC is not
    ''' in the list, so Product.Id is never sent. Keep this list aligned with Update's, column for
    ''' column and type for type. A Nothing product raises an exception before anything is sent.
    ''' </summary>
    Public Overridable Function Insert(ByVal Product As CLS_ProductInfo) As Integer
        Dim Result As Integer
        If Not Product Is Nothing Then
            'Inicializamos los FieldValues...
            Dim FieldValues As New System.Collections.Generic.List(Of CLS_FieldValues)
            With Product
                FieldValues.Add(New CLS_FieldValues("Descripcion", .Name, FieldType.Texto))
                ' Clave is tagged with its own FieldType.Clave rather than Texto; the same tag is
                ' used in Update.
                FieldValues.Add(New CLS_FieldValues("Clave", .Code, FieldType.Clave))
                FieldValues.Add(New CLS_FieldValues("IdCategoria", .CategoryId, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("DescripcionLarga", .Description, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("ValorUnitario", .Price, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("Impuesto", .Tax, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("IdMoneda", .CurrencyId, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("CveCtaContable", .AccountNumber, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("CodigoProducto", .BarCode, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("Medida", .MeasureUnit, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("factor_con", .FactorConversion, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("Cve_Ingred", .ClaveIngrediente, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("PrecioMinimo", .PrecioMinimo, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("PrecioMaximo", .PrecioMaximo, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("IEPS", .IEPS, FieldType.Numero))
                ' AfectaExistencia and Descuento are sent as Texto, while ValidaCtaContable and
                ' Esrecurrente use SiNo.
                FieldValues.Add(New CLS_FieldValues("AfectaExistencia", .AfectaExistencia, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("ClaveProdServ", .ClaveProdServ, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("ClaveUnidad", .ClaveUnidad, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("Descuento", .Descuento, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("ValidaCtaContable", .ValidaCtaContable, FieldType.SiNo))
                FieldValues.Add(New CLS_FieldValues("CostoFijo", .CostoFijo, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("CuentaCompaq", .CuentaCompaq, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("Esrecurrente", .Esrecurrente, FieldType.SiNo))
                FieldValues.Add(New CLS_FieldValues("impuesto_multid", .impuesto_multid, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("ObjetoImp", .ObjetoImpuesto, FieldType.Texto))

            End With
            ' The table name is not looked up here; InsertinBook receives only BookName and the
            ' field list.
            Result = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.InsertinBook(BookName, FieldValues, Nothing, Me.ConnectionString)
        Else
            Throw New Exception("No recibí los parámetros necesarios para ejecutar esta función.")
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Saves a product through UpdateinBook. There is no Nothing check, so a Nothing product fails
    ''' inside the With block and comes out as the wrapped exception below.
    ''' </summary>
    Public Overridable Function Update(ByVal Product As CLS_ProductInfo) As Integer
        Dim Result As Integer
        Try
            Dim FieldValues As New System.Collections.Generic.List(Of CLS_FieldValues)
            With Product
                ' NUM_DOC goes in the field list as given, while the row to update is chosen by
                ' Math.Abs(Product.Id) at the UpdateinBook call, e.g. Id -15 updates row 15.
                FieldValues.Add(New CLS_FieldValues("NUM_DOC", .Id, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("Descripcion", .Name, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("Clave", .Code, FieldType.Clave))
                FieldValues.Add(New CLS_FieldValues("IdCategoria", .CategoryId, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("DescripcionLarga", .Description, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("ValorUnitario", .Price, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("Impuesto", .Tax, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("IdMoneda", .CurrencyId, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("CveCtaContable", .AccountNumber, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("CodigoProducto", .BarCode, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("Medida", .MeasureUnit, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("factor_con", .FactorConversion, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("Cve_Ingred", .ClaveIngrediente, FieldType.Texto))

                FieldValues.Add(New CLS_FieldValues("PrecioMinimo", .PrecioMinimo, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("PrecioMaximo", .PrecioMaximo, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("IEPS", .IEPS, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("AfectaExistencia", .AfectaExistencia, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("ClaveProdServ", .ClaveProdServ, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("ClaveUnidad", .ClaveUnidad, FieldType.Texto))

                FieldValues.Add(New CLS_FieldValues("Descuento", .Descuento, FieldType.Texto))
                FieldValues.Add(New CLS_FieldValues("ValidaCtaContable", .ValidaCtaContable, FieldType.SiNo))
                FieldValues.Add(New CLS_FieldValues("CostoFijo", .CostoFijo, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("CuentaCompaq", .CuentaCompaq, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("Esrecurrente", .Esrecurrente, FieldType.SiNo))
                FieldValues.Add(New CLS_FieldValues("impuesto_multid", .impuesto_multid, FieldType.Numero))
                FieldValues.Add(New CLS_FieldValues("ObjetoImp", .ObjetoImpuesto, FieldType.Texto))
            End With
            ' The same field list as Insert plus NUM_DOC. A column added to one list and not the
            ' other reads back differently depending on which path saved it.
            Result = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.UpdateinBook(BookName, FieldValues, Nothing, Math.Abs(Product.Id), Me.ConnectionString)
        Catch ex As Exception
            ' The exception is written to the console and rethrown with the
            ' "CLS_ProductDAO.Update: " prefix. The new exception carries only the message text,
            ' not the original exception's type or stack.
            Dim msg As String = String.Format("CLS_ProductDAO.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Query by example: each listed property whose value differs from a freshly constructed
    ''' CLS_ProductInfo adds one equality term, and the terms are joined with "and". For example,
    ''' CategoryId 3 and Code "A1" give "select * from T where IdCategoria = 3 and Clave = 'A1' and
    ''' num_doc &gt; 0 ORDER BY Descripcion". A property set to its default value cannot be used as
    ''' a filter. Returns Nothing when Product is Nothing or no rows match; it never returns an
    ''' empty list.
    ''' </summary>
    Public Function FindBy(ByVal Product As CLS_ProductInfo) As List(Of CLS_ProductInfo)
        Dim Result As List(Of CLS_ProductInfo) = Nothing
        If Not Product Is Nothing Then
            ' The table name comes from Functions.GetHeaderTableName here, not CLS_MAESTRA as in
            ' GetEntityObject; both are given BookName and this instance's connection.
            Dim MaesterTablename = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetHeaderTableName(BookName, Me.ConnectionString)
            If Not String.IsNullOrEmpty(MaesterTablename) Then
                Dim BlankProduct As New CLS_ProductInfo
                Dim MyWhere As New System.Text.StringBuilder
                With Product
                    'Id Es NUM_DOC
                    If (.Id <> BlankProduct.Id) Then
                        ' Each block adds " and " only when earlier terms exist, so the terms can
                        ' be reordered or removed without breaking the syntax.
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("num_doc = {0}", .Id)
                    End If
                    'CategoryId es IdCategoria
                    If (.CategoryId <> BlankProduct.CategoryId) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "IdCategoria", .CategoryId)
                    End If
                    'Code es Clave
                    If (String.Compare(.Code, BlankProduct.Code, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "Clave", LORVAVEX.PROCNASA.Funciones.sqlEscape(.Code))
                    End If
                    'Moneda es IdMoneda
                    If (.CurrencyId <> BlankProduct.CurrencyId) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        ' The currency id is written inside quotes, unlike IdCategoria and the
                        ' other numeric filters.
                        MyWhere.AppendFormat("{0} = '{1}'", "IdMoneda", .CurrencyId)
                    End If
                    'Description es DescripcionLarga
                    If (String.Compare(.Description, BlankProduct.Description, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "DescripcionLarga", LORVAVEX.PROCNASA.Funciones.sqlEscape(.Description))
                    End If
                    'Name es Descripcion
                    If (String.Compare(.Name, BlankProduct.Name, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "Descripcion", LORVAVEX.PROCNASA.Funciones.sqlEscape(.Name))
                    End If
                    'Price = ValorUnitario
                    If (.Price <> BlankProduct.Price) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        ' Numeric values are written by AppendFormat with no quotes and no
                        ' escaping, using the value's default string form.
                        MyWhere.AppendFormat("{0} = {1}", "ValorUnitario", .Price)
                    End If
                    'Impuesto 
                    If (.Tax <> BlankProduct.Tax) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "Impuesto", .Tax)
                    End If
                    'AccountNumber = CveCtaContable
                    If (String.Compare(.AccountNumber, BlankProduct.AccountNumber, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "CveCtaContable", LORVAVEX.PROCNASA.Funciones.sqlEscape(.AccountNumber))
                    End If
                    'BarCode = CodigoProducto
                    If (String.Compare(.BarCode, BlankProduct.BarCode, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "CodigoProducto", LORVAVEX.PROCNASA.Funciones.sqlEscape(.BarCode))
                    End If
                    'MeasureUnit = Medida
                    If (String.Compare(.MeasureUnit, BlankProduct.MeasureUnit, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "Medida", LORVAVEX.PROCNASA.Funciones.sqlEscape(.MeasureUnit))
                    End If
                    'FactorConversion = factor_con
                    If (String.Compare(.FactorConversion, BlankProduct.FactorConversion, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "factor_con", LORVAVEX.PROCNASA.Funciones.sqlEscape(.FactorConversion))
                    End If
                    'ClaveIngrediente = Cve_Ingred
                    If (String.Compare(.ClaveIngrediente, BlankProduct.ClaveIngrediente, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "Cve_Ingred", LORVAVEX.PROCNASA.Funciones.sqlEscape(.ClaveIngrediente))
                    End If
                    'RFCProveedor = RFCProveedor
                    If (String.Compare(.RFCProveedor, BlankProduct.RFCProveedor, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "RFCProveedor", LORVAVEX.PROCNASA.Funciones.sqlEscape(.RFCProveedor))
                    End If
                    'RazonSocialProveedor = RazonSocialProveedor
                    If (String.Compare(.RazonSocialProveedor, BlankProduct.RazonSocialProveedor, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "RazonSocialProveedor", LORVAVEX.PROCNASA.Funciones.sqlEscape(.RazonSocialProveedor))
                    End If
                    'PrecioMinimo = PrecioMinimo
                    If (.PrecioMinimo <> BlankProduct.PrecioMinimo) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "PrecioMinimo", .PrecioMinimo)
                    End If
                    'PrecioMaximo = PrecioMaximo
                    If (.PrecioMaximo <> BlankProduct.PrecioMaximo) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "PrecioMaximo", .PrecioMaximo)
                    End If
                    'IEPS = IEPS
                    If (.IEPS <> BlankProduct.IEPS) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "IEPS", .IEPS)
                    End If
                    'AfectaExistencia = AfectaExistencia
                    If (.AfectaExistencia <> BlankProduct.AfectaExistencia) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        ' AfectaExistencia is written unquoted here, although Insert and Update
                        ' send it as Texto.
                        MyWhere.AppendFormat("{0} = {1}", "AfectaExistencia", .AfectaExistencia)
                    End If
                    'ObjetoImpuesto = ObjetoImp
                    If (.ObjetoImpuesto <> BlankProduct.ObjetoImpuesto) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "ObjetoImp", LORVAVEX.PROCNASA.Funciones.sqlEscape(.ObjetoImpuesto))
                    End If
                End With
                'solo los que que NO estan borrados
                If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                ' Always appended, so the WHERE clause is never empty. A blank Product returns
                ' every active row.
                MyWhere.Append("num_doc > 0")
                Dim eSql As String = String.Format("select * from {0} where {1} ORDER BY {2}", MaesterTablename, MyWhere, "Descripcion")
                Dim DATA = SqlHelper.ExecuteDatatable(eSql, Me.ConnectionString)
                If (Not DATA Is Nothing) AndAlso (DATA.Rows.Count > 0) Then
                    ' The list is created only when rows came back, so callers must check for
                    ' Nothing.
                    Result = New List(Of CLS_ProductInfo)
                    For Each ROW As DataRow In DATA.Rows
                        Result.Add(GetEntityObject(ROW))
                    Next
                End If
            Else
                Throw New Exception("Product.FindBy: No encontré la tabla de encabezado")
            End If
        End If
        Return Result
    End Function
    ''' <summary>
    ''' The same query by example, run inside a caller's transaction. Both the table name lookup and
    ''' the select go through Transaction, and ConnectionString is not used. A filter added to one
    ''' FindBy overload must be added to the other too, or the two return different rows.
    ''' </summary>
    Public Function FindBy(ByVal Product As CLS_ProductInfo, ByVal Transaction As CLS_SqlCommandWithTransaction) As List(Of CLS_ProductInfo)
        Dim Result As List(Of CLS_ProductInfo) = Nothing
        If Not Product Is Nothing Then
            Dim CLS_MAESTRAObj As New CLS_MAESTRA
            Dim MaesterTablename = CLS_MAESTRAObj.GetHeaderTableName(BookName, Transaction)
            If Not String.IsNullOrEmpty(MaesterTablename) Then
                Dim BlankProduct As New CLS_ProductInfo
                Dim MyWhere As New System.Text.StringBuilder
                With Product
                    'Id Es NUM_DOC
                    If (.Id <> BlankProduct.Id) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("num_doc = {0}", .Id)
                    End If
                    'CategoryId es IdCategoria
                    If (.CategoryId <> BlankProduct.CategoryId) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "IdCategoria", .CategoryId)
                    End If
                    'Code es Clave
                    If (String.Compare(.Code, BlankProduct.Code, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "Clave", LORVAVEX.PROCNASA.Funciones.sqlEscape(.Code))
                    End If
                    'Moneda es IdMoneda
                    If (.CurrencyId <> BlankProduct.CurrencyId) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "IdMoneda", .CurrencyId)
                    End If
                    'Description es DescripcionLarga
                    If (String.Compare(.Description, BlankProduct.Description, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "DescripcionLarga", LORVAVEX.PROCNASA.Funciones.sqlEscape(.Description))
                    End If
                    'Name es Descripcion
                    If (String.Compare(.Name, BlankProduct.Name, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "Descripcion", LORVAVEX.PROCNASA.Funciones.sqlEscape(.Name))
                    End If
                    'Price = ValorUnitario
                    If (.Price <> BlankProduct.Price) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "ValorUnitario", .Price)
                    End If
                    'Impuesto 
                    If (.Tax <> BlankProduct.Tax) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "Impuesto", .Tax)
                    End If
                    'AccountNumber = CveCtaContable
                    If (String.Compare(.AccountNumber, BlankProduct.AccountNumber, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "CveCtaContable", LORVAVEX.PROCNASA.Funciones.sqlEscape(.AccountNumber))
                    End If
                    'BarCode = CodigoProducto
                    If (String.Compare(.BarCode, BlankProduct.BarCode, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "CodigoProducto", LORVAVEX.PROCNASA.Funciones.sqlEscape(.BarCode))
                    End If
                    'MeasureUnit = Medida
                    If (String.Compare(.MeasureUnit, BlankProduct.MeasureUnit, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "Medida", LORVAVEX.PROCNASA.Funciones.sqlEscape(.MeasureUnit))
                    End If
                    'FactorConversion = factor_con
                    If (String.Compare(.FactorConversion, BlankProduct.FactorConversion, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "factor_con", LORVAVEX.PROCNASA.Funciones.sqlEscape(.FactorConversion))
                    End If
                    'ClaveIngrediente = Cve_Ingred
                    If (String.Compare(.ClaveIngrediente, BlankProduct.ClaveIngrediente, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "Cve_Ingred", LORVAVEX.PROCNASA.Funciones.sqlEscape(.ClaveIngrediente))
                    End If
                    'RFCProveedor = RFCProveedor
                    If (String.Compare(.RFCProveedor, BlankProduct.RFCProveedor, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "RFCProveedor", LORVAVEX.PROCNASA.Funciones.sqlEscape(.RFCProveedor))
                    End If
                    'RazonSocialProveedor = RazonSocialProveedor
                    If (String.Compare(.RazonSocialProveedor, BlankProduct.RazonSocialProveedor, True) <> 0) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "RazonSocialProveedor", LORVAVEX.PROCNASA.Funciones.sqlEscape(.RazonSocialProveedor))
                    End If
                    'PrecioMinimo = PrecioMinimo
                    If (.PrecioMinimo <> BlankProduct.PrecioMinimo) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "PrecioMinimo", .PrecioMinimo)
                    End If
                    'PrecioMaximo = PrecioMaximo
                    If (.PrecioMaximo <> BlankProduct.PrecioMaximo) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "PrecioMaximo", .PrecioMaximo)
                    End If
                    'IEPS = IEPS
                    If (.IEPS <> BlankProduct.IEPS) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "IEPS", .IEPS)
                    End If
                    'AfectaExistencia = AfectaExistencia
                    If (.AfectaExistencia <> BlankProduct.AfectaExistencia) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = {1}", "AfectaExistencia", .AfectaExistencia)
                    End If
                    'ObjetoImpuesto = ObjetoImp
                    If (.ObjetoImpuesto <> BlankProduct.ObjetoImpuesto) Then
                        If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                        MyWhere.AppendFormat("{0} = '{1}'", "ObjetoImp", LORVAVEX.PROCNASA.Funciones.sqlEscape(.ObjetoImpuesto))
                    End If
                End With
                'solo los que que NO estan borrados
                If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                MyWhere.Append("num_doc > 0")
                Dim eSql As String = String.Format("select * from {0} where {1} ORDER BY {2}", MaesterTablename, MyWhere, "Descripcion")
                ' Runs on the transaction's command, so the read sees the transaction's own
                ' uncommitted changes.
                Dim DATA = Transaction.ExecuteDatable(eSql)
                If (Not DATA Is Nothing) AndAlso (DATA.Rows.Count > 0) Then
                    Result = New List(Of CLS_ProductInfo)
                    For Each ROW As DataRow In DATA.Rows
                        Result.Add(GetEntityObject(ROW))
                    Next
                End If
            Else
                Throw New Exception("Product.FindBy: No encontré la tabla de encabezado")
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Report of active products joined to their currency and category header tables. Inner joins
    ''' drop any product whose IdMoneda or IdCategoria has no matching num_doc in those tables.
    ''' Returns Nothing when no rows come back. Only the product table name is checked for emptiness
    ''' before the query is built.
    ''' </summary>
    Public Function GetReport() As DataTable
        Dim Result As DataTable = Nothing
        Dim MaesterTablename = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetHeaderTableName(BookName, Me.ConnectionString)
        Dim eCurrencyTableName = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetHeaderTableName("eCurrency", Me.ConnectionString)
        Dim CategoryTableName = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetHeaderTableName("eProductCategory", Me.ConnectionString)
        If Not String.IsNullOrEmpty(MaesterTablename) Then
            ' The first format fills C.Name01 as Category, A.Descripcion as Name and A.Clave as
            ' Code. The second joins the currency and category table names by concatenation and
            ' fills {0} with the product table and {1} with the Descripcion sort column.
            Dim DATA = SqlHelper.ExecuteDatatable(String.Format("select A.num_doc as Id, A.{1} as Name, A.{2} as Code, C.{0} as Category, A.ValorUnitario as Price, A.Impuesto as Tax, B.Currency05 as Currency, A.DescripcionLarga as Description ", "Name01", "Descripcion", "Clave") &
                                        String.Format("From {0} as A Inner Join " & eCurrencyTableName & " as B on B.num_doc = A.IdMoneda INNER JOIN " & CategoryTableName & " as C on  C.Num_doc = A.IdCategoria where A.num_doc > 0 ORDER BY A.{1}", MaesterTablename, "Descripcion", "Clave"), Me.ConnectionString)
            If Not DATA Is Nothing AndAlso DATA.Rows.Count > 0 Then
                Result = DATA
            End If
        Else
            Throw New Exception("Product.FindBy: No encontré la tabla de encabezado")
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Light lookup of Id, Code, Name and CategoryId for all active products, with no ORDER BY, so
    ''' row order is left to the database. Unlike GetReport, the table is returned as
    ''' ExecuteDatatable gives it, even when it has no rows.
    ''' </summary>
    Public Function GetSimpleHelpTable() As DataTable
        Dim Result As DataTable = Nothing
        Dim MaesterTablename = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetHeaderTableName(BookName, Me.ConnectionString)
        If Not String.IsNullOrEmpty(MaesterTablename) Then
            Result = SqlHelper.ExecuteDatatable(String.Format("select num_doc as Id, {0} as Code, {1} as Name, {2} as CategoryId from {3} where num_doc > 0;", "Clave", "Descripcion", "IdCategoria", MaesterTablename), Me.ConnectionString)
        Else
            Throw New Exception(String.Format("No encontré la tabla de encabezado del book {0}", BookName))
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Returns which of the given codes exist among active products. Each result carries only Code,
    ''' and the list is never Nothing: it is empty when CodeList is Nothing or nothing matches. For
    ''' example, ["A","B"] gives "select Clave from T where Clave in ('A','B') and num_doc &gt; 0".
    ''' A code matching several rows appears that many times.
    ''' </summary>
    Public Function FindByCodes(ByVal CodeList As List(Of String)) As List(Of CLS_ProductInfo)
        Dim Result As New List(Of CLS_ProductInfo)
        If Not CodeList Is Nothing Then
            Dim MaesterTablename = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetHeaderTableName(BookName, Me.ConnectionString)
            If Not String.IsNullOrEmpty(MaesterTablename) Then
                Dim MyWhere As New System.Text.StringBuilder
                Dim MyIn As String = String.Empty
                For Each Code As String In CodeList
                    'por si trae una ' ó una ` o una ´
                    Code = String.Format("'{0}'", LORVAVEX.PROCNASA.Funciones.sqlEscape(Code))
                    If String.IsNullOrEmpty(MyIn) Then
                        MyIn += Code
                    Else
                        MyIn += "," + Code
                    End If
                Next
                ' With an empty CodeList there is no IN term, so the condition is only num_doc > 0
                ' and the code of every active product is returned.
                If Not String.IsNullOrEmpty(MyIn) Then
                    MyWhere.AppendFormat("{0} in ({1})", "Clave", MyIn)
                End If
                'solo los que que NO estan borrados
                If (MyWhere.ToString.Trim <> "") Then MyWhere.Append(" and ")
                MyWhere.Append("num_doc > 0")
                Dim DATA = SqlHelper.ExecuteDatatable(String.Format("select {2} from {0} where {1} ", MaesterTablename, MyWhere, "Clave"), Me.ConnectionString)
                If (Not DATA Is Nothing) AndAlso (DATA.Rows.Count > 0) Then
                    For Each Row As DataRow In DATA.Rows
                        ' Clave is assigned directly, without Trim or a DBNull check, unlike
                        ' GetEntityObject(DataRow).
                        Result.Add(New CLS_ProductInfo With {.Code = Row.Item("Clave")})
                    Next
                End If
            Else
                Throw New Exception("Product.FindByCodes: No encontré la tabla de encabezado")
            End If
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Creates an index on the product header table over NUM_DOC and Clave. The ConnectionString
    ''' parameter hides the property, so both the table lookup and the statement use the given
    ''' database. Returns True only when the table name is found and the statement runs. When the
    ''' name is empty, nothing runs and the Boolean default False is returned.
    ''' </summary>
    Public Function CreateIndexProductosNUM_DOCAndClave(ByVal ConnectionString As String) As Boolean
        Try
            Dim CLS_MAESTRA As New CLS_MAESTRA
            CLS_MAESTRA.ConnectionString = ConnectionString
            ' The table name is looked up on the database of the ConnectionString parameter, the
            ' same one the statement below runs on.
            Dim MaesterTablename = CLS_MAESTRA.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(MaesterTablename) Then
                Dim MySQl As New System.Text.StringBuilder

                ' Existence is checked in sysindexes by index name alone, so any index with this
                ' name, on any table, makes the statement skip the create.
                MySQl.AppendLine(String.Format("IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'idx_{0}_NUM_DOCAndClave')", MaesterTablename))
                ' Index name and table both embed the looked-up table name, e.g. table T yields
                ' index idx_T_NUM_DOCAndClave on [dbo].[T].
                MySQl.AppendLine(String.Format("create index [idx_{0}_NUM_DOCAndClave] ON [dbo].[{0}] ([{1}] ASC,[{2}] ASC)", MaesterTablename, "NUM_DOC", "Clave"))

                SqlHelper.ExecuteNonQuery(MySQl.ToString, ConnectionString, 900)

                ' Assigning to the function name sets the return value without leaving the
                ' function.
                CreateIndexProductosNUM_DOCAndClave = True
            End If
        Catch ex As Exception
            ' Any failure, including a failure of the index statement itself, is reported with the
            ' same "table not found" message, and the original exception is not attached.
            Throw New Exception(String.Format("No fue posible encontrar la tabla del book [{0}].", BookName))
        End Try
    End Function
End Class
