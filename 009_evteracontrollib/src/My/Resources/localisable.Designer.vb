Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class localisable
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("evtera.control.lib.localisable", GetType(localisable).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property CustomAlert_Missing_Imagery_Message() As String
            Get
                Return ResourceManager.GetString("CustomAlert_Missing_Imagery_Message", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PanicButton_NoLicenceState_Tooltip() As String
            Get
                Return ResourceManager.GetString("PanicButton_NoLicenceState_Tooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PanicButton_LicenceExpired_Tooltip() As String
            Get
                Return ResourceManager.GetString("PanicButton_LicenceExpired_Tooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PanicButton_ReceiveOnly_Tooltip() As String
            Get
                Return ResourceManager.GetString("PanicButton_ReceiveOnly_Tooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PanicButton_DownState_NoColleagues_Tooltip() As String
            Get
                Return ResourceManager.GetString("PanicButton_DownState_NoColleagues_Tooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PanicButton_DownState_Tooltip() As String
            Get
                Return ResourceManager.GetString("PanicButton_DownState_Tooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PanicButton_AttendingState_Tooltip() As String
            Get
                Return ResourceManager.GetString("PanicButton_AttendingState_Tooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PanicButton_NoColleagues_Tooltip() As String
            Get
                Return ResourceManager.GetString("PanicButton_NoColleagues_Tooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PanicButton_UpState_Tooltip() As String
            Get
                Return ResourceManager.GetString("PanicButton_UpState_Tooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_TextWhenAlert_Raised() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_TextWhenAlert_Raised", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_HeadlineTextWhenAlert_Raised() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_HeadlineTextWhenAlert_Raised", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_TimelineWhenAlert_AssistanceRequested() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_TimelineWhenAlert_AssistanceRequested", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_TimelineWhenAlert_Reclassified() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_TimelineWhenAlert_Reclassified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Text_Raised() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Text_Raised", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_HeadlineText_Raised() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_HeadlineText_Raised", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Timeline_AssistanceRequested() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Timeline_AssistanceRequested", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Timeline_Reclassified() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Timeline_Reclassified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Text_Cancelled() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Text_Cancelled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_HeadlineText_Cancelled() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_HeadlineText_Cancelled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Timeline_Cancelled() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Timeline_Cancelled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Timeline_AbbreviationForSecond() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Timeline_AbbreviationForSecond", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Timeline_AbbreviationForMinute() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Timeline_AbbreviationForMinute", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Timeline_AbbreviationForHour() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Timeline_AbbreviationForHour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_HeadlineText_You_Responded() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_HeadlineText_You_Responded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_HeadlineText_You_Plus_One_Responded() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_HeadlineText_You_Plus_One_Responded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_HeadlineText_You_Plus_Others_Responded() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_HeadlineText_You_Plus_Others_Responded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Text_You_Responded() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Text_You_Responded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_HeadlineText_Others_Responded() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_HeadlineText_Others_Responded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Text_Others_Responded() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Text_Others_Responded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Timeline_Responded_Phrase_You() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Timeline_Responded_Phrase_You", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_Timeline_Responded() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_Timeline_Responded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_ColleagueCount_IsZero_Text() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_ColleagueCount_IsZero_Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_ColleagueCount_GtZero_Text() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_ColleagueCount_GtZero_Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_FormClosing_AreYouSure_Message_Text() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_FormClosing_AreYouSure_Message_Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_FormClosing_AreYouSureWhenAlert_Message_Text() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_FormClosing_AreYouSureWhenAlert_Message_Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReportEmergencyForm_FormClosing_AreYouSure_Message_Caption() As String
            Get
                Return ResourceManager.GetString("ReportEmergencyForm_FormClosing_AreYouSure_Message_Caption", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
