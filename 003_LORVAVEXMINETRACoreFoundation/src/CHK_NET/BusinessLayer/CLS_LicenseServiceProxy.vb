Imports System.Net
Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Namespace CHK_NET.BusinessLayer
    ''' <summary>
    ''' Cliente HTTP del servicio de licencias (GLOBAL.CONFIG.LicenseServiceUrl); una solicitud rechazada lanza excepción.
    ''' </summary>
    Public Class CLS_LicenseServiceProxy
        Public Sub LicenseServiceActive()
            Try
                Request("active")
            Catch ex As Exception
                Throw New Exception("CLS_LicenseServiceProxy.LicenseServiceActive: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' El proyecto que la licencia autoriza (XML de CLS_ProjectInfo).
        ''' </summary>
        Public Function GetProject(ByVal IdProject As Integer) As CLS_ProjectInfo
            Try
                Return New XmlSerializer(GetType(CLS_ProjectInfo)).Deserialize(New StringReader(Request("projects/" & IdProject)))
            Catch ex As Exception
                Throw New Exception("CLS_LicenseServiceProxy.GetProject: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sólo por HTTP: otra dirección (una carpeta, un archivo) se rechaza como una negativa del servicio.
        ''' </summary>
        Private Function Request(ByVal Path As String) As String
            Dim Address As Uri = Nothing
            If Not Uri.TryCreate(LORVAVEX.PROCNASA.GLOBAL.CONFIG.LicenseServiceUrl.TrimEnd("/"c) & "/" & Path, UriKind.Absolute, Address) OrElse
                (Address.Scheme <> Uri.UriSchemeHttp AndAlso Address.Scheme <> Uri.UriSchemeHttps) Then
                Throw New Exception("El servicio de licencias debe estar en una dirección http o https.")
            End If
            Using Client As New WebClient
                Return Client.DownloadString(Address)
            End Using
        End Function
    End Class
End Namespace
