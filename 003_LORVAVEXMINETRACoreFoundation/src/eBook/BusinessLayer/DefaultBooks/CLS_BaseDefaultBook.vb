Namespace eBook.BusinessLayer.DefaultBooks
    ''' <summary>
    ''' Base de los books predeterminados: el nombre del book y el enlace de sus campos con las ayudas.
    ''' </summary>
    Public MustInherit Class CLS_BaseDefaultBook
        Public MustOverride ReadOnly Property Book_Name As String
        Public MustOverride Sub VerifyHelpinFields()
    End Class
End Namespace
