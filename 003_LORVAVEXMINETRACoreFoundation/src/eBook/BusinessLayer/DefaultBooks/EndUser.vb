Namespace eBook.BusinessLayer.DefaultBooks
    ''' <summary>
    ''' Book de contactos (eEndUser): cada contacto pertenece a un cliente por ClientId.
    ''' </summary>
    Public Class EndUser
        ''' <summary>
        ''' Genera la coleccion de campos para el book de contactos.
        ''' </summary>
        Public Shared Function EndUserFieldCollection() As CLS_Template_Field_Collection
            Dim collection As New CLS_Template_Field_Collection
            collection.Add(New CLS_Template_Fields With {.FieldName = "ClientId", .Description = "Cliente", .FieldType = "NUMERO", .Length = 50, .SectionType = "E", .Hide = True, .TabIndex = 1, .Width = 150})
            collection.Add(New CLS_Template_Fields With {.FieldName = "Nombre", .Description = "Nombre", .FieldType = "TEXTO", .Length = 200, .SectionType = "E", .isMandatory = True, .TabIndex = 2, .Width = 300})
            collection.Add(New CLS_Template_Fields With {.FieldName = "Email", .Description = "Correo", .FieldType = "TEXTO", .Length = 200, .SectionType = "E", .IsEmail = True, .TabIndex = 3, .Coord_Y = 20, .Width = 300})
            collection.Add(New CLS_Template_Fields With {.FieldName = "Telefono", .Description = "Teléfono", .FieldType = "TEXTO", .Length = 100, .SectionType = "E", .TabIndex = 4, .Coord_Y = 40, .Width = 150})
            Return collection
        End Function
    End Class

    ''' <summary>
    ''' Book de ejecutivos de ventas (eSalesExecutive).
    ''' </summary>
    Public Class CLS_EjecutivoVentasBAL
        ''' <summary>
        ''' Devuelve el Id de la ayuda de ejecutivos por cveEjecutivo, si no existe la crea.
        ''' </summary>
        Public Shared Function GetOrCreateHelpCveEjecutivo() As Integer
            Return CLS_HELP.GetOrCreate("eSalesExecutive", "AYUDA-EjecutivosVentas", "cveEjecutivo", "Clave", "Nombre", "Ejecutivo")
        End Function
    End Class
End Namespace
