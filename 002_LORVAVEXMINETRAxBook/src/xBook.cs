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
		/// Runs the hook named by text and reports whether the calling operation may go on. Names
		/// are matched exactly and case-sensitively; an unknown, misspelled or null name matches no
		/// case and returns true, so the operation is never blocked by a bad name.
		/// </summary>
		private static async Task<bool> CommandDispatch(object book, object sender, string text)
		{
			// Starts as true so that unmatched names, and the hooks whose result is ignored below,
			// let the caller continue.
			bool flag = true;
			// Copied before any hook runs so every routine reads the current configuration through
			// Mod_Global.
			Mod_Global.gConfig = GLOBAL.CONFIG;
			switch (text)
			{
				case "General_FuncionPrueba1":
					flag = xBook.General_FuncionPrueba1();
					break;
				case "General_FuncionPrueba2":
					flag = xBook.General_FuncionPrueba2(sender);
					break;
				case "DuracionEvento":
					flag = xBook.DuracionEvento(book, sender);
					break;
				case "RentaSalon":
					flag = xBook.RentaSalon(book, sender);
					break;
				case "EventoDuracPrecio":
					flag = xBook.EventoDuracPrecio(book, sender);
					break;
				case "TecmEventoDuracPrecio":
					flag = xBook.TecmEventoDuracPrecio(book, sender);
					break;
				case "CamBanqEventoDuracPrecio":
					flag = xBook.CamBanqEventoDuracPrecio(book, sender);
					break;
				case "VillBanqEventoDuracPrecio":
					flag = xBook.VillBanqEventoDuracPrecio(book, sender);
					break;
				case "ConvierteAMayusculas":
					flag = xBook.ConvierteAMayusculas(sender);
					break;
				case "Totales":
					flag = xBook.Totales(book, sender);
					break;
				case "Aldevia_NoFacturar":
					flag = xBook.Aldevia_NoFacturar(book, sender);
					break;
				case "ZenreVik":
					flag = xBook.ZenreVik(book, sender);
					break;
				case "TotalAPagarALetra":
					flag = xBook.TotalAPagarALetra(book, sender);
					break;
				case "NumeroALetra":
					flag = xBook.NumeroALetra(book, sender);
					break;
				// The hook name carries a prefix that the routine name does not; the dispatch key
				// must match what callers send, not the method name.
				case "NorvoVia_ObtenPaisEstadoDePrefactura":
					flag = xBook.ObtenPaisEstadoDePrefactura(book, sender);
					break;
				case "ObtenerCuentasReferenciadas":
					flag = xBook.ObtenerCuentasReferenciadas(book, sender);
					break;
				case "GetProjectOrderDescription":
					flag = xBook.GetProjectOrderDescription(book, sender);
					break;
				case "cxcObtenerFacturasDelCliente":
					flag = xBook.cxcObtenerFacturasDelCliente(book, sender);
					break;
				case "MinetraMatricula":
					flag = xBook.MinetraMatricula(book, sender);
					break;
				case "Inventarios_ValidaEntradaTraspaso":
					flag = xBook.Inventarios_ValidaEntradaTraspaso(book, sender);
					break;
				case "SINF_CategoriaCuenta":
					flag = xBook.SINF_CategoriaCuenta(book, sender);
					break;
				case "SINF_CveBusqueda2":
					flag = xBook.SINF_CveBusqueda2(book, sender);
					break;
				case "SINF_MuestraPagosAfacturas":
					flag = xBook.SINF_MuestraPagosAfacturas(book, sender);
					break;
				case "Clinica_ListaDePrecio":
					flag = xBook.Clinica_ListaDePrecio(book, sender);
					break;
				case "Clinica_ListaDePrecio_Polizas":
					flag = xBook.Clinica_ListaDePrecio_Polizas(book, sender);
					break;
				case "Clinica_DependienteBeneficiario":
					flag = xBook.Clinica_DependienteBeneficiario(book, sender);
					break;
				case "Clinica_CalcularEdad":
					flag = xBook.Clinica_CalcularEdad(book, sender);
					break;
				case "Clinica_SINF_ExtraerNumAutorizacionXML":
					flag = xBook.Clinica_SINF_ExtraerNumAutorizacionXML(book, sender);
					break;
				case "Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio":
					flag = xBook.Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio(book, sender);
					break;
				case "Clinica_AccesoDirectoPoliza":
					flag = xBook.Clinica_AccesoDirectoPoliza(book, sender);
					break;
				case "Clinica_cxcRetencion_DatosFactura":
					flag = xBook.Clinica_cxcRetencion_DatosFactura(book, sender);
					break;
				case "Ecuador_DatosFacturaManual":
					flag = xBook.Ecuador_DatosFacturaManual(book, sender);
					break;
				case "GSM_Contratos_TipoDeRenta":
					flag = xBook.GSM_Contratos_TipoDeRenta(book, sender);
					break;
				case "GSM_ContratosRentas_CalculaImporte":
					flag = xBook.GSM_ContratosRentas_CalculaImporte(book, sender);
					break;
				case "GSM_VentasRentaVariable_PeriodoMoneda":
					flag = xBook.GSM_VentasRentaVariable_PeriodoMoneda(book, sender);
					break;
				// These four hooks return no verdict, so flag stays true and they can never stop
				// the caller.
				case "Habilitar_Deshabilitar_Campos":
					xBook.HabilitarDeshabilitarCampos(book, sender);
					break;
				case "Regex":
					xBook.Regex_(sender);
					break;
				case "SINF_FocoCveCon":
					xBook.ApuntarFocoCveContable(book, sender);
					break;
				// The only awaited hook; the caller gets its result only after this completes, and
				// an exception from it surfaces through the returned task.
				case "GarberexConsultSF":
					await xBook.GarberexConsultSF(book, sender);
					break;
			}
			return flag;
		}
	}
}
