' Builds replication payloads for a hotel company and writes the company to a remote backend.
' GetTabEstChain and GetTabCiaChain turn a CLS_HotelCompanyInfo into a string of the form "code
' checksum body". In that string, the body is a list of KEY=value pairs joined by Chr(17) and
' ended by Chr(20), and NumChars computes the checksum from the body. UpdateTab_est and
' UpdateTabCia find a book by its description, look for an existing row by company key and type,
' and then update that row or create a new one through the CLS_BackEndMinetra passed in. Every
' public method except GetLocalHotelCompanies logs a failure to the console and rethrows it as a
' plain Exception whose message starts with the method name.
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects
Imports System.Text

Namespace CRM.BusinessLayer
Public Class CLS_HotelCompanyBAL

    ''' <summary>
    ''' Written as the first space-separated token of every chain from GetTabEstChain.
    ''' </summary>
    Private Const TabEstReplicationCode As String = "008 010"
    ''' <summary>
    ''' Written as the first space-separated token of every chain from GetTabCiaChain.
    ''' </summary>
    Private Const TabCiaReplicationCode As String = "008 011"

    ''' <summary>
    ''' The first pair has no leading separator and each later pair is preceded by Chr(17), so the
    ''' body never starts with a separator.
    ''' </summary>
    Public Shared Function GetTabEstChain(ByVal Company As CLS_HotelCompanyInfo) As String

        Try
            Dim hc As New StringBuilder

            With Company
                hc.Append(String.Format("{0}={1}", "CLAVE", .CveCia))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "DESC", .NomCia))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "TYPTAB", .TypTab))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "ORIEMP", .OriEmp))
                ' OTRO19 and OTRO20 are left out entirely when Nothing or empty, so this chain
                ' holds four to six pairs, while GetTabCiaChain always writes all of its pairs.
                If Not String.IsNullOrEmpty(.Otro19) Then hc.Append(String.Format("{0}{1}={2}", Chr(17), "OTRO19", .Otro19))
                If Not String.IsNullOrEmpty(.Otro20) Then hc.Append(String.Format("{0}{1}={2}", Chr(17), "OTRO20", .Otro20))
                ' Chr(20) closes the body, and NumChars removes it again before summing, so it
                ' never counts toward the checksum.
                hc.Append(Chr(20))
            End With

            ' Produces "008 010 <10-digit checksum> <body>", with the checksum computed over the
            ' same body text that follows it.
            Return String.Format("{0} {1} {2}", TabEstReplicationCode, NumChars(hc.ToString()), hc.ToString())

        Catch ex As Exception
            Dim msg As String = String.Format("HotelCompanyBAL.GetTabEstChain: {0}", ex.Message)
            System.Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same 31 pairs in a fixed order every time, even when values are empty, because
    ''' String.Format renders Nothing as an empty string.
    ''' </summary>
    Public Shared Function GetTabCiaChain(ByVal Company As CLS_HotelCompanyInfo) As String

        Try
            Dim hc As New StringBuilder

            With Company
                hc.Append(String.Format("{0}={1}", "CVECIA73", .CveCia))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "NOMCIA73", .NomCia))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "TYPTAB73", .TypTab))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "CIUDAD73", .Ciudad))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "CODPOS73", .CodPos))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "COLONI73", .Coloni))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "DIRECC73", .Direcc))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "EMAIL_73", .Email))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "ESTADO73", .Estado))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "FAX___73", .Fax))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "PAIS__73", .Pais))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "RAZONS73", .RazonS))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "RFC___73", .RFC))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "TELEFO73", .Telefo))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "FOLCED73", .FolCed))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "CONTA173", .Conta1))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "CONTA273", .Conta2))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "CONTA373", .Conta3))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "PUESC173", .PuesC1))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "PUESC273", .PuesC2))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "PUESC373", .PuesC3))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "EMAIL173", .Email1))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "EMAIL273", .Email2))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "EMAIL373", .Email3))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "EXTC1_73", .ExtC1))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "EXTC2_73", .ExtC2))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "EXTC3_73", .ExtC3))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "TELC1_73", .TelC1))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "TELC2_73", .TelC2))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "TELC3_73", .TelC3))
                hc.Append(String.Format("{0}{1}={2}", Chr(17), "CVSEME73", .CvSeme))
                ' Same terminator as the TabEst chain, which NumChars likewise strips before
                ' summing.
                hc.Append(Chr(20))
            End With

            Return String.Format("{0} {1} {2}", TabCiaReplicationCode, NumChars(hc.ToString()), hc.ToString())

        Catch ex As Exception
            Dim msg As String = String.Format("HotelCompanyBAL.GetTabCiaChain: {0}", ex.Message)
            System.Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Adds up the Asc code of each character of the body after removing Chr(20) and trimming
    ''' spaces at both ends. It then left-pads the sum with zeros to ten digits. For example, the
    ''' body "A=1" gives 65+61+49 = 175, which becomes "0000000175".
    ''' </summary>
    Private Shared Function NumChars(ByVal cDatos1 As String) As String

        Dim cCadena As String
        Dim n As Integer
        Dim sDato As Integer

        ' The terminator must be removed here; otherwise its code (20) would be added to the sum.
        cDatos1 = Replace(cDatos1, Chr(20), "")
        ' The loop bound and each character come from the trimmed text, so spaces at either end of
        ' the body are not counted.
        For n = 1 To Len(Trim(cDatos1))
            sDato = sDato + Asc(Mid(Trim(cDatos1), n, 1))
        Next

        ' Prepending ten zeros and keeping the rightmost ten characters turns 175 into
        ' "0000000175".
        cCadena = Right("0000000000" & sDato, 10)

        Return cCadena

    End Function

    ''' <summary>
    ''' Passes straight through to the data layer, with no logging or wrapping of errors.
    ''' </summary>
    Public Shared Function GetLocalHotelCompanies(ByVal HotelId As Integer) As DataTable

        Return CLS_HotelCompanyDAL.GetLocalHotelCompanies(HotelId)

    End Function
    ''' <summary>
    ''' Replica una companya en la ruta de tarifas que comprende las entidades: Empresa (Hotel)
    ''' </summary>
    ''' <param name="be">El objeto BackEnd para conectarse al servidor destino</param>
    ''' <remarks>Utiliza patron asincrono</remarks>
    Public Shared Async Function UpdateTab_est(ByVal HotelConfig As CLS_HotelInfo, ByVal Company As CLS_HotelCompanyInfo,
                                      ByVal be As BackEndCore.CLS_BackEndMinetra) As Task(Of Boolean)

        ' Shared flow with UpdateTabCia: find the book, look up the row, build the column list,
        ' then update the row or create it.
        Try
            ' The status is set before any remote call and is not reset anywhere in this method.
            HotelConfig.ConnectionStatus = "Replicando..."

            ' Only the first book returned is used; its cve_bloq identifies the book for every
            ' later call.
            Dim libro As Object = Await be.GetBooksAsync("des_bloq like 'F_TAB_EST'")

            ' The string is converted implicitly to Integer, so a non-numeric cve_bloq throws and
            ' is reported by the catch block.
            Dim idLibro As Integer = libro(0)("cve_bloq").ToString()

            ' Single quotes in the key and type are doubled so they stay inside the quoted
            ' literals of the filter.
            Dim fila As Object = Await be.GetBookRowsAsync(idLibro, String.Format("clave = '{0}' and typtab ='{1}'",
                                                                                  Company.CveCia.Replace("'", "''"),
                                                                                  Company.TypTab.Replace("'", "''")), "")

            ' CamposCve is sent empty to both UpdateRowAsync and CreateRowAsync; every column goes
            ' through Campos.
            Dim Campos As New List(Of Hashtable)
            Dim CamposCve As New List(Of Hashtable)



            Campos.Add(be.GetField_HasTable("clave", Company.CveCia, "TEXTO"))
            Campos.Add(be.GetField_HasTable("desc1", Company.NomCia, "TEXTO"))
            Campos.Add(be.GetField_HasTable("typtab", Company.TypTab, "TEXTO"))
            ' OriEmp equal to 1 is written as "true" and any other value as "false", using the
            ' SINO field type.
            Campos.Add(be.GetField_HasTable("oriemp", IIf(Company.OriEmp = 1, "true", "false"), "SINO"))
            Campos.Add(be.GetField_HasTable("otro19", Company.Otro19, "TEXTO"))
            Campos.Add(be.GetField_HasTable("otro20", Company.Otro20, "TEXTO"))

            ' Si la fila ya existe la actualiza
            If Not IsNothing(fila) Then

                ' If several rows match, only the NUM_DOC of the first one is updated.
                Dim numdoc As Integer = fila(0)("NUM_DOC").ToString()
                Return Await be.UpdateRowAsync(idLibro, numdoc, Campos, CamposCve)
                ' En caso de que sea nuevo crea la fila
            Else

                Dim id As Integer = Await be.CreateRowAsync(idLibro, Campos, CamposCve)

                ' A returned id of zero is reported as failure; any other id counts as success.
                Return id <> 0
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("HotelCompanyBAL.UpdateTab_est: {0}", ex.Message)
            System.Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same flow as UpdateTab_est against the F_TABCIA73 book. The row lookup also
    ''' requires status73 = 'A', so an existing row with any other status is not matched and a new
    ''' row is created.
    ''' </summary>
    Public Shared Async Function UpdateTabCia(ByVal HotelConfig As CLS_HotelInfo, ByVal Company As CLS_HotelCompanyInfo,
                                      ByVal be As BackEndCore.CLS_BackEndMinetra) As Task(Of Boolean)

        Try
            HotelConfig.ConnectionStatus = "Replicando..."

            Dim libro As Object = Await be.GetBooksAsync("des_bloq like 'F_TABCIA73'")

            Dim idLibro As Integer = libro(0)("cve_bloq").ToString()

            ' The filter on status73 = 'A' matches the value written to status73 below, so a row
            ' saved here is found again on the next run.
            Dim fila As Object = Await be.GetBookRowsAsync(idLibro, String.Format("cvecia73 = '{0}' and typtab73 ='{1}' and status73 = 'A'",
                                                                                  Company.CveCia.Replace("'", "''"),
                                                                                  Company.TypTab.Replace("'", "''")), "")

            Dim Campos As New List(Of Hashtable)
            Dim CamposCve As New List(Of Hashtable)



            Campos.Add(be.GetField_HasTable("cvecia73", Company.CveCia, "TEXTO"))
            Campos.Add(be.GetField_HasTable("nomcia73", Company.NomCia, "TEXTO"))
            Campos.Add(be.GetField_HasTable("typtab73", Company.TypTab, "TEXTO"))

            Campos.Add(be.GetField_HasTable("ciudad73", Company.Ciudad, "TEXTO"))
            Campos.Add(be.GetField_HasTable("codpos73", Company.CodPos, "TEXTO"))
            Campos.Add(be.GetField_HasTable("coloni73", Company.Coloni, "TEXTO"))
            Campos.Add(be.GetField_HasTable("direcc73", Company.Direcc, "TEXTO"))
            Campos.Add(be.GetField_HasTable("email_73", Company.Email, "TEXTO"))
            Campos.Add(be.GetField_HasTable("estado73", Company.Estado, "TEXTO"))
            Campos.Add(be.GetField_HasTable("fax___73", Company.Fax, "TEXTO"))
            Campos.Add(be.GetField_HasTable("pais__73", Company.Pais, "TEXTO"))
            Campos.Add(be.GetField_HasTable("razons73", Company.RazonS, "TEXTO"))
            Campos.Add(be.GetField_HasTable("rfc___73", Company.RFC, "TEXTO"))
            Campos.Add(be.GetField_HasTable("telefo73", Company.Telefo, "TEXTO"))
            Campos.Add(be.GetField_HasTable("folced73", Company.FolCed, "TEXTO"))
            Campos.Add(be.GetField_HasTable("conta173", Company.Conta1, "TEXTO"))
            Campos.Add(be.GetField_HasTable("conta273", Company.Conta2, "TEXTO"))
            Campos.Add(be.GetField_HasTable("conta373", Company.Conta3, "TEXTO"))
            Campos.Add(be.GetField_HasTable("puesc173", Company.PuesC1, "TEXTO"))
            Campos.Add(be.GetField_HasTable("puesc273", Company.PuesC2, "TEXTO"))
            Campos.Add(be.GetField_HasTable("puesc373", Company.PuesC3, "TEXTO"))
            Campos.Add(be.GetField_HasTable("email173", Company.Email1, "TEXTO"))
            Campos.Add(be.GetField_HasTable("email273", Company.Email2, "TEXTO"))
            Campos.Add(be.GetField_HasTable("email373", Company.Email3, "TEXTO"))
            Campos.Add(be.GetField_HasTable("extc1_73", Company.ExtC1, "TEXTO"))
            Campos.Add(be.GetField_HasTable("extc2_73", Company.ExtC2, "TEXTO"))
            Campos.Add(be.GetField_HasTable("extc3_73", Company.ExtC3, "TEXTO"))
            Campos.Add(be.GetField_HasTable("telc1_73", Company.TelC1, "TEXTO"))
            Campos.Add(be.GetField_HasTable("telc2_73", Company.TelC2, "TEXTO"))
            Campos.Add(be.GetField_HasTable("telc3_73", Company.TelC3, "TEXTO"))
            Campos.Add(be.GetField_HasTable("cvseme73", Company.CvSeme, "TEXTO"))
            ' The status is always written as "A" on both update and create, which keeps the row
            ' visible to the lookup filter above.
            Campos.Add(be.GetField_HasTable("status73", "A", "TEXTO"))


            ' Si la fila ya existe la actualiza
            If Not IsNothing(fila) Then

                ' When several active rows match, only the first one's NUM_DOC is updated.
                Dim numdoc As Integer = fila(0)("NUM_DOC").ToString()
                Return Await be.UpdateRowAsync(idLibro, numdoc, Campos, CamposCve)
                ' En caso de que sea nuevo crea la fila
            Else

                Dim id As Integer = Await be.CreateRowAsync(idLibro, Campos, CamposCve)

                ' As in UpdateTab_est, success means the backend returned a nonzero row id.
                Return id <> 0
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("HotelCompanyBAL.UpdateTabCia: {0}", ex.Message)
            System.Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
End Class

End Namespace
