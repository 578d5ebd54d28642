' Ejemplo: configura GLOBAL.CONFIG y corre un trabajo de cada parte VB contra los sustitutos de stubs/.
Imports LORVAVEX.PROCNASA

Module Program

    Sub Main()
        Dim Conexion = "Data Source=127.0.0.1,14330;Initial Catalog={0};User ID=sa;Password=minetra;"
        [GLOBAL].CONFIG = New CLS_ConfigInfo With {.SystemConnectionString = String.Format(Conexion, "Minetra"), .EstuderConnectionString = String.Format(Conexion, "Estuder")}
        [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Login = "ana", .Password = "secreta", .Nombre = "Ana"}

        ' Parte 001: un producto dado de alta y leído de nuevo por su clave.
        Dim Productos As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks.CLS_ProductDAO
        Dim Clave = "EJ-" & DateTime.Now.Ticks
        Dim Id = Productos.Insert(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks.CLS_ProductInfo With {.Code = Clave, .Name = "Tornillo", .Price = 12.5D, .CurrencyId = 1, .CategoryId = 1})
        Dim Producto = Productos.GetEntityObject(Clave)
        Console.WriteLine("Producto {0}: {1} {2} {3}", Id, Producto.Code, Producto.Name, Producto.Price)
        ' Parte 003: un cliente guardado y encontrado otra vez por su RFC.
        Dim Clientes As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks.Client
        Dim Rfc = "XAXX" & Now.ToString("yyMMddHHmmss")
        Dim IdCliente = Clientes.Save(New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_ClientInfo With {.RFC = Rfc, .NombreComercial = "Cliente de ejemplo", .RazonSocial = "Cliente de ejemplo SA de CV"})
        Console.WriteLine("Cliente {0} guardado; por RFC {1}: {2}", IdCliente, Rfc, Clientes.GetClient(Rfc).NombreComercial)

        ' Parte 004: permisos de menú de los usuarios de ejemplo en Excel y un botón de tipo Process.
        Dim CallBack As New BackgroundTask.CLS_BackgroundCallBack
        AddHandler CallBack.EventFired, Sub(Info) Console.WriteLine("{0} {1}", Info.StepCustom, Info.StrValue)
        Dim Archivo = IO.Path.Combine(IO.Path.GetTempPath(), "permisos.xlsx")
        Console.WriteLine(New LORVAVEX.MINETRA.WinForms.DORVOVIK.BusinessLayer.CLS_UserPermitions().Exportacion_Modulos_Opciones_Usuarios(CallBack, Archivo))
        Dim Boton As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo With {.ProcessType = LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.Process, .ExeFullPath = "\bin\echo", .ExeParameters = "&USR FOLIO"}
        Call New LORVAVEX.MINETRA.WinForms.eBook.CLS_Process().ExecuteProcess(Boton, New Hashtable From {{"FOLIO", 42}})

        ' Parte 005: un correo por el sustituto SMTP (queda en $MINETRA_OUT/smtp).
        BusinessLayer.CLS_Email.SendEmailMessage("127.0.0.1", 2525, "", "", "sistema@minetra.test", "MINETRA", "ana@minetra.test", "Ejemplo", "Hola desde el ejemplo")
    End Sub

End Module
