'Example parent program: runs the words of its command line, in order, through one DLphidgetKitWrapper and prints
'what comes back and each event it raises. sensor, input, unplug and plug move the stand-in board of stubs/Phidget21.
Module Program
    ''' <summary>
    ''' WithEvents lets the Handles clauses at the end of this module receive the wrapper's events.
    ''' The one wrapper lives for the whole run, so state from an earlier word, such as a connect,
    ''' carries into the later ones.
    ''' </summary>
    Private WithEvents Wrapper As New DLphidgetKitWrapper

    Sub Main(args As String())
        ' i walks the words, and a command that takes arguments reads them at i + 1 and i + 2 and
        ' then skips past them. Worked example: connect sensor 3 500 analog runs connect at i = 0
        ' and sensor at i = 1 with 3 and 500, so i reaches 4 for analog and 5 ends the loop.
        Dim i As Integer = 0
        While i < args.Length
            Select Case args(i)
                Case "installed"
                    Console.WriteLine($"installed: {Wrapper.Phidgets_IsInstalled()}")
                Case "types"
                    Dim ids() As String = Nothing, descs() As String = Nothing, maths() As String = Nothing, units() As String = Nothing
                    Dim count As Integer = 0
                    ' The five arguments are filled in by reference, and only the first count
                    ' entries of each array are printed.
                    Wrapper.Phidgets_GetAnalogInputTypeArrays(ids, descs, maths, units, count)
                    For jj As Integer = 0 To count - 1
                        Console.WriteLine($"{ids(jj)} | {descs(jj)} | {maths(jj)} | {units(jj)}")
                    Next
                    Console.WriteLine($"types: {count}")
                Case "connect"
                    Console.WriteLine($"connect: {Wrapper.Phidgets_Connect()} analog {Wrapper.DLphidgetWrapper_AnalogInputCount}" &
                                      $" digital in {Wrapper.DLphidgetWrapper_DigitalInputCount} digital out {Wrapper.DLphidgetWrapper_DigitalOutputCount}")
                Case "isopen"
                    Console.WriteLine($"isopen: {Wrapper.Phidgets_IsKitOpen()}")
                Case "analog"
                    Dim values() As Double = Nothing
                    Dim count As Integer = 0
                    Dim ok As Boolean = Wrapper.Phidgets_GetAnalogSensorValueArray(values, count)
                    Console.WriteLine($"analog: {ok} count {count} values {String.Join(" ", values)}")
                Case "digital"
                    Dim values() As Boolean = Nothing
                    Dim count As Integer = 0
                    Dim ok As Boolean = Wrapper.Phidgets_GetDigitalSensorValueArray(values, count)
                    Console.WriteLine($"digital: {ok} count {count} values {String.Join(" ", values)}")
                Case "set"
                    ' Two more words must follow set. The second counts as on only when it is
                    ' exactly on; any other word switches the output off.
                    Console.WriteLine($"set {args(i + 1)} {args(i + 2)}: {Wrapper.Phidgets_SetDigitalSensorValue(args(i + 1), args(i + 2) = "on")}")
                    i += 2
                Case "toggle"
                    Console.WriteLine($"toggle {args(i + 1)}: {Wrapper.Phidgets_ToggleDigitalSensorValue(args(i + 1))}")
                    i += 1
                Case "disconnect"
                    Wrapper.Phidgets_Disconnect()
                    Console.WriteLine($"disconnect: connected {Wrapper.DLphidgetWrapper_PhidgetsConnected}")
                Case "sensor"
                    Phidgets.InterfaceKit.MoveSensor(args(i + 1), args(i + 2))
                    i += 2
                Case "input"
                    Phidgets.InterfaceKit.SwitchInput(args(i + 1), args(i + 2) = "on")
                    i += 2
                Case "unplug"
                    Phidgets.InterfaceKit.Unplug()
                Case "plug"
                    Phidgets.InterfaceKit.Plug()
                Case Else
                    Console.WriteLine("usage: installed | types | connect | isopen | analog | digital | set N on|off | toggle N | disconnect | sensor N VALUE | input N on|off | unplug | plug")
                    ' Return ends Main at the first unknown word, so no later word is run.
                    Return
            End Select
            ' Steps past the command word itself, after any argument skip above.
            i += 1
        End While
    End Sub

    Private Sub Wrapper_AnalogIn(idx As Integer, value As Integer) Handles Wrapper.PhidgetsValueChanged_AnalogIn
        ' Prints the event value beside the wrapper's stored entry for the same index, so both can
        ' be compared on one line.
        Console.WriteLine($"event AnalogIn {idx} = {value} (array: {Wrapper.DLphidgetWrapper_AnalogInputArray(idx).currSensorVal})")
    End Sub

    Private Sub Wrapper_DigitalIn(idx As Integer, value As Boolean) Handles Wrapper.PhidgetsValueChanged_DigitalIn
        Console.WriteLine($"event DigitalIn {idx} = {value} (array: {Wrapper.DLphidgetWrapper_DigitalInputArray(idx)})")
    End Sub

    Private Sub Wrapper_DigitalOut(idx As Integer, value As Boolean) Handles Wrapper.PhidgetsValueChanged_DigitalOut
        Console.WriteLine($"event DigitalOut {idx} = {value} (array: {Wrapper.DLphidgetWrapper_DigitalOutputArray(idx)})")
    End Sub

    Private Sub Wrapper_KitConnected() Handles Wrapper.Phidgets_KitConnected
        Console.WriteLine("event KitConnected")
    End Sub

    Private Sub Wrapper_KitDisconnected() Handles Wrapper.Phidgets_KitDisconnected
        Console.WriteLine("event KitDisconnected")
    End Sub
End Module
