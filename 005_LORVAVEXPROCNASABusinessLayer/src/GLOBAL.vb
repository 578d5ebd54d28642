Namespace Global.LORVAVEX.PROCNASA

    ''' <summary>
    ''' Configuración y usuario del programa que aloja las librerías; el programa anfitrión los asigna al iniciar.
    ''' </summary>
    Public Class [GLOBAL]
        Public Shared CONFIG As CLS_ConfigInfo
        Public Shared gUsuario As Classes.CLS_USUARIO
    End Class

    ''' <summary>
    ''' Cadenas de conexión y direcciones de los servicios externos.
    ''' </summary>
    Public Class CLS_ConfigInfo
        Public Property SystemConnectionString As String
        Public Property EstuderConnectionString As String
        Public Property SendGridApiUrl As String
        Public Property CFDIServiceUrl As String
        Public Property LicenseServiceUrl As String
    End Class

    Public Module Funciones
        ''' <summary>
        ''' Deja un valor listo para ir dentro de '…' en una sentencia SQL.
        ''' </summary>
        Public Function sqlEscape(Value As String) As String
            If Value Is Nothing Then Return String.Empty
            Return Value.Replace("'", "''")
        End Function
    End Module

End Namespace
