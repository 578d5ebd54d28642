Namespace eBOOK.EntityObjects
    ''' <summary>
    ''' Configuración de un book del registro.
    ''' </summary>
    Public Class CLS_BookInfo
        ''' <summary>
        ''' Both names have the value 1, so Activo and active compare equal and either spelling
        ''' parses to the same status; ToString on a status of 1 may return either name.
        ''' </summary>
        Public Enum eStatus
            Activo = 1
            active = 1
        End Enum
        Public Property Id As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property HeaderTableName As String
        Public Property TemplateId As Integer
        Public Property ActualFolio As Integer
        Public Property InitialFolio As Integer
        Public Property LastUser As String
        Public Property Status As eStatus
        Public Property MandatoryProcess As String
        Public Property MandatoryParameters As String
    End Class
End Namespace
