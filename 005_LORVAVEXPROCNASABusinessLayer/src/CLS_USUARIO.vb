Namespace Global.LORVAVEX.PROCNASA.Classes

    Public Class CLS_USUARIO
        Public Property Login As String
        Public Property Password As String
        Public Property Nombre As String
        Public Property Iniciales As String
        Public Property PositionCode As String
        Public Property GroupCode As String
    End Class

End Namespace
