/*
 * Each test fills the example host's Book with header fields, runs one hook through Run and checks
 * the fields, enabled flags, focus or the texts of the dialogs that appeared. Run sets the
 * triggering field's parameter string, dispatches on a new STA thread and collects the text of
 * every form it closes into Shown. Alta inserts the records a hook reads into the test database,
 * keyed with Unico so rows from earlier runs don't match. xUnit builds a new instance for each
 * test, but several Run calls in one test share the same Book and Shown.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using LORVAVEX.PROCNASA;
using LORVAVEX.PROCNASA.DataAccess;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using Xunit;

/// <summary>
/// Cada hook por CommandDispatch desde el anfitrión de ejemplo, en un hilo STA que cierra cada MessageBox y guarda su texto.
/// </summary>
public class xBookTests
{
    /// <summary>
    /// Test database on a local SQL Server; Alta writes here directly and GrabaCliente's check
    /// reads from it.
    /// </summary>
    const string Cs = "Data Source=127.0.0.1,14330;Initial Catalog=T002;User ID=sa;Password=minetra;";
    /// <summary>
    /// Taken once per run, so every test uses the same suffix for its keys, folders and file names.
    /// </summary>
    static readonly string Unico = DateTime.Now.Ticks.ToString();
    readonly Book Book = new Book();
    readonly CTRL_CheckBox Sender;
    readonly List<string> Shown = new List<string>();

    /// <summary>
    /// Runs once before any test and points both the system database and the CFDI client at the
    /// local services; the CFDI stub listens on this port.
    /// </summary>
    static xBookTests()
    {
        GLOBAL.CONFIG = new CLS_ConfigInfo { SystemConnectionString = Cs, CFDIServiceUrl = "http://127.0.0.1:5091/" };
    }

    public xBookTests()
    {
        // The sender's Parent is the header, and the header's Parent is the Book, the same chain
        // the example host builds.
        Sender = new CTRL_CheckBox { Parent = Book.BookHeaderXtraUserControlPrincipal };
    }

    /// <summary>
    /// Fields are name/value pairs, for example ("Inicio", "…", "Fin", "…") adds two fields; an odd
    /// count throws on the last name.
    /// </summary>
    bool Run(string Hook, string Parameters, params string[] Fields)
    {
        Sender.Field.FunctionInParameters = Parameters;
        for (int i = 0; i < Fields.Length; i += 2)
            Book.AddField(Fields[i], Fields[i + 1]);
        bool Result = false;
        Exception Error = null;
        // The hook runs on its own thread so it can be an STA thread, and Join makes Run wait for
        // it.
        var Thread = new Thread(() =>
        {
            // A Windows Forms timer fires only while a message loop is running, such as the modal
            // loop of a MessageBox the hook shows, so each dialog is closed within about 50 ms and
            // the hook can continue.
            var Timer = new System.Windows.Forms.Timer { Interval = 50 };
            Timer.Tick += (s, e) => CloseForms();
            Timer.Start();
            // Dispatch waits on the task's Result, so an exception from the hook arrives wrapped
            // in TargetInvocationException or AggregateException.
            try { Result = Book.Dispatch(Sender, Hook); } catch (Exception ex) { Error = ex; }
            Timer.Stop();
            // Closes forms still open after the hook returns, which no modal loop ticked the timer
            // for.
            CloseForms();
        });
        Thread.SetApartmentState(ApartmentState.STA);
        Thread.Start();
        Thread.Join();
        // An exception on the worker thread would not reach xUnit by itself, so it is rethrown
        // here.
        if (Error != null) throw Error;
        return Result;
    }

    void CloseForms()
    {
        // The list is copied first because Close removes the form from Application.OpenForms
        // during the loop.
        foreach (Form Form in Application.OpenForms.Cast<Form>().ToList())
        {
            // A form with a non-public instance string field msgbox_text records that text; any
            // other form records its caption.
            Shown.Add(Form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(Form) as string ?? Form.Text);
            Form.Close();
        }
    }

    /// <summary>
    /// A field that was never added reads as "", which the failure cases compare against.
    /// </summary>
    string Field(string Name) { return (string)Book.objDocumentUI.GetFieldValue(Name); }

    /// <summary>
    /// Arguments alternate name and value; string values are stored as Texto and anything else
    /// (int, decimal) as Numero. The returned int is what tests later pass back to hooks as the
    /// record's number.
    /// </summary>
    static int Alta(string BookName, params object[] NameValues)
    {
        var Fields = new List<CLS_FieldValues>();
        for (int i = 0; i < NameValues.Length; i += 2)
            Fields.Add(new CLS_FieldValues((string)NameValues[i], NameValues[i + 1], NameValues[i + 1] is string ? FieldType.Texto : FieldType.Numero));
        return Functions.InsertinBook(BookName, Fields, null, Cs);
    }

    [Theory]
    [InlineData(@"^\d+$", "123", null)]
    [InlineData(@"^\d+$[msg=Solo números]", "12a", "Solo números")]
    [InlineData(@"^\d+$", "12a", @"El valor del campo no es válido. No cumple con el patrón especificado: ^\d+$")]
    [InlineData("[0-9", "1", "Error en el patrón de validación")]
    public void Regex(string Pattern, string Input, string Message)
    {
        Sender.Editor.Text = Input;
        Assert.True(Run("Regex", Pattern));
        Assert.Equal(Message == null ? 0 : 1, Shown.Count);
        if (Message != null) Assert.StartsWith(Message, Shown[0]);
        Assert.Equal(Message != null && Pattern != "[0-9", Sender.Focused);
    }

    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void HabilitarDeshabilitarCampos(bool Checked)
    {
        Sender.Editor.Checked = Checked;
        // "Uno;!Dos" enables Uno when the box is checked and, through the "!", sets Dos the
        // opposite way; the Enabled dictionary ignores case, so "UNO" finds "Uno".
        Assert.True(Run("Habilitar_Deshabilitar_Campos", "Uno;!Dos"));
        Assert.Equal(Checked, Book.objDocumentUI.Enabled["UNO"]);
        Assert.Equal(!Checked, Book.objDocumentUI.Enabled["DOS"]);
    }

    [Fact]
    public void GSM_VentasRentaVariable_PeriodoMoneda()
    {
        // The hook returns false yet still copies " Mensual " trimmed into PeriodoVentas and
        // Moneda into MonedaDeVentas.
        Assert.False(Run("GSM_VentasRentaVariable_PeriodoMoneda", "", "FrecuenciaClcul", " Mensual ", "Moneda", "USD"));
        Assert.Equal("Mensual", Field("PeriodoVentas"));
        Assert.Equal("USD", Field("MonedaDeVentas"));
    }

    [Theory]
    [InlineData("V", "ARCHBookVentasReceptor", "A")]
    [InlineData("C", "ARCHBookCompras", "B")]
    [InlineData("E", "ARCHBookVentasEmisor", "A")]
    [InlineData("V", "ARCHBookVentasReceptor", "Z")]
    [InlineData("V", "ARCHBookVentasReceptor", "C")]
    public void GarberexConsultSF(string Tipo, string Parameter, string Serie)
    {
        // Each case first registers an eClient row with EsEmiFact = 1 for that RFC.
        Alta("eClient", "RFC", "EKU9003173C9", "EsEmiFact", 1, "CveSATRegimenFiscal", "601");
        string Folder = Path.Combine(Path.GetTempPath(), "xbook" + Unico, Parameter), File = Path.Combine(Folder, Serie + Unico + "_20.xml");
        Book.Parameters[Parameter] = Folder;
        Directory.CreateDirectory(Folder);
        // The old content "anterior" shows whether the hook replaced the file, deleted it or left
        // it alone.
        System.IO.File.WriteAllText(File, "anterior");
        Assert.True(Run("GarberexConsultSF", Serie + Unico + ";" + Tipo + ";Serie", "Serie", Serie, "IdComprobanteSF", Serie + Unico));
        Assert.Empty(Shown);
        // Series Z and C must remove the existing file; A and B must overwrite it with XML
        // carrying their Serie attribute; no case may show a dialog.
        if (Serie == "Z" || Serie == "C")
            Assert.False(System.IO.File.Exists(File));
        else
            Assert.Contains("Serie=\"" + Serie + "\"", System.IO.File.ReadAllText(File));
    }

    [Fact]
    public void UnknownHook()
    {
        // An unknown hook name throws nothing and lets the event continue.
        Assert.True(Run("NoExiste", ""));
    }
    [Fact]
    public void General_FuncionesDePrueba()
    {
        Sender.Field.FieldName = "Nombre";
        Sender.Editor.Text = "Ana";
        Assert.True(Run("General_FuncionPrueba1", ""));
        Assert.True(Run("General_FuncionPrueba2", ""));
        // The second hook shows the field name and the editor text on two lines.
        Assert.Equal(new[] { "Función de prueba 1", "Campo: Nombre\nTexto: Ana" }, Shown);
    }

    [Theory]
    [InlineData("2024-05-01 10:00", "2024-05-01 12:30", true)]
    [InlineData("2024-05-01 10:00", "2024-05-01 09:00", false)]
    [InlineData("", "2024-05-01 09:00", false)]
    public void DuracionEvento(string Inicio, string Fin, bool Valido)
    {
        // 10:00 to 12:30 gives 2.5 hours; an end before the start or an empty start returns false,
        // shows one message and writes nothing.
        Assert.Equal(Valido, Run("DuracionEvento", "Inicio;Fin;Duracion", "Inicio", Inicio, "Fin", Fin));
        Assert.Equal(Valido ? "2.5" : "", Field("Duracion"));
        Assert.Equal(Valido ? 0 : 1, Shown.Count);
    }

    [Theory]
    [InlineData("EventoDuracPrecio")]
    [InlineData("TecmEventoDuracPrecio")]
    [InlineData("CamBanqEventoDuracPrecio")]
    [InlineData("VillBanqEventoDuracPrecio")]
    public void EventoDuracPrecio(string Hook)
    {
        // 18:00 to 22:00 is 4 hours, and 4 × 150.50 = 602.00 with two decimals; all four hook
        // names must agree.
        Assert.True(Run(Hook, "Inicio;Fin;PrecioHora;Importe", "Inicio", "2024-05-01 18:00", "Fin", "2024-05-01 22:00", "PrecioHora", "150.50"));
        Assert.Equal("602.00", Field("Importe"));
    }

    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void RentaSalon(bool Existe)
    {
        string Salon = "SAL" + Unico;
        if (Existe) Alta("eProduct", "Clave", Salon, "ValorUnitario", 1500m);
        // Price comes from the product's ValorUnitario: 1500 × 3 hours = 4500.00; an unknown salon
        // returns false and leaves Importe unwritten.
        Assert.Equal(Existe, Run("RentaSalon", "Salon;Horas;Importe", "Salon", Salon, "Horas", "3"));
        Assert.Equal(Existe ? "4500.00" : "", Field("Importe"));
    }

    [Fact]
    public void ConvierteAMayusculas()
    {
        Sender.Editor.Text = "calle Juárez";
        Assert.True(Run("ConvierteAMayusculas", ""));
        // The accented Á must be uppercased too.
        Assert.Equal("CALLE JUÁREZ", Sender.Editor.Text);
    }

    [Fact]
    public void Totales()
    {
        // Every field before the last is added into the last: 1000.50 + 200 + an empty field =
        // 1200.50, so an empty value must not stop the sum.
        Assert.True(Run("Totales", "Renta;Servicios;Vacio;Total", "Renta", "1000.50", "Servicios", "200", "Vacio", ""));
        Assert.Equal("1200.50", Field("Total"));
    }

    [Theory]
    [InlineData("S", false)]
    [InlineData("N", true)]
    public void Aldevia_NoFacturar(string Marca, bool Sigue)
    {
        // "S" stops the event with one message; "N" continues silently.
        Assert.Equal(Sigue, Run("Aldevia_NoFacturar", "NoFacturar", "NoFacturar", Marca));
        Assert.Equal(Sigue ? 0 : 1, Shown.Count);
    }

    [Theory]
    [InlineData("XAXX010101000", true)]
    [InlineData(" ", false)]
    public void ZenreVik(string RFC, bool Sigue)
    {
        Assert.Equal(Sigue, Run("ZenreVik", "Nombre;RFC", "Nombre", "Ana", "RFC", RFC));
        // A blank RFC of one space counts as missing.
        Assert.Equal(Sigue ? new string[0] : new[] { "El campo RFC es obligatorio." }, Shown);
    }

    /// <summary>
    /// 21001 uses the short form VEINTIUN before MIL; the amount hook adds PESO or PESOS, writes
    /// cents as two digits over 100, and exact millions take "DE PESOS".
    /// </summary>
    [Theory]
    [InlineData("NumeroALetra", "7", "SIETE")]
    [InlineData("NumeroALetra", "16", "DIECISEIS")]
    [InlineData("NumeroALetra", "45", "CUARENTA Y CINCO")]
    [InlineData("NumeroALetra", "100", "CIEN")]
    [InlineData("NumeroALetra", "521", "QUINIENTOS VEINTIUNO")]
    [InlineData("NumeroALetra", "21001", "VEINTIUN MIL UNO")]
    [InlineData("NumeroALetra", "2500000", "DOS MILLONES QUINIENTOS MIL")]
    [InlineData("TotalAPagarALetra", "1234.56", "MIL DOSCIENTOS TREINTA Y CUATRO PESOS 56/100 M.N.")]
    [InlineData("TotalAPagarALetra", "1", "UN PESO 00/100 M.N.")]
    [InlineData("TotalAPagarALetra", "1000000.05", "UN MILLON DE PESOS 05/100 M.N.")]
    public void NumeroEnLetras(string Hook, string Numero, string Letras)
    {
        Assert.True(Run(Hook, "Numero;Letras", "Numero", Numero));
        Assert.Equal(Letras, Field("Letras"));
    }

    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void ObtenPaisEstadoDePrefactura(bool Existe)
    {
        // Folio "0" stands for a missing prefactura: the hook returns false and leaves Estado and
        // Pais empty.
        string Folio = Existe ? Alta("ePrefactura", "Pais", "México", "Estado", "Jalisco").ToString() : "0";
        Assert.Equal(Existe, Run("NorvoVia_ObtenPaisEstadoDePrefactura", "ePrefactura;Prefactura", "Prefactura", Folio));
        Assert.Equal(Existe ? "Jalisco" : "", Field("Estado"));
        Assert.Equal(Existe ? "México" : "", Field("Pais"));
    }

    [Fact]
    public void ObtenerCuentasReferenciadas()
    {
        string Mayor = "M" + Unico;
        Alta("eCuentasContables", "CveCtaContable", Mayor + ".02", "CveCtaMayor", Mayor);
        Alta("eCuentasContables", "CveCtaContable", Mayor + ".01", "CveCtaMayor", Mayor);
        Assert.True(Run("ObtenerCuentasReferenciadas", "Cuenta;Referenciadas", "Cuenta", Mayor));
        // Accounts inserted as .02 then .01 must come back sorted and joined with commas.
        Assert.Equal(Mayor + ".01," + Mayor + ".02", Field("Referenciadas"));
    }

    [Fact]
    public void GetProjectOrderDescription()
    {
        int Orden = Alta("eOrdenProyecto", "Descripcion", "Puente peatonal");
        Assert.True(Run("GetProjectOrderDescription", "eOrdenProyecto;Orden;Descripcion", "Orden", Orden.ToString()));
        Assert.Equal("Puente peatonal", Field("Descripcion"));
    }

    [Theory]
    [InlineData(2)]
    [InlineData(0)]
    public void cxcObtenerFacturasDelCliente(int Facturas)
    {
        // string.Join enumerates the Select, so the invoices are inserted before Run, in folio
        // order; the count is part of the key so the two cases don't see each other's invoices.
        string Cliente = "C" + Unico + Facturas, Esperado = string.Join(",", Enumerable.Range(0, Facturas).Select(i => Alta("eFactura", "CveCliente", Cliente)));
        Assert.True(Run("cxcObtenerFacturasDelCliente", "eFactura;CveCliente;Facturas", "CveCliente", Cliente));
        Assert.Equal(Esperado, Field("Facturas"));
        // With no invoices the field stays empty and one message is shown.
        Assert.Equal(Facturas == 0 ? 1 : 0, Shown.Count);
    }

    [Fact]
    public void MinetraMatricula()
    {
        // Seconds since 2024-01-01 grow from run to run, so this value is above any Matricula
        // inserted before; the hook must write one more than it.
        int Ultima = (int)(DateTime.UtcNow - new DateTime(2024, 1, 1)).TotalSeconds;
        Alta("eMatricula", "Matricula", Ultima);
        Assert.True(Run("MinetraMatricula", "eMatricula;Matricula", "Matricula", ""));
        Assert.Equal((Ultima + 1).ToString(), Field("Matricula"));
    }

    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void Inventarios_ValidaEntradaTraspaso(bool Existe)
    {
        string Folio = Existe ? Alta("eTraspaso", "Almacen", "Norte").ToString() : "";
        // An empty folio must stop the event.
        Assert.Equal(Existe, Run("Inventarios_ValidaEntradaTraspaso", "eTraspaso;Traspaso", "Traspaso", Folio));
    }

    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void SINF_CategoriaCuenta(bool Existe)
    {
        string Cuenta = "K" + Unico;
        if (Existe) Alta("eCuentasContables", "CveCtaContable", Cuenta, "Categoria", "Pasivo");
        Assert.Equal(Existe, Run("SINF_CategoriaCuenta", "Cuenta;Categoria", "Cuenta", Cuenta));
        Assert.Equal(Existe ? "Pasivo" : "", Field("Categoria"));
    }

    [Fact]
    public void SINF_CveBusqueda2()
    {
        // RFC is trimmed and uppercased, then the uppercased name is appended with no separator.
        Assert.True(Run("SINF_CveBusqueda2", "RFC;Nombre;Clave", "RFC", " xaxx010101000 ", "Nombre", "Ana López"));
        Assert.Equal("XAXX010101000ANA LÓPEZ", Field("Clave"));
    }

    [Fact]
    public void SINF_MuestraPagosAfacturas()
    {
        int Factura = Alta("eFactura", "CveCliente", "P" + Unico);
        Alta("ePago", "FolioFactura", Factura, "Importe", 100.25m);
        Alta("ePago", "FolioFactura", Factura, "Importe", 50m);
        Assert.True(Run("SINF_MuestraPagosAfacturas", "ePago;FolioFactura", "FolioFactura", Factura.ToString()));
        // Payments of 100.25 and 50 must be summed into one message ending in "Total: 150.25".
        Assert.EndsWith("\nTotal: 150.25", Shown.Single());
    }

    [Theory]
    [InlineData("3", "30.00")]
    [InlineData("5", "")]
    public void Clinica_ListaDePrecio(string Lista, string Precio)
    {
        string Producto = "PR" + Unico;
        Alta("eProduct", "Clave", Producto, "ValorUnitario", 10m, "PrecioDeVenta2", 20m, "PrecioDeVenta3", 30m);
        // List 3 picks PrecioDeVenta3 (30.00); list 5 returns false and writes no price.
        Assert.Equal(Precio != "", Run("Clinica_ListaDePrecio", "Producto;Lista;Precio", "Producto", Producto, "Lista", Lista));
        Assert.Equal(Precio, Field("Precio"));
    }

    [Fact]
    public void Clinica_ListaDePrecioDeLaPoliza()
    {
        string Producto = "PP" + Unico;
        Alta("eProduct", "Clave", Producto, "ValorUnitario", 10m, "PrecioDeVenta2", 20m);
        int Poliza = Alta("ePolizaPaciente", "Paciente", "Ana", "ListaDePrecio", 2);
        Assert.True(Run("Clinica_ListaDePrecio_Polizas", "ePolizaPaciente;Poliza;Producto;Precio", "Poliza", Poliza.ToString(), "Producto", Producto));
        // The second hook runs on the same Book, so it reads the Poliza field from the first call;
        // it copies the policy's list, 2, into Lista.
        Assert.True(Run("Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio", "ePolizaPaciente;Poliza;Lista"));
        Assert.Equal("20.00", Field("Precio"));
        Assert.Equal("2", Field("Lista"));
    }

    [Theory]
    [InlineData("Titular", true)]
    [InlineData("Otro", false)]
    public void Clinica_DependienteBeneficiario(string Titular, bool Registrado)
    {
        Alta("eBeneficiario", "Titular", "Titular" + Unico, "Dependiente", "Hijo" + Unico);
        Assert.Equal(Registrado, Run("Clinica_DependienteBeneficiario", "eBeneficiario;Titular;Dependiente", "Titular", Titular + Unico, "Dependiente", "Hijo" + Unico));
    }

    [Fact]
    public void Clinica_CalcularEdad()
    {
        // A birthday falling tomorrow means the 30th year is not complete yet, so the age is 29.
        Assert.True(Run("Clinica_CalcularEdad", "Nacimiento;Edad", "Nacimiento", DateTime.Today.AddYears(-30).AddDays(1).ToString("yyyy-MM-dd")));
        Assert.Equal("29", Field("Edad"));
    }

    [Theory]
    [InlineData("<Retencion><Factura NumAutorizacion=\"AUT-77\"/></Retencion>", true)]
    [InlineData("<Retencion/>", false)]
    public void Clinica_SINF_ExtraerNumAutorizacionXML(string Xml, bool Tiene)
    {
        string Archivo = Path.Combine(Path.GetTempPath(), "aut" + Unico + Tiene + ".xml");
        File.WriteAllText(Archivo, Xml);
        // NumAutorizacion is read from the nested Factura element; without it the hook returns
        // false and writes nothing.
        Assert.Equal(Tiene, Run("Clinica_SINF_ExtraerNumAutorizacionXML", "Archivo;Autorizacion", "Archivo", Archivo));
        Assert.Equal(Tiene ? "AUT-77" : "", Field("Autorizacion"));
    }

    [Fact]
    public void Clinica_AccesoDirectoPoliza()
    {
        int Poliza = Alta("ePolizaPaciente", "Paciente", "Ana", "ListaDePrecio", 1);
        Assert.True(Run("Clinica_AccesoDirectoPoliza", "ePolizaPaciente;Poliza", "Poliza", Poliza.ToString()));
        Assert.Equal(new[] { "Póliza del paciente" }, Shown);
    }

    [Fact]
    public void Clinica_cxcRetencion_DatosFactura()
    {
        int Factura = Alta("eFactura", "RFC", "EKU9003173C9", "Total", 1160m, "UUID", Unico);
        Assert.True(Run("Clinica_cxcRetencion_DatosFactura", "eFactura;Factura", "Factura", Factura.ToString()));
        // Total comes back formatted with two decimals.
        Assert.Equal(new[] { "EKU9003173C9", "1160.00", Unico }, new[] { Field("RFC"), Field("Total"), Field("UUID") });
    }

    [Theory]
    [InlineData("001", "002", "345", "000000345")]
    [InlineData("01", "002", "345", "345")]
    public void Ecuador_DatosFacturaManual(string Establecimiento, string Punto, string Secuencial, string Escrito)
    {
        // Three-digit establishment and point pad the sequence to nine digits (345 becomes
        // 000000345); a two-digit establishment returns false and leaves Secuencial unchanged.
        Assert.Equal(Escrito.Length == 9, Run("Ecuador_DatosFacturaManual", "Estab;Punto;Secuencial", "Estab", Establecimiento, "Punto", Punto, "Secuencial", Secuencial));
        Assert.Equal(Escrito, Field("Secuencial"));
    }

    [Fact]
    public void GSM_Contratos_TipoDeRenta()
    {
        // With Tipo "variable", fields before "|" are disabled and fields after it are enabled.
        Assert.True(Run("GSM_Contratos_TipoDeRenta", "Tipo;RentaFija;|;Porcentaje;Ventas", "Tipo", "variable"));
        Assert.False(Book.objDocumentUI.Enabled["RentaFija"]);
        Assert.True(Book.objDocumentUI.Enabled["Porcentaje"] && Book.objDocumentUI.Enabled["Ventas"]);
    }

    [Fact]
    public void GSM_ContratosRentas_CalculaImporte()
    {
        Assert.True(Run("GSM_ContratosRentas_CalculaImporte", "Capital;Tasa;Dias;Importe", "Capital", "100000", "Tasa", "12.5", "Dias", "31"));
        // 100000 × 12.5% × 31 / 360 = 1076.388…, rounded to 1076.39, so the hook uses a 360-day
        // year.
        Assert.Equal("1076.39", Field("Importe"));
    }

    [Fact]
    public void SINF_FocoCveCon()
    {
        // The control must exist in RawFieldsHeader before the hook can focus it; the hook's
        // result is not checked.
        Book.AddField("CveCtaContable", "");
        Run("SINF_FocoCveCon", "");
        Assert.True(Book.objDocumentUI.RawFieldsHeader["CveCtaContable"].Focused);
    }

    [Fact]
    public void GrabaCliente()
    {
        // "G" plus the 18-digit ticks has more than 13 characters, so the cut gives a 13-character
        // RFC unique to this run.
        string RFC = ("G" + Unico).Substring(0, 13);
        Book.AddField("RFC", RFC);
        Book.AddField("NombreComercial", "Tienda " + Unico);
        foreach (string Campo in new[] { "RazonSocial", "Calle", "NoInterior", "NoExterior", "Colonia", "Municipio", "Estado", "Pais", "CodigoPostal", "RegimenFiscalReceptor" })
            Book.AddField(Campo, "");
        // grabaCliente is called directly with the Book, without Dispatch or the STA thread.
        typeof(LORVAVEX.MINETRA.xBook.xBook).GetMethod("grabaCliente", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { Book });
        // Rows[0] throws if no company row with this RFC joins to an account.
        var Cuenta = SqlHelper.ExecuteDatatable("select c.CveCtaContable, a.Descripcion, a.CveCtaMayor from dbEmpresasENC c join eCuentasContablesENC a on a.CveCtaContable = c.CveCtaContable where c.RFC = @RFC", Cs, new SqlParameter("@RFC", RFC)).Rows[0];
        Assert.StartsWith("105.01.", Cuenta["CveCtaContable"].ToString());
        Assert.Equal(new object[] { "Tienda " + Unico, "105.01" }, new[] { Cuenta["Descripcion"], Cuenta["CveCtaMayor"] });
    }
}
