Namespace Global.LORVAVEX.PROCNASA.BackgroundTask

    ''' <summary>
    ''' Puente entre una tarea y la pantalla que la lanzó: FireEvent levanta el evento EventFired que atiende el dueño.
    ''' </summary>
    Public Class CLS_BackgroundCallBack
        Public Event EventFired(Info As CLS_BackgroundResponseInfo)

        Public Sub FireEvent(Info As CLS_BackgroundResponseInfo)
            RaiseEvent EventFired(Info)
        End Sub
    End Class

    ''' <summary>
    ''' Aviso de la tarea: el paso (SHOWLOADING, HIDELOADING, OPENEXCEL) y su valor.
    ''' </summary>
    Public Class CLS_BackgroundResponseInfo
        Public Property StepCustom As String
        Public Property StrValue As String
    End Class

End Namespace
