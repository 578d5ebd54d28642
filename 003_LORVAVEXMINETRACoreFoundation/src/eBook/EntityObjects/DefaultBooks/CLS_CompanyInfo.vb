Namespace eBook.EntityObjects.DefaultBooks
    ''' <summary>
    ''' Una empresa (cliente o proveedor): Id es NUM_DOC y cada otra propiedad es un campo del template; los valores de un objeto nuevo son los que FindBy toma como "sin filtro".
    ''' </summary>
    Public Class CLS_CompanyInfo
        ''' <summary>
        ''' Maps to NUM_DOC: GetList reads it from that column, FindByExample filters on num_doc,
        ''' and GetFieldValues skips it, so Insert and Update never write it.
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>
        ''' A String property left as Nothing or "" adds no filter in FindByExample, because both
        ''' append to "" and match the blank object; any other value becomes an equality condition
        ''' evaluated by SQL.
        ''' </summary>
        Public Property DescDepartamento As String
        Public Property Departamento As String
        Public Property DescCtaContable As String
        Public Property RFC As String
        Public Property NombreComercial As String
        Public Property RazonSocial As String
        Public Property Calle As String
        Public Property NoExterior As String
        Public Property NoInterior As String
        Public Property Referencia As String
        Public Property Colonia As String
        Public Property Localidad As String
        Public Property Municipio As String
        Public Property Estado As String
        Public Property Pais As String
        Public Property CodigoPostal As String
        Public Property ResidenciaFiscal As String
        Public Property NumRegIdTrib As String
        Public Property UsoCFDI As String
        Public Property Telefono As String
        Public Property Fax As String
        Public Property Email As String
        Public Property Web As String
        Public Property Observaciones As String
        Public Property ClaveCliente As String
        Public Property ClaveProveedor As String
        Public Property Clave As String
        ''' <summary>
        ''' Integer properties left at 0 match the blank object and add no FindByExample filter;
        ''' GetFieldValues sends every property that is neither String nor Boolean as
        ''' FieldType.Numero.
        ''' </summary>
        Public Property ParentId As Integer
        ''' <summary>
        ''' The default is 1, and the blank object that FindByExample compares against has the same
        ''' value, so IsActive filters only when it is set to something other than 1.
        ''' </summary>
        Public Property IsActive As Integer = 1
        Public Property RFCType As Integer
        Public Property CoreBusinessId As Integer
        Public Property ExecutiveId As Integer
        Public Property MarketSegmentId As Integer
        Public Property IdPais As Integer
        Public Property IdEstado As Integer
        Public Property Telefono2 As String
        Public Property StatusId As Integer
        Public Property CveCtaContable As String
        Public Property RefCliente As String
        Public Property cxpFormaPago As String
        Public Property DiasCredito As Integer
        Public Property CtaDestSAT As String
        Public Property BancoDestNalSAT As String
        Public Property BancoDestExtranjeroSAT As String
        Public Property CveCtaContableExtra As String
        Public Property CveDeptoContableExtra As String
        Public Property NumCtaPago As String
        Public Property AgrupadorSAT As String
        ''' <summary>
        ''' This is the only Boolean property, so it is the only one sent as FieldType.SiNo; because
        ''' the default is True, only False adds a FindByExample condition.
        ''' </summary>
        Public Property ValidaCtaContable As Boolean = True
        Public Property CtaMonedaExtran As String
        Public Property Grupo As String
        Public Property CveFlujoPagosClientes As String
        Public Property CveFlujoPagosProv As String
        Public Property ValInterna As String
        Public Property cveEjecutivo As String
        Public Property RegimenFiscalReceptor As String
    End Class

    ''' <summary>
    ''' Un cliente del book eClient.
    ''' </summary>
    Public Class CLS_ClientInfo
        Inherits CLS_CompanyInfo
    End Class

    ''' <summary>
    ''' Un proveedor del book eSupplier (su template tiene los campos del de clientes).
    ''' </summary>
    Public Class CLS_SupplierInfo
        Inherits CLS_CompanyInfo
    End Class
End Namespace
