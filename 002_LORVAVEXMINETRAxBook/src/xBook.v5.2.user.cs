using System;
using System.Windows.Forms;
using System.Linq;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using System.ServiceModel;
using System.Threading.Tasks;
using Microsoft.VisualBasic;

using LORVAVEX.MINETRA.BackEndCore.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks;

using LORVAVEX.MINETRA.CoreFoundation.eBOOK.CLS_Enum;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.eFramework.ExtensionsFunctions;
using LORVAVEX.MINETRA.CoreFoundation.eFramework.CommonOperations;
using LORVAVEX.MINETRA.CoreFoundation.eBook.Framework;
using LORVAVEX.MINETRA.CoreFoundation.eBook.Framework.eMail;

using LORVAVEX.MINETRA.BackEnd;
using LORVAVEXHelper;
using BackEndExtended;
 

namespace LORVAVEX.MINETRA.xBook
{
    public partial class xBook
    {
        /// <summary>
        /// Book vtas renta variable, vigente de sociedad de inversión
        /// </summary>
        private static bool GSM_VentasRentaVariable_PeriodoMoneda(dynamic Book, dynamic sender)
        {

            try
            {
                if (Book.BookHeaderXtraUserControlPrincipal.objDocumentUI != null)
                {

                    string Periodo = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("FrecuenciaClcul").ToString().Trim();
                    string Moneda = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("Moneda").ToString().Trim();

                    // The master book is taken as two parents up from the sender; the period and
                    // currency are copied into its header.
                    dynamic book_master = sender.Parent.Parent;
                    if (book_master != null)
                    {
                        book_master.objDocumentUI.WriteinHeaderField("PeriodoVentas", ref Periodo);//agrego la variable de sesión al objdocumentui;
                        book_master.objDocumentUI.WriteinHeaderField("MonedaDeVentas", ref Moneda);
                    }

                }

                // This always returns false, even after the copy succeeds.
                return false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("GSM_VentasRentaVariable_PeriodoMoneda: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book globales. Habilita o deshabilita campos según el estado del checkbox.
        /// </summary>
        private static bool HabilitarDeshabilitarCampos(dynamic book, dynamic sender)
        {
            try
            {
                if (sender != null && sender.Field != null && !String.IsNullOrWhiteSpace(sender.Field.FunctionInParameters))
                {
                    string[] param = sender.Field.FunctionInParameters.Split(new string[] { ";" }, StringSplitOptions.RemoveEmptyEntries);

                    //Habilitar/Deshabilitar controles si son checkbox
                    if (sender.GetType().Name == "CTRL_CheckBox" && sender.Editor != null && sender.Editor.GetType().Name == "CheckEdit")
                    {
                        foreach (string field in param)
                        {
                            bool Habilitar = true;
                            // Names are upper-cased here, so EnableField receives them in upper
                            // case.
                            string Campo = field.Trim().ToUpper();
                            // A leading '!' inverts the field: with the box checked it is
                            // disabled, with the box unchecked it is enabled. e.g. "A;!B" checked
                            // enables A and disables B.
                            if (Campo.Contains("!"))
                            {
                                Habilitar = false;
                                Campo = Campo.Replace("!", "");
                            }

                            if (sender.Editor.Checked)
                            {
                                book.objDocumentUI.EnableField(ref Campo, ref Habilitar);
                            }
                            else
                            {
                                book.objDocumentUI.EnableField(ref Campo, !Habilitar);
                            }
                        }
                    }
                }

                // This returns true even when the sender is not a checkbox or has no parameters.
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("HabilitarDeshabilitarCampos: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
        }

        /// <summary>
        /// Field globales campo folio, vigente. la validacion debe estar completa.
        /// </summary>
        private static bool Regex_(dynamic sender)
        {
            try
            {
                if (sender != null && sender.Field != null && !String.IsNullOrWhiteSpace(sender.Field.FunctionInParameters))
                {
                    string expression = sender.Field.FunctionInParameters.Trim();
                    string input = sender.Editor.Text.Trim();

                    // An empty or blank field always passes; only a typed value is checked.
                    if (!String.IsNullOrWhiteSpace(input))
                    {
                        string msg = string.Empty;

                        Match m = Regex.Match(expression, @"\[msg=(.*)\]", System.Text.RegularExpressions.RegexOptions.Singleline);
                        if (m != null && m.Success)
                        {
                            // "[msg=" is 5 characters and "]" is 1, so Substring(5, Length - 6)
                            // keeps only the text between them, e.g. "[msg=Bad]" gives "Bad". The
                            // greedy ".*" runs up to the last ']' in the parameter string.
                            msg = m.Value.Trim().Substring(5, m.Length - 6);
                            // The message block is removed so that only the pattern is left for
                            // IsMatch.
                            expression = expression.Replace(m.Value, "");
                        }
                        else
                        {
                            msg = String.Format("El valor del campo no es válido. No cumple con el patrón especificado: {0}", expression);
                        }

                        bool valida = true;

                        try
                        {
                            // The pattern comes from field configuration, so a malformed one is
                            // reported apart from a failed match and also blocks the field.
                            valida = Regex.IsMatch(input, expression);
                        }
                        catch (Exception ex)
                        {
                            Interaction.MsgBox(String.Format("Error en el patrón de validación: {0}", ex.Message), MsgBoxStyle.OkOnly);
                            return false;
                        }


                        if (!valida)
                        {
                            Interaction.MsgBox(msg, MsgBoxStyle.OkOnly);
                            // Focus goes back to the field so the user corrects it before moving
                            // on.
                            sender.Focus();
                            return false;
                        }

                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Regex: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Method to consume CurrenXML Resolution_01 de garberex method web service.
        /// </summary>
        /// <returns>Boolean</returns>
        private async static Task<bool> GarberexConsultSF(dynamic Book, dynamic Sender)
        {
            try
            {
                string strArchivo = Sender.Field.FunctionInParameters.Split(';')[0] + "_20.xml";
                string strTipo = Sender.Field.FunctionInParameters.Split(';')[1];
                // Each call splits FunctionInParameters on ';' again and reads slots 0, 1 and 2 as
                // file-name stem, book type and the header field that holds the series, so the
                // parameter string must carry at least three entries or this throws and the catch
                // shows the message.
                string strNumserie = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue(Sender.Field.FunctionInParameters.Split(';')[2].ToString()).ToString().Trim();
                string jsonResponse = string.Empty;
                Consumer consumer = new Consumer();
               
                //trae info del emisor para verificar si pone version 4.0
                BackEndGeneric backEndGeneric = new BackEndGeneric(FwGlobals.g_objAppManager);
                DataTable dttemisor = backEndGeneric.GetCatalogData("eClient", "EsEmiFact=1");
                // Only the first row is read, so the catalog must hold at least one client with
                // EsEmiFact=1 or Rows[0] throws; a '-' in its regime key selects version 4.0,
                // anything else 3.3.
                if (dttemisor.Rows[0]["CveSATRegimenFiscal"].ToString().Contains('-'))
                {
                    await consumer.ConsumeWS(new RequestCFDIWS { Serie = strNumserie, Tipoc = "xml", VERSION = "4.0" });
                }
                else
                {
                    await consumer.ConsumeWS(new RequestCFDIWS { Serie = strNumserie, Tipoc = "xml", VERSION = "3.3" });
                }// fin  trae info del emisor para verificar si pone vesion 4.0
                
                string validacion = string.Empty;
                var obj = consumer.GetResponse();
                // Any of these status codes ends the fetch as "error", whether or not a seal came
                // back.
                if (((obj.status.IndexOf("MULTIPLE") >= 0 || obj.status.IndexOf("MULTIPLE") >= 0) || ((obj.status.IndexOf("TICK-10008") >= 0 || obj.status.IndexOf("TICK-10001") >= 0) || (obj.status.IndexOf("TICK-10005") >= 0 || obj.status.IndexOf("TICK-10003") >= 0))) || (obj.status.IndexOf("TICK-10010") >= 0 || obj.status.IndexOf("TICK-10015") >= 0))
                {
                    MessageBox.Show($"Comunicarse a LORVAVEX MINETRA al ext 310 para verificar el status del error. \n\n STATUS={obj.status}");
                    jsonResponse = "error";
                }
                else
                {
                    bool v = !string.IsNullOrEmpty(obj.sello);
                    if (v)
                    {
                        string validacionServicioEncontrado = string.Format("{0}", obj.status);
                        // validacion is set to string.Empty and never assigned, so this test is
                        // always true and any response with a seal is turned into "error"; the
                        // file write below then depends on that.
                        if (validacion == string.Empty || validacion.Contains("En Curso") || validacion.Contains("Pendiente de ejecutar") || validacion.Contains("False"))
                        {
                            jsonResponse = "error";
                        }
                        else
                        {
                            if ((validacionServicioEncontrado.Contains("ELIMINADO")))
                            {
                                jsonResponse = "error";
                            }
                            else
                            {
                                jsonResponse = obj.xmlresp;
                            }
                        }

                    }
                }
                string strRuta = "";
                // Unknown types fall back to the receptor sales folder, the same as "V".
                switch (strTipo)
                {
                    case "V":
                        strRuta = Book.ParameterGeneralValue("ARCHBookVentasReceptor");
                        break;
                    case "C":
                        strRuta = Book.ParameterGeneralValue("ARCHBookCompras");
                        break;
                    case "E":
                        strRuta = Book.ParameterGeneralValue("ARCHBookVentasEmisor");
                        break;
                    default:
                        strRuta = Book.ParameterGeneralValue("ARCHBookVentasReceptor");
                        break;
                }
                // The target folder is created if missing, so a new parameter path works the first
                // time it is used.
                if (!Directory.Exists(strRuta))
                    Directory.CreateDirectory(strRuta);

                // On "error" or an empty response, nothing is written and the files from any
                // earlier fetch are removed, so no stale XML stays beside the document.
                if (!(string.IsNullOrEmpty(jsonResponse) || string.IsNullOrWhiteSpace(jsonResponse)))
                {
                    var file = System.IO.Path.Combine(strRuta, strArchivo);
                    var response = jsonResponse;
                        // The XML declaration is written first and the raw response is appended
                        // after it, so the response is expected without its own declaration.
                        File.WriteAllText(file, "<?xml version=" + @"""1.0"" encoding=""UTF-8""?>" + System.Environment.NewLine);
                        // Save the raw response
                        File.AppendAllText(file, response);
                    

                }
                else
                {
                    dynamic Resolucion = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI;
                    // Both "20.xml" and "_20.xml" names are removed because the stamp file name
                    // may or may not already end in an underscore.
                    string archivologLocal = Resolucion.RawFieldsHeader["IdComprobanteSF"].Field.Stamp.FileName;
                    string archivologLocal2 =
                       System.IO.Path.Combine(strRuta, archivologLocal + "20.xml");
                    string archivologLocal3 =
                       System.IO.Path.Combine(strRuta, archivologLocal + "_20.xml");
                    if (System.IO.File.Exists(archivologLocal2))
                        System.IO.File.Delete(archivologLocal2);
                    if (System.IO.File.Exists(archivologLocal3))
                        System.IO.File.Delete(archivologLocal3);
                    return true;
                }

                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Graba Cliente desde la venta de eBook
        /// </summary>
        static void grabaCliente(dynamic Book)
        {
            try
            {
                string rfcCliente = Book.objDocumentUI.GetFieldValue("RFC").ToString().Trim();
                Client objCliente = new Client();
                // A client whose RFC already exists is left untouched, so the ledger account is
                // only created once.
                if (objCliente.ClientExists(rfcCliente))
                {
                    return;
                }

                CLS_ClientInfo objInfo = new CLS_ClientInfo();
                objInfo.Id = 0;
                objInfo.CveCtaContable = "";
                objInfo.RFC = Book.objDocumentUI.GetFieldValue("RFC").ToString().Trim();
                objInfo.RazonSocial = Book.objDocumentUI.GetFieldValue("RazonSocial").ToString().Trim();
                objInfo.NombreComercial = Book.objDocumentUI.GetFieldValue("NombreComercial").ToString().Trim();
                objInfo.Calle = Book.objDocumentUI.GetFieldValue("Calle").ToString().Trim();
                objInfo.NoInterior = Book.objDocumentUI.GetFieldValue("NoInterior").ToString().Trim();
                objInfo.NoExterior = Book.objDocumentUI.GetFieldValue("NoExterior").ToString().Trim();
                objInfo.Colonia = Book.objDocumentUI.GetFieldValue("Colonia").ToString().Trim();
                objInfo.Municipio = Book.objDocumentUI.GetFieldValue("Municipio").ToString().Trim();
                objInfo.Estado = Book.objDocumentUI.GetFieldValue("Estado").ToString().Trim();
                objInfo.Pais = Book.objDocumentUI.GetFieldValue("Pais").ToString().Trim();
                objInfo.CodigoPostal = Book.objDocumentUI.GetFieldValue("CodigoPostal").ToString().Trim();
                objInfo.NumRegIdTrib = "";
                objInfo.UsoCFDI = "G03";
                objInfo.RegimenFiscalReceptor = Book.objDocumentUI.GetFieldValue("RegimenFiscalReceptor").ToString().Trim();
                // The first save must come before the account is created, because the new Id
                // becomes the num_doc that the eClient dataset is filtered on.
                objInfo.Id = objCliente.Save(objInfo);

                // CveCtaContable was set to "" above, so this block always runs for a new client.
                if (string.IsNullOrEmpty(objInfo.CveCtaContable))
                {
                    string strCuentaContableDeudoresClientesMN = "";

                    CLS_Book_Document objDocs = new CLS_Book_Document(new CLS_Book().GetBook("eConfigGral"));
                    // The general settings live in document 1 of eConfigGral; without it the major
                    // account for clients is unknown and the whole step stops.
                    objDocs.SetNumDocto(1);
                    if (objDocs.dtEnc == null || objDocs.dtEnc.Rows.Count <= 0)
                        throw new Exception("No encontré el documento [1] en el book eConfigGral");


                    string strBook = "";
                    string strConcepto = "";
                    string strConcepto2 = "";
                    string strTemporal = "N";
                    string strCtaPrefijoCliente = "105.01";

                    string strCveCtaMayorClientes = objDocs.dtEnc.Rows[0]["CveCtaMayorClientes"].ToString().Trim();

                    if (string.IsNullOrEmpty(strCveCtaMayorClientes))
                        throw new Exception("CveCtaMayorClientes, vacía en Configuracion General CxC.");

                    strCuentaContableDeudoresClientesMN = strCveCtaMayorClientes;
                    strBook = "eClient";
                    strConcepto = "NombreComercial";
                    strConcepto2 = "RazonSocial";
                    // These values overwrite the defaults declared just above, so only
                    // strCtaPrefijoCliente "105.01" keeps its first value.
                    strTemporal = "C";

                    CLS_CuentaContableBAL objBAL = new CLS_CuentaContableBAL();
                    CLS_CuentaContableInfo objCtaInfo = objBAL.GetCuentaInfo(strCuentaContableDeudoresClientesMN);
                    if (objCtaInfo == null)
                        throw new Exception(String.Format("Clave de cuenta mayor {0} configurada no existe en catálogo de cuentas", strCuentaContableDeudoresClientesMN.Trim()));

                    // The full account list is loaded into the helper table before the automatic
                    // creation, which reads it.
                    objBAL.HelperDataTable = objBAL.GetCuentasContablesExt("CveCtaContable", "");

                    CLS_BookDataset objBookDs = new CLS_BookDataset(strBook, string.Format("num_doc>0 and num_doc = {0}", objInfo.Id));
                    string _newCta = objBAL.AltaCuenta_Automatica(ref objBookDs, objCtaInfo, objInfo.Id, strConcepto, strConcepto2, strTemporal, strCtaPrefijoCliente);

                    if (_newCta == null)
                    {
                        throw new Exception(String.Format("La Cuenta no pudo ser dada de alta; favor de dar de alta manual en el Catálogo de Cuentas."));
                    }
                    objInfo.CveCtaContable = _newCta;

                    // The second save stores the new account key on the client already created; if
                    // it fails, the client stays saved without an account.
                    objCliente.Save(objInfo);
                }
            }
            catch (Exception ex)
            {
                // Every failure, including the configuration checks, is only shown to the user,
                // and the caller is not told.
                MessageBox.Show(ex.Message);
            }
        }
    }
}
