' Carries one record of a receipt master table as plain fields behind get/set properties, with no
' database access or validation of its own. Two nested classes complete it: OrigenDatos lists the
' accepted origin labels and checks a value against them without regard to case, and
' DataBaseFieldName gives the column name for each property. Code that fills or saves an instance
' maps ID to Num_Doc and Año to Anio through those constants.
#Region "Referencias"
Namespace eBook.BusinessLayer.DefaultBooks
''' <summary>
''' Tabla que almacena la interacción ePoliza-Guardata 
''' </summary>
''' <remarks></remarks>
Public Class CLS_gMaestraInfo
#Region "Dominio"
    ''' <summary>
    ''' Identifier of the record, stored in the Num_Doc column.
    ''' </summary>
    Private m_ID As Integer
    Private m_Cancelado As Boolean
    ''' <summary>
    ''' Two string fields declared together; like the other fields they keep their type's default
    ''' until a property sets them.
    ''' </summary>
    Private m_Moneda, m_TipoComprobante As String
    Private m_Año As Integer
    Private m_Mes As String
    Private m_AgrupacionId As Integer
    ''' <summary>
    ''' FechaTimbrado is kept as text, so no date format is parsed or enforced here.
    ''' </summary>
    Private m_FechaTimbrado As String
    Private m_Origen As String
    Private m_uuid As String
    Private m_Serie As String
    Private m_Folio As String
    Private m_RFCEmisor As String
    Private m_RFCReceptor As String
    Private m_RazonSocialEmisor As String
    Private m_RazonSocialReceptor As String
    ''' <summary>
    ''' Amounts are Doubles, and nothing here keeps Total equal to Subtotal plus Iva; callers set
    ''' each one separately.
    ''' </summary>
    Private m_Subtotal As Double
    Private m_Iva As Double
    Private m_Total As Double
    Private m_XML As String
    Private m_IdPDF As Integer
    Private m_IdGrupoXMLs As Integer

    ''' <summary>
    ''' An instance starts with 0, False and Nothing values until its properties are assigned.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The origin values are display labels, accented characters included, not short codes.
    ''' </summary>
    Public Class OrigenDatos
        Public Const Facturak As String = "Clientes"
        Public Const ValidaNET As String = "Proveedores"
        Public Const ReciboNET As String = "Recibos de Nómina"

        ''' <summary>
        ''' Exist upper-cases both sides before comparing, so "proveedores" matches ValidaNET and
        ''' returns True while "Bancos" returns False; a Nothing argument throws on ToUpper rather
        ''' than returning False.
        ''' </summary>
        Public Shared Function Exist(ByVal Origen As String) As Boolean
            Select Case Origen.ToUpper
                Case Facturak.ToUpper, ReciboNET.ToUpper, ValidaNET.ToUpper
                    Return True
                Case Else
                    Return False
            End Select
        End Function
    End Class
#End Region
#Region "Propiedades"
    ''' <summary>
    ''' Each property only stores and returns its field; no range, null or format checks are made.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property
    Public Property Cancelado As Boolean
        Get
            Return m_Cancelado
        End Get
        Set(ByVal Value As Boolean)
            m_Cancelado = Value
        End Set
    End Property

    Public Property Moneda As String
        Get
            Return m_Moneda
        End Get
        Set(ByVal Value As String)
            m_Moneda = Value
        End Set
    End Property
    ''' <summary>
    ''' The year is stored in the Anio column, as DataBaseFieldName maps it.
    ''' </summary>
    Public Property Año As Integer
        Get
            Return m_Año
        End Get
        Set(ByVal Value As Integer)
            m_Año = Value
        End Set
    End Property
    Public Property Mes As String
        Get
            Return m_Mes
        End Get
        Set(ByVal Value As String)
            m_Mes = Value
        End Set
    End Property
    Public Property AgrupacionId As Integer
        Get
            Return m_AgrupacionId
        End Get
        Set(ByVal Value As Integer)
            m_AgrupacionId = Value
        End Set
    End Property
    Public Property TipoComprobante As String
        Get
            Return m_TipoComprobante
        End Get
        Set(ByVal Value As String)
            m_TipoComprobante = Value
        End Set
    End Property

    Public Property FechaTimbrado As String
        Get
            Return m_FechaTimbrado
        End Get
        Set(ByVal Value As String)
            m_FechaTimbrado = Value
        End Set
    End Property
    Public Property Origen As String
        Get
            Return m_Origen
        End Get
        Set(ByVal Value As String)
            m_Origen = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the UUID column, which IdGudardata in CLS_ContabilidadElectronicaSINFbal uses to
    ''' find a record's NUM_DOC.
    ''' </summary>
    Public Property uuid As String
        Get
            Return m_uuid
        End Get
        Set(ByVal Value As String)
            m_uuid = Value
        End Set
    End Property
    Public Property Serie As String
        Get
            Return m_Serie
        End Get
        Set(ByVal Value As String)
            m_Serie = Value
        End Set
    End Property
    Public Property Folio As String
        Get
            Return m_Folio
        End Get
        Set(ByVal Value As String)
            m_Folio = Value
        End Set
    End Property
    Public Property RFCEmisor As String
        Get
            Return m_RFCEmisor
        End Get
        Set(ByVal Value As String)
            m_RFCEmisor = Value
        End Set
    End Property
    Public Property RFCReceptor As String
        Get
            Return m_RFCReceptor
        End Get
        Set(ByVal Value As String)
            m_RFCReceptor = Value
        End Set
    End Property
    Public Property RazonSocialEmisor As String
        Get
            Return m_RazonSocialEmisor
        End Get
        Set(ByVal Value As String)
            m_RazonSocialEmisor = Value
        End Set
    End Property
    Public Property RazonSocialReceptor As String
        Get
            Return m_RazonSocialReceptor
        End Get
        Set(ByVal Value As String)
            m_RazonSocialReceptor = Value
        End Set
    End Property
    Public Property Subtotal As Double
        Get
            Return m_Subtotal
        End Get
        Set(ByVal Value As Double)
            m_Subtotal = Value
        End Set
    End Property
    Public Property Iva As Double
        Get
            Return m_Iva
        End Get
        Set(ByVal Value As Double)
            m_Iva = Value
        End Set
    End Property
    Public Property Total As Double
        Get
            Return m_Total
        End Get
        Set(ByVal Value As Double)
            m_Total = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in the Xml column as a single string.
    ''' </summary>
    Public Property XML As String
        Get
            Return m_XML
        End Get
        Set(ByVal Value As String)
            m_XML = Value
        End Set
    End Property
    Public Property IdPDF As Integer
        Get
            Return m_IdPDF
        End Get
        Set(ByVal Value As Integer)
            m_IdPDF = Value
        End Set
    End Property
    Public Property IdGrupoXMLs As Integer
        Get
            Return m_IdGrupoXMLs
        End Get
        Set(ByVal Value As Integer)
            m_IdGrupoXMLs = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Column names keyed by property; Id maps to Num_Doc, the column the queries in
    ''' CLS_ContabilidadElectronicaSINFbal filter with NUM_DOC &gt; 0.
    ''' </summary>
    Public Class DataBaseFieldName
        Public Const Id As String = "Num_Doc"
        Public Const IdPDF As String = "IdPDF"
        Public Const AgrupacionId As String = "AgrupacionId"
        ''' <summary>
        ''' The column name uses plain letters, Anio, where the property name Año uses ñ.
        ''' </summary>
        Public Const Año As String = "Anio"
        Public Const Mes As String = "Mes"
        Public Const Cancelado As String = "Cancelado"
        Public Const FechaTimbrado As String = "FechaTimbrado"
        Public Const Origen As String = "Origen"
        Public Const uuid As String = "UUID"
        Public Const Serie As String = "Serie"
        Public Const Folio As String = "Folio"
        Public Const RFCEmisor As String = "RFCEmisor"
        Public Const RFCReceptor As String = "RFCReceptor"
        Public Const RazonSocialEmisor As String = "RazonSocialEmisor"
        Public Const RazonSocialReceptor As String = "RazonSocialReceptor"
        Public Const Subtotal As String = "Subtotal"
        Public Const Iva As String = "Iva"
        Public Const Total As String = "Total"
        Public Const XML As String = "Xml"

        Public Const TipoComprobante As String = "TipoComprobante"
        Public Const Moneda As String = "Moneda"

    End Class
End Class
End Namespace
#End Region
