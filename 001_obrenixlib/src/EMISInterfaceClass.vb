''' <summary>
''' Two classes hold fixed COM identifiers for two versions of a patient access component, each
''' exposing a ProgID constant and GUID class identifiers through shared read-only properties over
''' private shared fields. The second class has its own ProgID and GUIDs but no web identifier, so
''' callers choose the version by which class they read.
''' </summary>
Public Class EMISAPI

    Public Const ProgID As String = "EM_PACC.PatientAccess"
    Private Shared _LV_CLSID As Guid = New Guid("{368003BD-C400-4603-9788-0A8FA0230FB5}")
    Private Shared _PCS_CLSID As Guid = New Guid("{4B55F8DE-BE90-4EA5-B5D8-AC505FF304AD}")
    Private Shared _Web_CLSID As Guid = New Guid("{F2219670-C9C4-4853-A82F-C95F71BF5F0F}")
    Public Shared ReadOnly Property LVCLSID() As Guid
        Get
            Return _LV_CLSID
        End Get
    End Property
    Public Shared ReadOnly Property PCSCLSID() As Guid
        Get
            Return _PCS_CLSID
        End Get
    End Property
    Public Shared ReadOnly Property WebCLSID() As Guid
        Get
            Return _Web_CLSID
        End Get
    End Property
End Class

Public Class EMISAPIv3_0

    ''' <summary>
    ''' Differs from EMISAPI.ProgID, so each class names its own version of the component.
    ''' </summary>
    Public Const ProgID As String = "EM_PACC.PatientAccess_20100519"
    Private Shared _LV_CLSID As Guid = New Guid("{C1376129-9075-46BD-B734-BAC9C46A0145}")
    Private Shared _PCS_CLSID As Guid = New Guid("{4FC285E0-6BFF-4F71-BF11-B7E022C44228}")
    Public Shared ReadOnly Property LVCLSID() As Guid
        Get
            Return _LV_CLSID
        End Get
    End Property
    Public Shared ReadOnly Property PCSCLSID() As Guid
        Get
            Return _PCS_CLSID
        End Get
    End Property
    Public Shared ReadOnly Property WebCLSID() As Guid
        Get
            ' Every read throws, so version-switching code must not request this identifier from
            ' this class.
            Throw New System.NotImplementedException("Not implemented until EMIS include v3 appointment methods in EMISWeb")
        End Get
    End Property
End Class
