' STAND-IN for the Phidget21 .NET library and for one PhidgetInterfaceKit 8/8/8 board plugged into the USB bus.
' Neither the library nor the board can be had here. It holds only the members that DLphidgetKitWrapper calls,
' and Shared members that play the board's physical side: MoveSensor, SwitchInput, Unplug and Plug.
Namespace Phidgets

    Public Class InterfaceKit
        'the one simulated board: 8 analog sensors, 8 digital inputs, 8 digital outputs, all 0 / off at the start
        Friend Shared ReadOnly BoardSensors(7) As Integer
        Friend Shared ReadOnly BoardInputs(7) As Boolean
        Friend Shared ReadOnly BoardOutputs(7) As Boolean
        Private Shared pluggedIn As Boolean = True
        Private Shared ReadOnly openKits As New List(Of InterfaceKit)
        Private isOpen As Boolean = False

        Public Event SensorChange(sender As Object, e As Events.SensorChangeEventArgs)
        Public Event InputChange(sender As Object, e As Events.InputChangeEventArgs)
        Public Event OutputChange(sender As Object, e As Events.OutputChangeEventArgs)
        Public Event Attach(sender As Object, e As Events.AttachEventArgs)
        Public Event Detach(sender As Object, e As Events.DetachEventArgs)

        Public ReadOnly sensors As New InterfaceKitAnalogSensorCollection(Me)
        Public ReadOnly inputs As New InterfaceKitDigitalInputCollection(Me)
        Public ReadOnly outputs As New InterfaceKitDigitalOutputCollection(Me)

        Public ReadOnly Property Attached As Boolean
            Get
                Return isOpen AndAlso pluggedIn
            End Get
        End Property

        Public Sub open()
            If isOpen Then Exit Sub
            isOpen = True
            openKits.Add(Me)
            ' Attach is raised here at once, on the caller's thread, when the board is plugged in.
            ' The real Phidget21 open returns without waiting and reports the attach later from
            ' the library's own thread.
            If pluggedIn Then RaiseEvent Attach(Me, New Events.AttachEventArgs)
        End Sub

        Public Sub close()
            isOpen = False
            openKits.Remove(Me)
        End Sub

        Private Shared Function AttachedKits() As InterfaceKit()
            Return openKits.Where(Function(kit) kit.Attached).ToArray()
        End Function

        Public Shared Sub MoveSensor(index As Integer, value As Integer)
            BoardSensors(index) = value
            For Each kit In AttachedKits()
                kit.SensorChangeEvent?.Invoke(kit, New Events.SensorChangeEventArgs(index, value))
            Next
        End Sub

        Public Shared Sub SwitchInput(index As Integer, state As Boolean)
            BoardInputs(index) = state
            For Each kit In AttachedKits()
                kit.InputChangeEvent?.Invoke(kit, New Events.InputChangeEventArgs(index, state))
            Next
        End Sub

        Friend Shared Sub WriteOutput(index As Integer, state As Boolean)
            BoardOutputs(index) = state
            For Each kit In AttachedKits()
                kit.OutputChangeEvent?.Invoke(kit, New Events.OutputChangeEventArgs(index, state))
            Next
        End Sub

        Public Shared Sub Unplug()
            Dim kits = AttachedKits()
            pluggedIn = False
            For Each kit In kits
                kit.DetachEvent?.Invoke(kit, New Events.DetachEventArgs)
            Next
        End Sub

        Public Shared Sub Plug()
            pluggedIn = True
            For Each kit In AttachedKits()
                kit.AttachEvent?.Invoke(kit, New Events.AttachEventArgs)
            Next
        End Sub
    End Class

    'the pin collections of one kit: empty while the kit is not attached to the board
    Public MustInherit Class InterfaceKitPinCollection
        Private ReadOnly kit As InterfaceKit
        Private ReadOnly pins As Array

        Friend Sub New(kit As InterfaceKit, pins As Array)
            Me.kit = kit
            Me.pins = pins
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return If(kit.Attached, pins.Length, 0)
            End Get
        End Property
    End Class

    Public Class AnalogSensor
        Public Value As Integer
    End Class

    Public Class InterfaceKitAnalogSensorCollection
        Inherits InterfaceKitPinCollection
        Friend Sub New(kit As InterfaceKit)
            MyBase.New(kit, InterfaceKit.BoardSensors)
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As AnalogSensor
            Get
                Return New AnalogSensor With {.Value = InterfaceKit.BoardSensors(index)}
            End Get
        End Property
    End Class

    Public Class InterfaceKitDigitalInputCollection
        Inherits InterfaceKitPinCollection
        Friend Sub New(kit As InterfaceKit)
            MyBase.New(kit, InterfaceKit.BoardInputs)
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Boolean
            Get
                Return InterfaceKit.BoardInputs(index)
            End Get
        End Property
    End Class

    Public Class InterfaceKitDigitalOutputCollection
        Inherits InterfaceKitPinCollection
        Friend Sub New(kit As InterfaceKit)
            MyBase.New(kit, InterfaceKit.BoardOutputs)
        End Sub

        'an index off the board throws IndexOutOfRangeException
        Default Public Property Item(index As Integer) As Boolean
            Get
                Return InterfaceKit.BoardOutputs(index)
            End Get
            Set(value As Boolean)
                InterfaceKit.WriteOutput(index, value)
            End Set
        End Property
    End Class

End Namespace

Namespace Phidgets.Events

    Public Class SensorChangeEventArgs
        Inherits EventArgs
        Public ReadOnly Index As Integer
        Public ReadOnly Value As Integer
        Public Sub New(index As Integer, value As Integer)
            Me.Index = index
            Me.Value = value
        End Sub
    End Class

    Public Class InputChangeEventArgs
        Inherits EventArgs
        Public ReadOnly Index As Integer
        Public ReadOnly Value As Boolean
        Public Sub New(index As Integer, value As Boolean)
            Me.Index = index
            Me.Value = value
        End Sub
    End Class

    Public Class OutputChangeEventArgs
        Inherits InputChangeEventArgs
        Public Sub New(index As Integer, value As Boolean)
            MyBase.New(index, value)
        End Sub
    End Class

    Public Class AttachEventArgs
        Inherits EventArgs
    End Class

    Public Class DetachEventArgs
        Inherits EventArgs
    End Class

End Namespace
