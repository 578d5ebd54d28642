Namespace eBOOK.DataLayer.DefaultBooks
    ''' <summary>
    ''' Book de países (eCountry).
    ''' </summary>
    Public Class Country
        ''' <summary>
        ''' Devuelve el Id de la ayuda de países, si no existe la crea.
        ''' </summary>
        Public Shared Function GetOrCreateHelp() As Integer
            Return eBook.BusinessLayer.CLS_HELP.GetOrCreate("eCountry", "AYUDA-Paises", "Nombre", "País")
        End Function
    End Class

    ''' <summary>
    ''' Book de estados (eState); cada estado lleva el Id de su país.
    ''' </summary>
    Public Class State
        Public Const CountryIdField As String = "IdPais"

        ''' <summary>
        ''' Devuelve el Id de la ayuda de estados, si no existe la crea.
        ''' </summary>
        Public Shared Function GetOrCreateHelp() As Integer
            Return eBook.BusinessLayer.CLS_HELP.GetOrCreate("eState", "AYUDA-Estados", "Nombre", "Estado")
        End Function
    End Class
End Namespace
