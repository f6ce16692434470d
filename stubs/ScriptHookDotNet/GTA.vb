' A plain stand-in for GTA IV and its ScriptHookDotNet script host, which are not rebuilt here:
' the members of the GTA namespace that TrafficFlow calls, on one small in-memory world, and for
' the host's part: firing a script's tick, models that cannot be loaded, emptying the world and
' reading back what a script did.
Namespace GTA

    Public Class Script
        Public Property Interval As Integer
        Public Event Tick(ByVal sender As Object, ByVal e As EventArgs)

        Public ReadOnly Property Player As Player
            Get
                Return World.Player
            End Get
        End Property

        Public Function Exists(ByVal vehicle As Vehicle) As Boolean
            Return World.Vehicles.Contains(vehicle)
        End Function

        Public Function Exists(ByVal ped As Ped) As Boolean
            Return World.Peds.Contains(ped)
        End Function

        ''' <summary>Host: fires one tick of this script.</summary>
        Public Sub FireTick()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class Player
        Public Property Character As Ped
    End Class

    Public Class World
        Public Shared ReadOnly Vehicles As New List(Of Vehicle)
        Friend Shared ReadOnly Peds As New List(Of Ped)
        ''' <summary>Host: names of the models that cannot be loaded.</summary>
        Public Shared ReadOnly MissingModels As New HashSet(Of String)
        Public Shared ReadOnly Player As New Player With {.Character = CreatePed("player", New Vector3, RelationshipGroup.Civillian_Male)}

        Public Shared Function GetVehicles(ByVal position As Vector3, ByVal radius As Single) As Vehicle()
            Return Vehicles.Where(Function(v) (v.Position.X - position.X) ^ 2 + (v.Position.Y - position.Y) ^ 2 + (v.Position.Z - position.Z) ^ 2 <= radius ^ 2).ToArray()
        End Function

        Public Shared Function CreateVehicle(ByVal model As Model, ByVal position As Vector3) As Vehicle
            If MissingModels.Contains(model.Name) Then Return Nothing
            Dim vehicle As New Vehicle With {.Model = model, .Position = position}
            Vehicles.Add(vehicle)
            Return vehicle
        End Function

        Public Shared Function CreatePed(ByVal model As Model, ByVal position As Vector3, ByVal group As RelationshipGroup) As Ped
            If MissingModels.Contains(model.Name) Then Return Nothing
            Dim ped As New Ped With {.Model = model, .Position = position}
            Peds.Add(ped)
            Return ped
        End Function

        ''' <summary>Host: empties the world, but for a new player standing at the origin.</summary>
        Public Shared Sub Clear()
            Vehicles.Clear()
            Peds.Clear()
            MissingModels.Clear()
            Player.Character = CreatePed("player", New Vector3, RelationshipGroup.Civillian_Male)
        End Sub
    End Class

    Public Class Vehicle
        Public Property Model As Model
        Public Property Position As Vector3
        Public Property Heading As Single
        Public Property Speed As Single
        Public Property isOnScreen As Boolean
        Public Property NeedsToBeHotwired As Boolean = True
        Public Property EngineRunning As Boolean
        ''' <summary>Host: the ped in the driver seat, and whether NoLongerNeeded was called.</summary>
        Public Property Driver As Ped
        Public Property Released As Boolean

        Public Sub Delete()
            World.Vehicles.Remove(Me)
        End Sub

        Public Sub NoLongerNeeded()
            Released = True
        End Sub

        Public Shared Operator =(ByVal a As Vehicle, ByVal b As Vehicle) As Boolean
            Return a Is b
        End Operator

        Public Shared Operator <>(ByVal a As Vehicle, ByVal b As Vehicle) As Boolean
            Return a IsNot b
        End Operator
    End Class

    Public Class Ped
        Public Property Model As Model
        Public Property Position As Vector3
        Public Property CurrentVehicle As Vehicle
        Public ReadOnly Property Task As New PedTasks
        ''' <summary>Host: whether NoLongerNeeded was called.</summary>
        Public Property Released As Boolean

        Public Sub WarpIntoVehicle(ByVal vehicle As Vehicle, ByVal seat As VehicleSeat)
            CurrentVehicle = vehicle
            Position = vehicle.Position
            If seat = VehicleSeat.Driver Then vehicle.Driver = Me
        End Sub

        Public Sub NoLongerNeeded()
            Released = True
        End Sub
    End Class

    Public Class PedTasks
        Public Property AlwaysKeepTask As Boolean
        ''' <summary>Host: the vehicle and speed of the cruise task.</summary>
        Public Property CruiseVehicle As Vehicle
        Public Property CruiseSpeed As Single

        Public Sub CruiseWithVehicle(ByVal vehicle As Vehicle, ByVal speed As Single, ByVal obeyTraffic As Boolean)
            CruiseVehicle = vehicle
            CruiseSpeed = speed
        End Sub
    End Class

    Public Class Model
        Public ReadOnly Property Name As String

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Shared Widening Operator CType(ByVal name As String) As Model
            Return New Model(name)
        End Operator

        Public Shared Operator =(ByVal a As Model, ByVal b As Model) As Boolean
            Return a.Name = b.Name
        End Operator

        Public Shared Operator <>(ByVal a As Model, ByVal b As Model) As Boolean
            Return a.Name <> b.Name
        End Operator
    End Class

    Public Structure Vector3
        Public X, Y, Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        ''' <summary>A random point on the ground within distance of this one.</summary>
        Public Function Around(ByVal distance As Single) As Vector3
            Dim angle = 2 * Math.PI * Rnd()
            Dim radius = distance * Rnd()
            Return New Vector3(X + radius * Math.Cos(angle), Y + radius * Math.Sin(angle), Z)
        End Function
    End Structure

    Public Enum RelationshipGroup
        Civillian_Male
    End Enum

    Public Enum VehicleSeat
        Driver
    End Enum

    Public Class Game
        Public Class Console
            Public Shared Sub Print(ByVal text As String)
                System.Console.WriteLine(text)
            End Sub
        End Class
    End Class

    Namespace Forms
        Public Class Label
        End Class
    End Namespace
End Namespace
