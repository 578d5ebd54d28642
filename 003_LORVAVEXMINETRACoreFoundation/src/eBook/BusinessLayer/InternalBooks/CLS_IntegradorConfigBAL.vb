Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Namespace eBook.EntityObjects.InternalBooks
    ''' <summary>
    ''' Integrador (dbINTEGRADORES): vista de un book con su agenda, subconjuntos y pestañas.
    ''' </summary>
    Public Class CLS_IntegradorConfigInfo
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property Clave As String
        Public Property Nombre As String
        Public Property Descripcion As String
        Public Property ScheduleId As Integer
        Public Property UsarAgenda As Boolean
    End Class

    ''' <summary>
    ''' Subconjunto que un integrador puede mostrar (dbINTEGRADOR_SUBCONJUNTOS).
    ''' </summary>
    Public Class CLS_SubConjuntosIntegradorInfo
        Public Property Id As Integer
        Public Property IntegradorId As Integer
        Public Property SubconjuntoId As Integer
        Public Property SubconjuntoName As String
    End Class

    ''' <summary>
    ''' Pestaña de un integrador (dbINTEGRADOR_PESTANAS): renglones de otro book ligados por RelationFieldName.
    ''' </summary>
    Public Class CLS_IntegradorPestanasInfo
        ''' <summary>
        ''' The members number 0 and 1 in declaration order, so a new CLS_IntegradorPestanasInfo
        ''' starts with RelationType one_to_many. Reordering them changes which member a given
        ''' number means.
        ''' </summary>
        Public Enum eRelationType
            one_to_many
            HeaderVsDetailFilter
        End Enum
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property IdConfiguracion As Integer
        Public Property OrderIndex As Integer
        Public Property PageName As String
        Public Property PageDescription As String
        ''' <summary>
        ''' The field that links the other book's rows to the integrador's. RelationType says how
        ''' the link is applied.
        ''' </summary>
        Public Property RelationFieldName As String
        Public Property RelationType As eRelationType
    End Class
End Namespace

Namespace eBook.BusinessLayer.InternalBooks
    ''' <summary>
    ''' Reads and writes dbINTEGRADORES through SQLFunctions, with CLS_IntegradorConfigInfo serving
    ''' as both the row and the search example.
    ''' </summary>
    Public Class CLS_IntegradorConfigBAL
        ''' <summary>
        ''' Integrador con esa clave, o Nothing.
        ''' </summary>
        Public Function GetEntityObject(ByVal Clave As String) As CLS_IntegradorConfigInfo
            ' The example carries only Clave. FirstOrDefault yields Nothing when nothing matches,
            ' and the first row SQLFunctions returns when several rows share the Clave.
            Return SQLFunctions.FindBy("dbINTEGRADORES", New CLS_IntegradorConfigInfo With {.Clave = Clave}).FirstOrDefault
        End Function

        Public Function Save(ByVal Integrador As CLS_IntegradorConfigInfo) As Integer
            ' Returns SQLFunctions.Save's result, the row's Id, just as the help classes use it.
            Return SQLFunctions.Save("dbINTEGRADORES", Integrador)
        End Function
    End Class

    ''' <summary>
    ''' Same pattern on dbINTEGRADOR_SUBCONJUNTOS; Save returns what SQLFunctions.Save gives back.
    ''' </summary>
    Public Class CLS_SubConjuntosIntegradorBAL
        Public Function Save(ByVal SubConjunto As CLS_SubConjuntosIntegradorInfo) As Integer
            Return SQLFunctions.Save("dbINTEGRADOR_SUBCONJUNTOS", SubConjunto)
        End Function
    End Class

    Public Class CLS_IntegradorPestanasBAL
        ''' <summary>
        ''' Every tab that matches the example, in the order SQLFunctions.FindBy returns them; no
        ''' sorting by OrderIndex is done here.
        ''' </summary>
        Public Function FindBy(ByVal Pestana As CLS_IntegradorPestanasInfo) As List(Of CLS_IntegradorPestanasInfo)
            Return SQLFunctions.FindBy("dbINTEGRADOR_PESTANAS", Pestana)
        End Function

        Public Function Save(ByVal Pestana As CLS_IntegradorPestanasInfo) As Integer
            Return SQLFunctions.Save("dbINTEGRADOR_PESTANAS", Pestana)
        End Function
    End Class
End Namespace
