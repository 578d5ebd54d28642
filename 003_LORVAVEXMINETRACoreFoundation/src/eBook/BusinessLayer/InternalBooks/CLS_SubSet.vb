Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Namespace eBook.EntityObjects.InternalBooks
    ''' <summary>
    ''' Subconjunto (dbSUBCONJUNTOS): renglones de un origen (un book) con los botones que permite.
    ''' </summary>
    Public Class CLS_SubsetInfo
        Public Enum eSubSetSourceType
            Book
        End Enum
        Public Property Id As Integer
        Public Property Code As String
        Public Property Title As String
        Public Property SourceId As Integer
        Public Property SourceType As eSubSetSourceType
        Public Property AllowEdit As Boolean
        Public Property AllowNew As Boolean
        Public Property DisplayEmailButton As Boolean
        Public Property DisplayExcelButton As Boolean
        Public Property DisplayPreviewButton As Boolean
    End Class

    ''' <summary>
    ''' Agenda (dbAGENDAS) sobre un book de agenda; Help1Id es la ayuda para elegir a quién se da seguimiento.
    ''' </summary>
    Public Class CLS_ScheduleConfigInfo
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property Code As String
        Public Property Name As String
        Public Property Description As String
        Public Property Help1Id As Integer
        Public Property EsAvanzada As String
    End Class
End Namespace

Namespace eBook.BusinessLayer.InternalBooks
    Public Class CLS_SubSet
        ''' <summary>
        ''' Subconjunto con ese código, o Nothing.
        ''' </summary>
        Public Function GetSubSetConfiguration(ByVal Code As String) As CLS_SubsetInfo
            Return SQLFunctions.FindBy("dbSUBCONJUNTOS", New CLS_SubsetInfo With {.Code = Code}).FirstOrDefault
        End Function

        Public Function Save(ByVal Subset As CLS_SubsetInfo) As Integer
            Return SQLFunctions.Save("dbSUBCONJUNTOS", Subset)
        End Function
    End Class

    Public Class CLS_ScheduleConfigBAL
        ''' <summary>
        ''' Agenda con ese código, o Nothing.
        ''' </summary>
        Public Function GetScheduleConfig(ByVal Code As String) As CLS_ScheduleConfigInfo
            Return SQLFunctions.FindBy("dbAGENDAS", New CLS_ScheduleConfigInfo With {.Code = Code}).FirstOrDefault
        End Function

        Public Function Save(ByVal Schedule As CLS_ScheduleConfigInfo) As Integer
            Return SQLFunctions.Save("dbAGENDAS", Schedule)
        End Function
    End Class
End Namespace
