''' <summary>
''' Platform mend: Type.GetTypeFromProgID throws NotImplementedException ("Unmanaged activation is
''' not supported") under Mono. There, VB CreateObject finds the class that carries the ProgId
''' attribute; with none, the ProgID counts as not registered, as GetTypeFromProgID(progID, False)
''' reports it on Windows, where the call is unchanged.
''' </summary>
Module ProgIds
    Function GetTypeFromProgID(ByVal progID As String, ByVal throwOnError As Boolean) As Type
        Try
            Return Type.GetTypeFromProgID(progID, throwOnError)
        Catch ex As NotImplementedException
            Try
                Return CreateObject(progID).GetType()
            Catch When Not throwOnError
                Return Nothing
            End Try
        End Try
    End Function
End Module
