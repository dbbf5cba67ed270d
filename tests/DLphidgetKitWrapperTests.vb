'Drives DLphidgetKitWrapper on the stand-in board of stubs/Phidget21. The tests share that one board,
'so they stay in this one class, which xunit runs one test at a time.
Public Class DLphidgetKitWrapperTests
    Implements IDisposable

    ''' <summary>
    ''' The tests treat Phidgets_IsInstalled and Phidgets_Connect as depending on this folder
    ''' existing. The constructor makes it, and one test deletes it for a while.
    ''' </summary>
    Private Const InstallFolder As String = "C:\Program Files\Phidgets"
    Private ReadOnly wrapper As New DLphidgetKitWrapper

    Public Sub New()
        ' CreateDirectory does nothing when the folder already exists, so calling it before every
        ' test does no harm.
        IO.Directory.CreateDirectory(InstallFolder)     'stands in for the installed Phidget software
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        wrapper.Phidgets_Disconnect()
    End Sub

    <Fact>
    Public Sub TypeTableFillsAllFourArraysToTheCount()
        Dim ids() As String = Nothing, descs() As String = Nothing, maths() As String = Nothing, units() As String = Nothing
        Dim count As Integer
        wrapper.Phidgets_GetAnalogInputTypeArrays(ids, descs, maths, units, count)
        ' The table has 42 rows, indexes 0 to 41, and the last row is checked in full across all
        ' four columns.
        Assert.Equal(42, count)
        Assert.All({ids, descs, maths, units}, Sub(column) Assert.Equal(count, column.Length))
        Assert.Equal({"1135", "Precision Voltage Sensor", "((%sensorval% / 13.62) - 36.7107)", "Vdif"},
                     {ids(41), descs(41), maths(41), units(41)})
    End Sub

    <Fact>
    Public Sub WithoutTheInstallFolderConnectReturnsFalseAndOpensNothing()
        ' Directory.Delete without recursion throws if the folder holds anything, so this relies
        ' on the folder being empty.
        IO.Directory.Delete(InstallFolder)
        Try
            Assert.False(wrapper.Phidgets_IsInstalled())
            Assert.False(wrapper.Phidgets_Connect())
        Finally
            IO.Directory.CreateDirectory(InstallFolder)
        End Try
        ' With the folder back, IsInstalled is True again. This shows the earlier False came from
        ' the missing folder, and the next checks show the failed Connect left no kit open and no
        ' connected flag.
        Assert.True(wrapper.Phidgets_IsInstalled())
        Assert.False(wrapper.Phidgets_IsKitOpen())
        Assert.False(wrapper.DLphidgetWrapper_PhidgetsConnected)
    End Sub

    <Fact>
    Public Sub ConnectOpensTheKitAndRecordsItsCounts()
        Dim connectedEvents As Integer = 0
        AddHandler wrapper.Phidgets_KitConnected, Sub() connectedEvents += 1
        Assert.True(wrapper.Phidgets_Connect())
        Assert.True(wrapper.Phidgets_IsKitOpen())
        Assert.True(wrapper.DLphidgetWrapper_PhidgetsConnected)
        Assert.Equal({8, 8, 8}, {wrapper.DLphidgetWrapper_AnalogInputCount,
                                 wrapper.DLphidgetWrapper_DigitalInputCount,
                                 wrapper.DLphidgetWrapper_DigitalOutputCount})
        Assert.Equal(1, connectedEvents)
    End Sub

    <Fact>
    Public Sub DisconnectClosesTheKit()
        wrapper.Phidgets_Connect()
        wrapper.Phidgets_Disconnect()
        Assert.False(wrapper.Phidgets_IsKitOpen())
        Assert.False(wrapper.DLphidgetWrapper_PhidgetsConnected)
    End Sub

    <Fact>
    Public Sub ReadsAndSetsOnAKitThatIsNotOpenReturnFalse()
        Dim analog() As Double = Nothing
        Dim digital() As Boolean = Nothing
        Dim count As Integer
        Assert.False(wrapper.Phidgets_GetAnalogSensorValueArray(analog, count))
        Assert.False(wrapper.Phidgets_GetDigitalSensorValueArray(digital, count))
        ' A read on a kit that is not open still returns an array of one entry, rather than
        ' Nothing or eight entries.
        Assert.Equal({1, 1}, {analog.Length, digital.Length})
        Assert.False(wrapper.Phidgets_SetDigitalSensorValue(0, True))
        Assert.False(wrapper.Phidgets_ToggleDigitalSensorValue(0))
    End Sub

    <Fact>
    Public Sub ReadAnalogSensorsGivesEveryRawValue()
        ' The sensor is moved before Connect, so no kit is attached and no event fires. The value
        ' 500 can therefore only come from reading the board, and it arrives as the Double 500.0.
        InterfaceKit.MoveSensor(3, 500)
        wrapper.Phidgets_Connect()
        Dim values() As Double = Nothing
        Dim count As Integer
        Assert.True(wrapper.Phidgets_GetAnalogSensorValueArray(values, count))
        Assert.Equal(8, count)
        Assert.Equal(8, values.Length)
        Assert.Equal(500.0, values(3))
    End Sub

    <Fact>
    Public Sub ReadDigitalInputsGivesEveryState()
        InterfaceKit.SwitchInput(2, True)
        wrapper.Phidgets_Connect()
        Dim values() As Boolean = Nothing
        Dim count As Integer
        Assert.True(wrapper.Phidgets_GetDigitalSensorValueArray(values, count))
        Assert.Equal(8, count)
        Assert.Equal(8, values.Length)
        Assert.True(values(2))
    End Sub

    <Fact>
    Public Sub SensorChangeIsStoredAndRaised()
        Dim seen As New List(Of String)
        AddHandler wrapper.PhidgetsValueChanged_AnalogIn, Sub(idx, value) seen.Add($"{idx}={value}")
        wrapper.Phidgets_Connect()
        InterfaceKit.MoveSensor(5, 321)
        ' One MoveSensor gives both a stored value in entry 5 and exactly one event, 5=321.
        Assert.Equal(321, wrapper.DLphidgetWrapper_AnalogInputArray(5).currSensorVal)
        Assert.Equal({"5=321"}, seen)
    End Sub

    <Fact>
    Public Sub InputChangeIsStoredAndRaised()
        Dim seen As New List(Of String)
        AddHandler wrapper.PhidgetsValueChanged_DigitalIn, Sub(idx, value) seen.Add($"{idx}={value}")
        wrapper.Phidgets_Connect()
        InterfaceKit.SwitchInput(4, True)
        Assert.True(wrapper.DLphidgetWrapper_DigitalInputArray(4))
        Assert.Equal({"4=True"}, seen)
    End Sub

    <Fact>
    Public Sub SetOutputSwitchesItOnTheBoardWhichRaisesDigitalOut()
        Dim seen As New List(Of String)
        AddHandler wrapper.PhidgetsValueChanged_DigitalOut, Sub(idx, value) seen.Add($"{idx}={value}")
        wrapper.Phidgets_Connect()
        Assert.True(wrapper.Phidgets_SetDigitalSensorValue(6, True))
        Assert.True(wrapper.DLphidgetWrapper_DigitalOutputArray(6))
        Assert.True(wrapper.Phidgets_SetDigitalSensorValue(6, False))
        Assert.False(wrapper.DLphidgetWrapper_DigitalOutputArray(6))
        Assert.Equal({"6=True", "6=False"}, seen)
    End Sub

    <Fact>
    Public Sub ToggleFlipsAnOutputAndAnIndexOffTheBoardChangesNothing()
        wrapper.Phidgets_Connect()
        ' Output 1 is set off before the handler is added, because the shared board may still hold
        ' it on from an earlier test. This write's event also stays out of seen.
        wrapper.Phidgets_SetDigitalSensorValue(1, False)
        Dim seen As New List(Of String)
        AddHandler wrapper.PhidgetsValueChanged_DigitalOut, Sub(idx, value) seen.Add($"{idx}={value}")
        Assert.True(wrapper.Phidgets_ToggleDigitalSensorValue(1))
        ' Indexes 8 and -1 lie outside the board's 0 to 7, yet both calls return True. No event is
        ' raised, and only the toggle of output 1 reaches seen.
        Assert.True(wrapper.Phidgets_ToggleDigitalSensorValue(8))
        Assert.True(wrapper.Phidgets_ToggleDigitalSensorValue(-1))
        Assert.True(wrapper.DLphidgetWrapper_DigitalOutputArray(1))
        Assert.Equal({"1=True"}, seen)
    End Sub

    <Fact>
    Public Sub UnplugClearsEveryEntryAndPlugConnectsAgain()
        Dim seen As New List(Of String)
        AddHandler wrapper.Phidgets_KitConnected, Sub() seen.Add("connected")
        AddHandler wrapper.Phidgets_KitDisconnected, Sub() seen.Add("disconnected")
        wrapper.Phidgets_Connect()
        InterfaceKit.MoveSensor(0, 700)
        InterfaceKit.SwitchInput(0, True)
        wrapper.Phidgets_SetDigitalSensorValue(0, True)
        ' Unplug raises Detach on every attached kit and leaves the board unplugged. The wrapper
        ' is then expected to reset every analog entry to -1 and every digital entry to False.
        InterfaceKit.Unplug()
        Try
            Assert.All(wrapper.DLphidgetWrapper_AnalogInputArray, Sub(sensor) Assert.Equal(-1, sensor.currSensorVal))
            Assert.DoesNotContain(True, wrapper.DLphidgetWrapper_DigitalInputArray)
            Assert.DoesNotContain(True, wrapper.DLphidgetWrapper_DigitalOutputArray)
            Assert.False(wrapper.Phidgets_IsKitOpen())
            Assert.False(wrapper.DLphidgetWrapper_PhidgetsConnected)
            Assert.False(wrapper.Phidgets_Connect())        'no board on the bus: no pins to count
            Assert.False(wrapper.DLphidgetWrapper_PhidgetsConnected)
        Finally
            ' Plug raises Attach only on kits that are still open, so the wrapper reconnecting
            ' below shows its kit stayed open through the unplug. Plug sits in Finally so the
            ' board is back on the bus for later tests even when an assertion fails.
            InterfaceKit.Plug()
        End Try
        Assert.True(wrapper.Phidgets_IsKitOpen())
        Assert.True(wrapper.DLphidgetWrapper_PhidgetsConnected)
        ' Connect, Unplug and Plug give the three events, and the failed Connect while unplugged
        ' adds none.
        Assert.Equal({"connected", "disconnected", "connected"}, seen)
    End Sub

End Class
