' Does the script host's part: builds the stand-in's world from a world file, creates the
' script and fires its Tick once per Interval, then prints the vehicles still in the world.
Module Program
    ''' <summary>
    ''' Reads a world file line by line into the shared World, creates one TrafficFlow script, fires
    ''' its Tick a chosen number of times, then prints every vehicle left with its driver's state.
    ''' </summary>
    Sub Main(ByVal args() As String)
        For Each line In IO.File.ReadAllLines(args(0))
            ' Text after a '#' is dropped and runs of spaces collapse, so "vehicle taxi 10 0 0 90
            ' 12 onscreen # x" yields seven words, and blank or comment-only lines are skipped.
            Dim words = line.Split("#"c)(0).Split(" "c, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Continue For
            Select Case words(0)
                Case "player"
                    World.Player.Character.Position = New Vector3(Val(words(1)), Val(words(2)), Val(words(3)))
                Case "vehicle"
                    Dim vehicle = World.CreateVehicle(words(1), New Vector3(Val(words(2)), Val(words(3)), Val(words(4))))
                    vehicle.Heading = Val(words(5))
                    vehicle.Speed = Val(words(6))
                    vehicle.isOnScreen = words.Contains("onscreen")
                    If words.Contains("player") Then World.Player.Character.WarpIntoVehicle(vehicle, VehicleSeat.Driver)
                ' A missing model only affects vehicles on later lines, because CreateVehicle
                ' checks the set at the moment it is called.
                Case "missing"
                    World.MissingModels.Add(words(1))
            End Select
        Next

        Dim script As New TrafficFlow.TrafficFlow
        ' The optional second argument gives the tick count, which defaults to one.
        Dim ticks = If(args.Length > 1, CInt(args(1)), 1)
        For tick = 1 To ticks
            Console.WriteLine(tick * script.Interval & " ms")
            script.FireTick()
        Next

        For Each vehicle In World.Vehicles
            Dim driver = vehicle.Driver
            ' The ?. operator leaves the driver fields empty for a vehicle with no driver.
            Console.WriteLine("{0} at ({1}, {2}, {3}) heading {4} speed {5} onscreen {6} engine {7} driver {8} cruising {9} released car {10} driver {11}",
                vehicle.Model.Name, vehicle.Position.X, vehicle.Position.Y, vehicle.Position.Z, vehicle.Heading, vehicle.Speed,
                vehicle.isOnScreen, vehicle.EngineRunning, driver?.Model.Name, driver?.Task.CruiseSpeed, vehicle.Released, driver?.Released)
        Next
    End Sub
End Module
