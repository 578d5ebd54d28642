Namespace eBOOK.EntityObjects
    ''' <summary>
    ''' Ayuda (dbTAB_EST): muestra Field1/Field2 de la tabla TableName con los encabezados Header1/Header2; Description la identifica.
    ''' </summary>
    Public Class CLS_TabEstInfo
        Public Property Id As Integer
        Public Property Description As String
        Public Property Code As String
        Public Property Field1 As String
        Public Property Field2 As String
        Public Property Header1 As String
        Public Property Header2 As String
        Public Property TableName As String
        Public Property Status As Integer
    End Class
End Namespace
