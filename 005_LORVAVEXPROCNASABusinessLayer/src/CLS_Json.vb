Imports Newtonsoft.Json

Public Class CLS_Json
    ''' <summary>
    ''' Both methods use Json.NET's default settings; DeserializeObject returns Object, so callers
    ''' cast the result to TargetType.
    ''' </summary>
    Public Shared Function SerializeObject(Value As Object) As String
        Return JsonConvert.SerializeObject(Value)
    End Function

    Public Shared Function DeserializeObject(Json As String, TargetType As Type) As Object
        Return JsonConvert.DeserializeObject(Json, TargetType)
    End Function
End Class
