Namespace LocationSense
    ''' <summary>
    ''' The Location Sense objects are modules that provide a location sense for our application.  
    ''' Which may well modify the client behaviours.
    ''' </summary>
    Public Interface ISensor
        ''' <summary>
        ''' Once Setup, a Sensor will inform the client of its presence;
        ''' </summary>
        Event EvidenceDetected As EventHandler(Of EventArgs)
        ''' <summary>
        ''' Before setup, the name of the sensor is not significant, effectively, the 
        ''' setup process is responsible for setting a unique name.
        ''' </summary>
        ReadOnly Property Name As String
        ''' <summary>
        ''' This property signals the number of units a detector will fire.  A zero or negative number
        ''' will never fire.  The specifics are highly dependent on the implementations and requirements.  
        ''' Normally, the default is set high enough such that in any number of enumerators.Length =O(1), ensures 
        ''' IncrementEvidenceBy * enumerator.length > MMC.Recognise_BAN_Threshold.
        ''' The recommended default is 2 with a threshold of 4.  This signals that any two enumerators firing
        ''' ensures that the MMC Learning algorithms recognises it.  
        ''' </summary>
        ''' <returns></returns>
        Property IncrementEvidenceBy As Integer
        ''' <summary>
        ''' Applies settings to the device and attempts to both detect it and read the 
        ''' initial state from the device.  
        ''' </summary>
        ''' <param name="params"></param>
        Sub Setup(ByVal params As Dictionary(Of String, String))
        ''' <summary>
        ''' Halts the device delivering evidence of its potential sense device
        ''' if, for any reason, its EvidenceDetected event is trappable and the client
        ''' is required to avoid receiving events about the device temporarily.
        ''' </summary>
        ''' <remarks>If the device is already paused, this has no effect</remarks>
        Sub Pause()

        ''' <summary>
        ''' Starts Delivering events again.
        ''' </summary>
        ''' <remarks>If the device was not already paused this has no effect</remarks>
        Sub [Resume]()
        ''' <summary>
        ''' Cleans up all resources in use and essentially destructs the device.
        ''' </summary>
        Sub Teardown()
    End Interface
End Namespace
