Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks

    ''' <summary>
    ''' Un producto del book eProduct; los valores de un objeto nuevo son los que FindBy toma como "sin filtro".
    ''' </summary>
    Public Class CLS_ProductInfo
        ''' <summary>
        ''' Holds the book's NUM_DOC. The tests show that Insert returns it, and that an Update
        ''' carrying the negated Id hides the product from a lookup by Code while a lookup by that
        ''' negative Id still finds it.
        ''' </summary>
        Public Property Id As Integer
        Public Property CategoryId As Integer
        Public Property Code As String
        Public Property Description As String
        Public Property Tax As Decimal
        Public Property Name As String
        ''' <summary>
        ''' As a FindBy criterion, 0 equals a new object's value and is ignored. A product priced 0
        ''' can't be searched by price; 12.5 can, as in the tests.
        ''' </summary>
        Public Property Price As Decimal
        Public Property CurrencyId As Integer
        Public Property BarCode As String
        Public Property MeasureUnit As String
        Public Property AccountNumber As String
        ''' <summary>
        ''' Typed String, unlike the other quantity-like members, so an empty string is a filter
        ''' value distinct from Nothing.
        ''' </summary>
        Public Property FactorConversion As String
        Public Property ClaveIngrediente As String
        Public Property PrecioMinimo As Decimal
        Public Property PrecioMaximo As Decimal
        Public Property IEPS As Decimal
        Public Property AfectaExistencia As Integer
        Public Property ClaveProdServ As String
        Public Property ClaveUnidad As String
        Public Property CostoFijo As Decimal
        Public Property CuentaCompaq As Integer
        ''' <summary>
        ''' Defaults to False. Under the FindBy rule only True can act as a criterion, and False
        ''' means no filter.
        ''' </summary>
        Public Property Esrecurrente As Boolean
        Public Property impuesto_multid As Integer
        Public Property ObjetoImpuesto As String
        Public Property PackingUnit As String
        Public Property Group1 As String
        Public Property Group2 As String
        Public Property PackingQuantity As Decimal
        Public Property MeasureUnitQuantity As Decimal
        Public Property MinimumQuantity As Decimal
        Public Property MaximumQuantity As Decimal
        Public Property Price2 As Decimal
        Public Property Price3 As Decimal
        Public Property Price4 As Decimal
        Public Property Weight As Decimal
        Public Property ApplicableTaxes As String
        Public Property ApplicableTaxesMultId As Integer
        Public Property MonetaryStock As Decimal
        Public Property QuantityStock As Decimal
        Public Property LastEntryPrice As Decimal
        ''' <summary>
        ''' Unset dates hold Date.MinValue. That is also the new-object value, so it acts as no
        ''' filter, and it is outside the SQL Server datetime range if written to such a column.
        ''' </summary>
        Public Property LastEntryDate As Date
        Public Property LastOutputPrice As Decimal
        Public Property LastOutputDate As Date
        Public Property RazonSocialProveedor As String
        Public Property RFCProveedor As String
        Public Property DesactivarProducto As Boolean
        Public Property AgrupadorSAT As String
        Public Property Descuento As String
        Public Property ValidaCtaContable As Boolean
    End Class

End Namespace
