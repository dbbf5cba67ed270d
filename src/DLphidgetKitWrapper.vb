Public Class DLphidgetKitWrapper
    Public Structure DLsvc_PhidgetType
        Public ProdCode As String
        Public ProdDesc As String
        Public ProdMath As String
        Public ProdUnits As String
        Public ProdRatiometric As Boolean
        Public currPrettyVal As String
        Public currSensorVal As Integer

    End Structure


    'PHIDGET KIT ASSOCIATED VARIABLES
    Private DLsvc_PhidgetKit As Phidgets.InterfaceKit         'The Phidget Interface Board 8_8_8 object - use with events for input changes, outputs are assigned to plug-ins
    Public DLphidgetWrapper_PhidgetsConnected As Boolean = False          'if True, phidget Analog Sensors are connected and Value are ready to be read
    Public DLphidgetWrapper_AnalogInputCount As Integer = 0               '# of Analog Sensors plugged into the Phidget Interface Kit
    Public DLphidgetWrapper_DigitalInputCount As Integer = 0
    Public DLphidgetWrapper_DigitalOutputCount As Integer = 0

    Public DLphidgetWrapper_AnalogInputArray(31) As DLsvc_PhidgetType     'Array of all Analog InputSensors - if 0 then no serial Analog Input sensor connected
    Public DLphidgetWrapper_DigitalInputArray(31) As Boolean                  'Array of all Digital Input Sensors--True=Switch Closed
    Public DLphidgetWrapper_DigitalOutputArray(31) As Boolean                 'True = interface kit relay is Closed

    Public Event PhidgetsValueChanged_AnalogIn(sensorIdx As Integer, sensorValue As Integer)
    Public Event PhidgetsValueChanged_DigitalIn(sensorIdx As Integer, sensorValue As Boolean)
    Public Event PhidgetsValueChanged_DigitalOut(sensorIdx As Integer, sensorValue As Boolean)


    Public Event Phidgets_KitConnected()
    Public Event Phidgets_KitDisconnected()

    Public Sub Phidgets_GetAnalogInputTypeArrays(ByRef prodID() As String,
                                                ByRef prodDesc() As String,
                                                ByRef prodMath() As String,
                                                ByRef prodUnits() As String,
                                                ByRef prodCount As Integer)

        ReDim prodID(100)
        ReDim prodDesc(100)
        ReDim prodMath(100)
        ReDim prodUnits(100)
        Dim jj As Integer = 0

        prodID(jj) = "1101"
        prodDesc(jj) = "IR Distance Adapter 4-30 cm"
        prodMath(jj) = "2076 / (%sensorval% - 11)"
        prodUnits(jj) = "cm"
        jj = jj + 1
        prodID(jj) = "1101"
        prodDesc(jj) = "IR Distance Adapter 10-80 cm"
        prodMath(jj) = "4800 / (%sensorval% - 20)"
        prodUnits(jj) = "cm"
        jj = jj + 1
        prodID(jj) = "1101"
        prodDesc(jj) = "IR Distance Adapter 20-150 cm"
        prodMath(jj) = "9462 / (%sensorval% - 16.92)"
        prodUnits(jj) = "cm"
        jj = jj + 1
        prodID(jj) = "1101"
        prodDesc(jj) = "IR Distance Adapter 10-80 cm"
        prodMath(jj) = "4800 / (%sensorval% - 20)"
        prodUnits(jj) = "cm"
        jj = jj + 1
        prodID(jj) = "1102"
        prodDesc(jj) = "IR Reflective Sensor 5 mm"
        prodMath(jj) = "(%sensorval% < 400)"
        prodUnits(jj) = ""
        jj = jj + 1
        prodID(jj) = "1103"
        prodDesc(jj) = "IR Reflective Sensor 10 cm"
        prodMath(jj) = "(%sensorval% < 100)"
        prodUnits(jj) = ""
        jj = jj + 1
        prodID(jj) = "1104"
        prodDesc(jj) = "Vibration Sensor"
        prodMath(jj) = "%sensorval%"
        prodUnits(jj) = ""
        jj = jj + 1
        prodID(jj) = "1105"
        prodDesc(jj) = "Light Sensor"
        prodMath(jj) = "%sensorval%"
        prodUnits(jj) = ""
        jj = jj + 1
        prodID(jj) = "1106"
        prodDesc(jj) = "Force Sensor"
        prodMath(jj) = "%sensorval%"
        prodUnits(jj) = ""
        jj = jj + 1
        prodID(jj) = "1107"
        prodDesc(jj) = "Humidity Sensor"
        prodMath(jj) = "((%sensorval% * 0.1906) - 40.2)"
        prodUnits(jj) = "%"
        jj = jj + 1
        prodID(jj) = "1108"
        prodDesc(jj) = "Magnetic Sensor"
        prodMath(jj) = "(500 - %sensorval%)"
        prodUnits(jj) = "Gauss"
        jj = jj + 1
        prodID(jj) = "1109"
        prodDesc(jj) = "Rotation Sensor"
        prodMath(jj) = "(%sensorval% / 10)"
        prodUnits(jj) = "%"
        jj = jj + 1
        prodID(jj) = "1110"
        prodDesc(jj) = "Touch Sensor"
        prodMath(jj) = "(%sensorval% = 0)"
        prodUnits(jj) = ""
        jj = jj + 1
        prodID(jj) = "1111"
        prodDesc(jj) = "Motion Sensor"
        prodMath(jj) = "((%sensorval% < 400) OR (%sensorval% > 600))"
        prodUnits(jj) = ""
        jj = jj + 1
        prodID(jj) = "1112"
        prodDesc(jj) = "Slider Sensor"
        prodMath(jj) = "(%sensorval% / 10)"
        prodUnits(jj) = "%"
        jj = jj + 1
        prodID(jj) = "1113"
        prodDesc(jj) = "Mini Josystick Sensor X"
        prodMath(jj) = "((%sensorval% - 500) / 10)"
        prodUnits(jj) = "%"
        jj = jj + 1
        prodID(jj) = "1113"
        prodDesc(jj) = "Mini Josystick Sensor Y"
        prodMath(jj) = "((%sensorval% - 500) / 10)"
        prodUnits(jj) = "%"
        jj = jj + 1
        prodID(jj) = "1115"
        prodDesc(jj) = "Pressure Sensor"
        prodMath(jj) = "((%sensorval% / 4) + 10)"
        prodUnits(jj) = "kPa"
        jj = jj + 1
        prodID(jj) = "1116"
        prodDesc(jj) = "Multi-Turn Rotation Sensor"
        prodMath(jj) = "(%sensorval% / 10)"
        prodUnits(jj) = "%"
        jj = jj + 1
        prodID(jj) = "1117"
        prodDesc(jj) = "Voltage Sensor"
        prodMath(jj) = "((%sensorval% * 0.06) - 30)"
        prodUnits(jj) = "Volts"
        jj = jj + 1
        prodID(jj) = "1118"
        prodDesc(jj) = "50Amp Current Sensor AC"
        prodMath(jj) = "(%sensorval% * 0.06938)"
        prodUnits(jj) = "Amps"
        jj = jj + 1
        prodID(jj) = "1118"
        prodDesc(jj) = "50Amp Current Sensor DC"
        prodMath(jj) = "((%sensorval% / 8) - 62.5)"
        prodUnits(jj) = "Amps"
        jj = jj + 1
        prodID(jj) = "1119"
        prodDesc(jj) = "20Amp Current Sensor AC"
        prodMath(jj) = "(%sensorval% * 0.02775)"
        prodUnits(jj) = "Amps"
        jj = jj + 1
        prodID(jj) = "1119"
        prodDesc(jj) = "20Amp Current Sensor DC"
        prodMath(jj) = "((%sensorval% / 20) - 25)"
        prodUnits(jj) = "Amps"
        jj = jj + 1
        prodID(jj) = "1120"
        prodDesc(jj) = "FlexiForce Adapter Board 0-1 lbs"
        prodMath(jj) = "(%sensorval% / 461)"
        prodUnits(jj) = "lbs"
        jj = jj + 1
        prodID(jj) = "1120"
        prodDesc(jj) = "FlexiForce Adapter Board 0-25 lbs"
        prodMath(jj) = "(%sensorval% / 25.71)"
        prodUnits(jj) = "lbs"
        jj = jj + 1
        prodID(jj) = "1120"
        prodDesc(jj) = "FlexiForce Adapter Board 0-100 lbs"
        prodMath(jj) = "(%sensorval% / 9.09)"
        prodUnits(jj) = "lbs"
        jj = jj + 1
        prodID(jj) = "1121"
        prodDesc(jj) = "Voltage Divider"
        prodMath(jj) = "(%sensorval% * 5)"
        prodUnits(jj) = "mV"
        jj = jj + 1
        prodID(jj) = "1122"
        prodDesc(jj) = "30Amp Current Sensor AC"
        prodMath(jj) = "(%sensorval% * 0.04204)"
        prodUnits(jj) = "Amps"
        jj = jj + 1
        prodID(jj) = "1122"
        prodDesc(jj) = "30Amp Current Sensor DC"
        prodMath(jj) = "((%sensorval% / 13.2) - 37.8787)"
        prodUnits(jj) = "Amps"
        jj = jj + 1
        prodID(jj) = "1123"
        prodDesc(jj) = "Precision Voltage Sensor"
        prodMath(jj) = "((%sensorval% * 0.06) - 30)"
        prodUnits(jj) = "Volts"
        jj = jj + 1
        prodID(jj) = "1124"
        prodDesc(jj) = "Precision Temperature Sensor"
        prodMath(jj) = "((%sensorval% * 0.2222) - 61.111)"
        prodUnits(jj) = "°C"
        jj = jj + 1
        prodID(jj) = "1125"
        prodDesc(jj) = "Humidity Temperature Sensor [H]"
        prodMath(jj) = "((%sensorval% * 0.1906) - 40.2)"
        prodUnits(jj) = "%"
        jj = jj + 1
        prodID(jj) = "1125"
        prodDesc(jj) = "Humidity Temperature Sensor [T]"
        prodMath(jj) = "((%sensorval% * 0.22222) - 61.11)"
        prodUnits(jj) = "°C"
        jj = jj + 1
        prodID(jj) = "1126"
        prodDesc(jj) = "Differential Gas Pressur Sensor"
        prodMath(jj) = "((%sensorval% / 18) - 27.7777)"
        prodUnits(jj) = "kPa"
        jj = jj + 1
        prodID(jj) = "1127"
        prodDesc(jj) = "Precision Light Sensor"
        prodMath(jj) = "%sensorval%"
        prodUnits(jj) = "Lux"
        jj = jj + 1
        prodID(jj) = "1128"
        prodDesc(jj) = "Sonar Sensor"
        prodMath(jj) = "(%sensorval% * 1.296)"
        prodUnits(jj) = "cm"
        jj = jj + 1
        prodID(jj) = "1129"
        prodDesc(jj) = "Touch Sensor"
        prodMath(jj) = "(%sensorval% = 1000)"
        prodUnits(jj) = ""
        jj = jj + 1
        prodID(jj) = "1130"
        prodDesc(jj) = "pH Adapter Board [PH]"
        prodMath(jj) = "((%sensorval% * 0.0178) - 1.889)"
        prodUnits(jj) = "pH"
        jj = jj + 1
        prodID(jj) = "1130"
        prodDesc(jj) = "pH Adapter Board [ORP]"
        prodMath(jj) = "((2.5 - (%sensorval% / 200)) / 1.037)"
        prodUnits(jj) = "ORP"
        jj = jj + 1
        prodID(jj) = "1132"
        prodDesc(jj) = "4-20 mA Adapter"
        prodMath(jj) = "(%sensorval% / 45)"
        prodUnits(jj) = "mA"
        jj = jj + 1
        prodID(jj) = "1135"
        prodDesc(jj) = "Precision Voltage Sensor"
        prodMath(jj) = "((%sensorval% / 13.62) - 36.7107)"
        prodUnits(jj) = "Vdif"
        jj = jj + 1
        prodCount = jj

        ReDim Preserve prodID(prodCount - 1)
        ReDim Preserve prodDesc(prodCount - 1)
        ReDim Preserve prodMath(prodCount - 1)
        ReDim Preserve prodUnits(prodCount - 1)

    End Sub
    'This method is called to see if the Phidget software has been installed.
    Public Function Phidgets_IsInstalled() As Boolean
        Dim retVal As Boolean = False
        'Check if the folder containing the Phidget installation exists in Program Files, Program Files (x86) folder.
        retVal = System.IO.Directory.Exists("C:\Program Files\Phidgets")
        If Not retVal Then
            retVal = System.IO.Directory.Exists("C:\Program Files (x86)\Phidgets")
        End If
        Return retVal
    End Function

    'PHIDGET EVENT-DRIVEN METHODS
    Private Sub Phidgets_Handler_DigitalInputChanged(sender As Object, e As Phidgets.Events.InputChangeEventArgs)
        'Note this event handler code must not manipulate the UI form directly, see https://www.phidgets.com/docs/Language_-_NET
        Dim mIdx As Integer = e.Index              'event returns the index of the digital input
        Dim stVal As Boolean = e.Value               'true/False if switch is ON/OFF
        DLphidgetWrapper_DigitalInputArray(mIdx) = stVal
        RaiseEvent PhidgetsValueChanged_DigitalIn(mIdx, stVal)       'trigger the event to parent program

    End Sub


    Private Sub Phidgets_Handler_DigitalOutputChanged(sender As Object, e As Phidgets.Events.OutputChangeEventArgs)
        'Note this event handler code must not manipulate the UI form directly, see https://www.phidgets.com/docs/Language_-_NET
        Dim mIdx As Integer = e.Index              'event returns the index of the digital output
        Dim stVal As Boolean = e.Value               'true/False if output is ON/OFF
        DLphidgetWrapper_DigitalOutputArray(mIdx) = stVal
        RaiseEvent PhidgetsValueChanged_DigitalOut(mIdx, stVal)       'trigger the event to parent program

    End Sub
    Private Sub Phidgets_Handler_AnalogInputChanged(sender As Object, e As Phidgets.Events.SensorChangeEventArgs)
        'Note this event handler code must not manipulate the UI form directly, see https://www.phidgets.com/docs/Language_-_NET
        'Variable mIdx is which sensor is being read.
        Dim mIdx As Integer = e.Index              'event returns the index of the analog input
        Dim stVal As Integer = e.Value               'raw sensor value
        'note - this event when parent object reads it - analog value will be current:
        DLphidgetWrapper_AnalogInputArray(mIdx).currSensorVal = stVal
        RaiseEvent PhidgetsValueChanged_AnalogIn(mIdx, stVal)       'trigger the event to parent program

    End Sub

    Private Sub Phidgets_Handler_KitAttached(sender As Object, e As Phidgets.Events.AttachEventArgs)
        Phidgets_Connect()
        RaiseEvent Phidgets_KitConnected()          'trigger the event to parent program
    End Sub

    Private Sub Phidgets_Handler_KitDetached(sender As Object, e As Phidgets.Events.DetachEventArgs)
        'clear out all elements of the analog sensor array objects
        For jj As Integer = 0 To (DLphidgetWrapper_AnalogInputArray.Length - 1)
            DLphidgetWrapper_AnalogInputArray(jj).currSensorVal = (-1)
        Next
        For jj As Integer = 0 To (DLphidgetWrapper_DigitalInputArray.Length - 1)
            DLphidgetWrapper_DigitalInputArray(jj) = False
        Next
        For jj As Integer = 0 To (DLphidgetWrapper_DigitalOutputArray.Length - 1)
            DLphidgetWrapper_DigitalOutputArray(jj) = False
        Next
        DLphidgetWrapper_PhidgetsConnected = False
        RaiseEvent Phidgets_KitDisconnected()          'trigger the event to parent program
    End Sub


    Public Function Phidgets_Connect() As Boolean
        If Not Phidgets_IsInstalled() Then Return False
        Dim retVal As Boolean = False
        Try
            If IsNothing(DLsvc_PhidgetKit) Then         'only create a new object of it doesn't exist
                DLsvc_PhidgetKit = New Phidgets.InterfaceKit

                ' Add eventhandlers for Analog, Digital and Switch Inputs
                AddHandler DLsvc_PhidgetKit.SensorChange, AddressOf Phidgets_Handler_AnalogInputChanged
                AddHandler DLsvc_PhidgetKit.InputChange, AddressOf Phidgets_Handler_DigitalInputChanged
                AddHandler DLsvc_PhidgetKit.OutputChange, AddressOf Phidgets_Handler_DigitalOutputChanged

                AddHandler DLsvc_PhidgetKit.Attach, AddressOf Phidgets_Handler_KitAttached
                AddHandler DLsvc_PhidgetKit.Detach, AddressOf Phidgets_Handler_KitDetached

            End If
            DLsvc_PhidgetKit.open()         'open the Interface kit for communication
            Dim sensorColl As Phidgets.InterfaceKitAnalogSensorCollection = DLsvc_PhidgetKit.sensors
            DLphidgetWrapper_AnalogInputCount = sensorColl.Count

            Dim inputPinColl As Phidgets.InterfaceKitDigitalInputCollection = DLsvc_PhidgetKit.inputs
            DLphidgetWrapper_DigitalInputCount = inputPinColl.Count

            Dim outputPinColl As Phidgets.InterfaceKitDigitalOutputCollection = DLsvc_PhidgetKit.outputs
            DLphidgetWrapper_DigitalOutputCount = outputPinColl.Count

            retVal = DLsvc_PhidgetKit.Attached

            'check to see that one of these sensor arrays have a count > 0 ; try to connect
            If (sensorColl.Count + inputPinColl.Count + outputPinColl.Count) = 0 Then
                DLphidgetWrapper_PhidgetsConnected = False
                Return retVal
            Else
                DLphidgetWrapper_PhidgetsConnected = True
            End If

        Catch exPhidConnect As Exception
            'do nothing
        End Try
        Return retVal
    End Function
    Public Sub Phidgets_Disconnect()
        If Not Phidgets_IsInstalled() Then Exit Sub

        If Not IsNothing(DLsvc_PhidgetKit) Then
            Try
                DLsvc_PhidgetKit.close()

            Catch ex As Exception
                'do nothing
            End Try
        End If
        DLphidgetWrapper_PhidgetsConnected = False

    End Sub

    Public Function Phidgets_IsKitOpen() As Boolean
        If Not Phidgets_IsInstalled() Then Return False
        Dim retVal As Boolean = False
        If Not IsNothing(DLsvc_PhidgetKit) Then         'attempt to read only if kit is defined
            If DLsvc_PhidgetKit.Attached Then
                retVal = True
            End If
        End If
        Return retVal
    End Function

    Public Function Phidgets_GetAnalogSensorValueArray(ByRef valArray() As Double, ByRef valCount As Integer) As Boolean
        If Not Phidgets_IsKitOpen() Then
            ReDim valArray(0)
            Return False
        End If
        Dim sensorColl As Phidgets.InterfaceKitAnalogSensorCollection = DLsvc_PhidgetKit.sensors
        valCount = sensorColl.Count
        If valCount < 1 Then                'if no sensors present - just redim to 1 and exit immediately
            ReDim valArray(0)
            Return True
        End If
        ReDim valArray(sensorColl.Count - 1)                 'resize if sensors are present

        For jj As Integer = 0 To sensorColl.Count - 1                  'for each sensor - look and see if sensor is present
            valArray(jj) = sensorColl(jj).Value
        Next

        Return True

    End Function

    Public Function Phidgets_GetDigitalSensorValueArray(ByRef valArray() As Boolean, ByRef valCount As Integer) As Boolean
        If Not Phidgets_IsKitOpen() Then
            ReDim valArray(0)
            Return False
        End If
        Dim switchSensorColl As Phidgets.InterfaceKitDigitalInputCollection = DLsvc_PhidgetKit.inputs
        valCount = switchSensorColl.Count
        If valCount < 1 Then                'if no sensors present - just redim to 1 and exit immediately
            ReDim valArray(0)
            Return True
        End If
        ReDim valArray(switchSensorColl.Count - 1)                 'resize if sensors are present

        For jj As Integer = 0 To switchSensorColl.Count - 1                  'for each sensor - look and see if sensor is present
            valArray(jj) = switchSensorColl(jj)
        Next
        Return True
    End Function


    'method to set a digital switch status
    Public Function Phidgets_SetDigitalSensorValue(ByVal digitalOutIdx As Integer, ByVal digitalState As Boolean) As Boolean
        If Not Phidgets_IsInstalled() Then Return False
        If Not Phidgets_IsKitOpen() Then Return False
        Dim digitalSensorColl As Phidgets.InterfaceKitDigitalOutputCollection = DLsvc_PhidgetKit.outputs
        Dim nRelays As Integer = digitalSensorColl.Count
        If nRelays < 1 Then Return False
        digitalSensorColl(digitalOutIdx) = digitalState
        Return True
    End Function
    'function to toggle a digital switch status
    Public Function Phidgets_ToggleDigitalSensorValue(ByVal digitalOutIdx As Integer) As Boolean
        If Not Phidgets_IsInstalled() Then Return False
        If Not Phidgets_IsKitOpen() Then Return False
        Dim digitalSensorColl As Phidgets.InterfaceKitDigitalOutputCollection = DLsvc_PhidgetKit.outputs
        Dim nRelays As Integer = digitalSensorColl.Count
        If nRelays < 1 Then Return False
        If (digitalOutIdx < digitalSensorColl.Count And digitalOutIdx > (-1)) Then      'if within range of the digital outputs
            digitalSensorColl(digitalOutIdx) = Not digitalSensorColl(digitalOutIdx)     'toggle the value
        End If
        Return True
    End Function


End Class
