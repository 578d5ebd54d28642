Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Plantilla de un book (dbPLANTILLAS) con sus campos guardados.
    ''' </summary>
    Public Class CLS_Template
        Public Property Id As Integer
        Public Property Description As String
        Public Property Version As String
        Public Property Fields As CLS_Template_Field_Collection

        ''' <summary>
        ''' Leaves Fields as Nothing. The other two constructors go through Load and so always set
        ''' at least an empty collection.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Carga la plantilla por su descripción; sin plantilla queda Id = 0 y ningún campo.
        ''' </summary>
        Public Sub New(ByVal Description As String)
            Load("Description", Description)
        End Sub

        Public Sub New(ByVal TemplateId As Integer)
            Load("Id", TemplateId)
        End Sub

        ''' <summary>
        ''' Fields is reset before the query so that, when no row matches, the template keeps Id 0
        ''' and an empty field list. Column is written into the SQL text while Value goes as a
        ''' parameter, so callers pass only Description or Id.
        ''' </summary>
        Private Sub Load(ByVal Column As String, ByVal Value As Object)
            Try
                Fields = New CLS_Template_Field_Collection
                Dim DATA = SqlHelper.ExecuteDatatable("select * from dbPLANTILLAS where " & Column & " = @Value", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@Value", Value))
                If DATA.Rows.Count = 0 Then Exit Sub
                Id = DATA.Rows(0)("Id")
                Me.Description = DATA.Rows(0)("Description").ToString
                Version = DATA.Rows(0)("Version").ToString
                ' The example sets only TemplateId, so every stored field of this template comes
                ' back.
                Fields = CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.TemplateId = Id})
            Catch ex As Exception
                Throw New Exception("CLS_Template.New: " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
