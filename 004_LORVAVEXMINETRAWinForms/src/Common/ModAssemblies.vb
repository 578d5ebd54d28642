Namespace Common
    Public Module ModAssemblies
        ''' <summary>
        ''' Ensamblados externos ya cargados por los procesos, uno por archivo.
        ''' </summary>
        Public ExternalAssemblies As New List(Of LORVAVEX.PROCNASA.BusinessLayer.CLS_AssemblyManager)
    End Module
End Namespace
