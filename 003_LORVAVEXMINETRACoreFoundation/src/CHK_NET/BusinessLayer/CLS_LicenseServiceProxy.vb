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

        Private Function Request(ByVal Path As String) As String
            Using Client As New WebClient
                Return Client.DownloadString(LORVAVEX.PROCNASA.GLOBAL.CONFIG.LicenseServiceUrl.TrimEnd("/"c) & "/" & Path)
            End Using
        End Function
    End Class
End Namespace
