Namespace Hardware
    Friend Class PacDriveSDK
        Inherits PacDrive

        Private Shared _instance As PacDriveSDK = Nothing
        Private Sub New()
            MyBase.New(Nothing) 'Deliberately pass no callback here - calls found in other app!
        End Sub

        ''' <summary>
        ''' Creates and initializes the shared instance on first call. Later calls return that same
        ''' instance.
        ''' </summary>
        Public Shared Function GetInstance() As PacDriveSDK
            If _instance Is Nothing Then
                _instance = New PacDriveSDK()
                _instance.Initialize()
            End If
            Return _instance
        End Function
    End Class
End Namespace
