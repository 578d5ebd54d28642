Namespace eBOOK.EntityObjects.InternalBooks
    ''' <summary>
    ''' Botón o proceso de una sección de programa (dbBOTONES): programa externo, elemento de Minetra o ensamblado externo.
    ''' </summary>
    Public Class CLS_ButtonInfo
        Public Enum eType
            Process = 1
            Minetra = 2
            ExternalProcess = 3
        End Enum

        Public Property ProcessType As eType
        Public Property ExeFullPath As String
        Public Property ExeParameters As String
        Public Property MinetraOptionType As Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement
        Public Property OptionTypeId As Integer
        Public Property MinetraParameters As String
        Public Property ProgramName As String
        Public Property ProgramSectionName As String
        Public Property IdConfiguracion As Integer
    End Class
End Namespace
