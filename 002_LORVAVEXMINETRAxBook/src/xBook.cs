/*
 * Routes a named hook to the matching static method of the partial xBook class and turns that
 * method's boolean result into a go-on or stop answer for the caller. CommandDispatch first copies
 * GLOBAL.CONFIG into Mod_Global.gConfig and then switches on the exact hook name. It passes the
 * book and sender objects through to each handler as that handler needs them. Most handlers'
 * results replace the default of true. Four are run only for their effects, and one of those four
 * is awaited.
 */
using System;
using Microsoft.VisualBasic;
using System.Threading.Tasks;
using Microsoft.VisualBasic.CompilerServices;
using LORVAVEX.PROCNASA;
namespace LORVAVEX.MINETRA.xBook
{
	public partial class xBook
	{
		/// <summary>
		/// Runs the hook named by hookName and reports whether the calling operation may go on. Names
		/// are matched exactly and case-sensitively; an unknown, misspelled or null name matches no
		/// case and returns true, so the operation is never blocked by a bad name.
		/// </summary>
		private static async Task<bool> CommandDispatch(object book, object sender, string hookName)
		{
			// This is the value every non-assigning path returns; only the cases that assign a
			// hook's result can make it false.
			bool mayContinue = true;
			// This runs before the switch on every call, so Mod_Global.gConfig is refreshed from
			// GLOBAL.CONFIG even when the name matches nothing and no hook runs.
			Mod_Global.gConfig = GLOBAL.CONFIG;
			switch (hookName)
			{
				case "General_FuncionPrueba1":
					// Handlers differ in what they receive: this one gets neither book nor sender,
					// and the two sender-only cases get no book.
					mayContinue = xBook.General_FuncionPrueba1();
					break;
				case "General_FuncionPrueba2":
					mayContinue = xBook.General_FuncionPrueba2(sender);
					break;
				case "DuracionEvento":
					mayContinue = xBook.DuracionEvento(book, sender);
					break;
				case "RentaSalon":
					mayContinue = xBook.RentaSalon(book, sender);
					break;
				case "EventoDuracPrecio":
					mayContinue = xBook.EventoDuracPrecio(book, sender);
					break;
				case "TecmEventoDuracPrecio":
					mayContinue = xBook.TecmEventoDuracPrecio(book, sender);
					break;
				case "CamBanqEventoDuracPrecio":
					mayContinue = xBook.CamBanqEventoDuracPrecio(book, sender);
					break;
				case "VillBanqEventoDuracPrecio":
					mayContinue = xBook.VillBanqEventoDuracPrecio(book, sender);
					break;
				case "ConvierteAMayusculas":
					mayContinue = xBook.ConvierteAMayusculas(sender);
					break;
				case "Totales":
					mayContinue = xBook.Totales(book, sender);
					break;
				case "Aldevia_NoFacturar":
					mayContinue = xBook.Aldevia_NoFacturar(book, sender);
					break;
				case "ZenreVik":
					mayContinue = xBook.ZenreVik(book, sender);
					break;
				case "TotalAPagarALetra":
					mayContinue = xBook.TotalAPagarALetra(book, sender);
					break;
				case "NumeroALetra":
					mayContinue = xBook.NumeroALetra(book, sender);
					break;
				// The case label carries a NorvoVia_ prefix that the method name lacks, so callers
				// must send the label text; sending "ObtenPaisEstadoDePrefactura" alone matches
				// nothing and returns true.
				case "NorvoVia_ObtenPaisEstadoDePrefactura":
					mayContinue = xBook.ObtenPaisEstadoDePrefactura(book, sender);
					break;
				case "ObtenerCuentasReferenciadas":
					mayContinue = xBook.ObtenerCuentasReferenciadas(book, sender);
					break;
				case "GetProjectOrderDescription":
					mayContinue = xBook.GetProjectOrderDescription(book, sender);
					break;
				case "cxcObtenerFacturasDelCliente":
					mayContinue = xBook.cxcObtenerFacturasDelCliente(book, sender);
					break;
				case "MinetraMatricula":
					mayContinue = xBook.MinetraMatricula(book, sender);
					break;
				case "Inventarios_ValidaEntradaTraspaso":
					mayContinue = xBook.Inventarios_ValidaEntradaTraspaso(book, sender);
					break;
				case "SINF_CategoriaCuenta":
					mayContinue = xBook.SINF_CategoriaCuenta(book, sender);
					break;
				case "SINF_CveBusqueda2":
					mayContinue = xBook.SINF_CveBusqueda2(book, sender);
					break;
				case "SINF_MuestraPagosAfacturas":
					mayContinue = xBook.SINF_MuestraPagosAfacturas(book, sender);
					break;
				case "Clinica_ListaDePrecio":
					mayContinue = xBook.Clinica_ListaDePrecio(book, sender);
					break;
				case "Clinica_ListaDePrecio_Polizas":
					mayContinue = xBook.Clinica_ListaDePrecio_Polizas(book, sender);
					break;
				case "Clinica_DependienteBeneficiario":
					mayContinue = xBook.Clinica_DependienteBeneficiario(book, sender);
					break;
				case "Clinica_CalcularEdad":
					mayContinue = xBook.Clinica_CalcularEdad(book, sender);
					break;
				case "Clinica_SINF_ExtraerNumAutorizacionXML":
					mayContinue = xBook.Clinica_SINF_ExtraerNumAutorizacionXML(book, sender);
					break;
				case "Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio":
					mayContinue = xBook.Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio(book, sender);
					break;
				case "Clinica_AccesoDirectoPoliza":
					mayContinue = xBook.Clinica_AccesoDirectoPoliza(book, sender);
					break;
				case "Clinica_cxcRetencion_DatosFactura":
					mayContinue = xBook.Clinica_cxcRetencion_DatosFactura(book, sender);
					break;
				case "Ecuador_DatosFacturaManual":
					mayContinue = xBook.Ecuador_DatosFacturaManual(book, sender);
					break;
				case "GSM_Contratos_TipoDeRenta":
					mayContinue = xBook.GSM_Contratos_TipoDeRenta(book, sender);
					break;
				case "GSM_ContratosRentas_CalculaImporte":
					mayContinue = xBook.GSM_ContratosRentas_CalculaImporte(book, sender);
					break;
				case "GSM_VentasRentaVariable_PeriodoMoneda":
					mayContinue = xBook.GSM_VentasRentaVariable_PeriodoMoneda(book, sender);
					break;
				// The results of these four hooks are ignored, so mayContinue stays true and they can
				// never stop the caller.
				case "Habilitar_Deshabilitar_Campos":
					// Labels and method names differ here too: "Regex" runs Regex_ and
					// "SINF_FocoCveCon" runs ApuntarFocoCveContable.
					xBook.HabilitarDeshabilitarCampos(book, sender);
					break;
				case "Regex":
					xBook.Regex_(sender);
					break;
				case "SINF_FocoCveCon":
					xBook.ApuntarFocoCveContable(book, sender);
					break;
				case "GarberexConsultSF":
					// This is the only awaited hook. Every other case finishes before the switch
					// exits, so the returned task can be pending only while this one is awaited.
					await xBook.GarberexConsultSF(book, sender);
					break;
			}
			// A false from any assigning hook is passed back unchanged; for example,
			// DuracionEvento returning false makes the whole dispatch return false.
			return mayContinue;
		}
	}
}
