' One class, so that the tests, which share the stand-in's one world, run one at a time.
Public Class TrafficFlowTests
    ''' <summary>
    ''' Checks TrafficFlow against a world that is rebuilt for each test. The constructor clears
    ''' World, captures console output and makes a fresh script. Each test then places vehicles,
    ''' fires Tick and asserts on World.Vehicles, the drivers and the printed lines. Replacement
    ''' cars and drivers are expected to come from these model lists.
    ''' </summary>
    Private Shared ReadOnly CarModels() As String = {"bobcat", "admiral", "huntley", "faggio", "patriot", "landstalker", "manana", "minivan", "speedo", "schafter"}
    Private Shared ReadOnly PedModels() As String = {"f_y_pbronx_01", "f_y_pcool_01", "f_y_shopper_05", "f_y_street_02", "f_y_street_34", "m_m_trucker_01", "m_y_street_04", "m_y_street_01", "m_y_thief", "m_y_business_01"}
    Private ReadOnly Output As New IO.StringWriter
    Private ReadOnly Script As TrafficFlow.TrafficFlow

    Public Sub New()
        World.Clear()
        ' The script's Game.Console.Print writes to System.Console, so its lines end up in Output.
        Console.SetOut(Output)
        Script = New TrafficFlow.TrafficFlow
    End Sub

    ''' <summary>
    ''' Places a vehicle at distance x along the x axis from the origin, which is where Clear leaves
    ''' the player.
    ''' </summary>
    Private Shared Function AddVehicle(ByVal model As String, ByVal x As Single, Optional ByVal onScreen As Boolean = False) As Vehicle
        Dim vehicle = World.CreateVehicle(model, New Vector3(x, 0, 0))
        vehicle.isOnScreen = onScreen
        Return vehicle
    End Function

    <Fact>
    Public Sub ReplacesAnOffScreenTaxiWithARandomCarAndDriver()
        Dim taxi = AddVehicle("taxi", 10)
        taxi.Heading = 90.6
        taxi.Speed = 12.4
        Script.FireTick()

        Dim car = Assert.Single(World.Vehicles)
        Assert.NotSame(taxi, car)
        Assert.Contains(car.Model.Name, CarModels)
        Assert.Equal(taxi.Position, car.Position)
        ' A heading of 90.6 and a speed of 12.4 are expected to come out rounded to 91 and 12.
        Assert.Equal(91, car.Heading)
        Assert.Equal(12, car.Speed)
        Assert.True(car.EngineRunning)
        Assert.False(car.NeedsToBeHotwired)
        Dim driver = car.Driver
        Assert.Contains(driver.Model.Name, PedModels)
        Assert.Same(car, driver.CurrentVehicle)
        Assert.Same(car, driver.Task.CruiseVehicle)
        Assert.Equal(20, driver.Task.CruiseSpeed)
        Assert.True(driver.Task.AlwaysKeepTask)
        Assert.True(car.Released)
        Assert.True(driver.Released)
        Assert.Equal("1 Taxi cabs found in this tick." & vbLf & "1 Taxi cabs deleted in total." & vbLf, Output.ToString())
    End Sub

    <Fact>
    Public Sub KeepsOnScreenFarOtherAndPlayerDrivenCarsButReplacesAnUndrivenTaxi2()
        ' Index 0 is on screen, 1 is 100 units away, 2 is not a taxi model and 3 is driven by the
        ' player. All four must survive in their original order.
        Dim kept = {AddVehicle("taxi", 10, onScreen:=True), AddVehicle("taxi", 100), AddVehicle("admiral", 10), AddVehicle("taxi2", 0)}
        World.Player.Character.WarpIntoVehicle(kept(3), VehicleSeat.Driver)
        Dim undriven = AddVehicle("taxi2", 20)
        Script.FireTick()

        Assert.Equal(kept, World.Vehicles.Take(4))
        ' The count is five because the undriven taxi2 is replaced by a new car that is appended
        ' at the end.
        Assert.Equal(5, World.Vehicles.Count)
        Assert.DoesNotContain(undriven, World.Vehicles)
    End Sub

    <Fact>
    Public Sub CountsEachTickFromZeroAndAddsUpTheTotal()
        AddVehicle("taxi", 10)
        Script.FireTick()
        AddVehicle("taxi", 20)
        AddVehicle("taxi", 30)
        Script.FireTick()

        ' The second tick finds 2 and the total grows to 1 + 2 = 3, so the found count is per tick
        ' while the deleted count accumulates.
        Assert.Equal({"1 Taxi cabs found in this tick.", "1 Taxi cabs deleted in total.", "2 Taxi cabs found in this tick.", "3 Taxi cabs deleted in total."},
                     Output.ToString().Split(vbLf, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub FallsBackToTheStreetPedWhenTheRandomDriverCannotBeLoaded()
        ' Every driver model except m_y_street_01 fails to load, so each of the three taxis must
        ' end up with that ped.
        World.MissingModels.UnionWith(PedModels.Where(Function(model) model <> "m_y_street_01"))
        AddVehicle("taxi", 10)
        AddVehicle("taxi", 20)
        AddVehicle("taxi", 30)
        Script.FireTick()

        Assert.Equal(3, World.Vehicles.Count)
        Assert.All(World.Vehicles, Sub(car)
                                       Assert.Equal("m_y_street_01", car.Driver.Model.Name)
                                       Assert.Equal(20, car.Driver.Task.CruiseSpeed)
                                       Assert.True(car.Released)
                                   End Sub)
    End Sub

    <Fact>
    Public Sub LeavesTheCarWithoutADriverWhenNoPedCanBeLoaded()
        World.MissingModels.UnionWith(PedModels)
        AddVehicle("taxi", 10)
        Script.FireTick()

        Dim car = Assert.Single(World.Vehicles)
        Assert.Contains(car.Model.Name, CarModels)
        Assert.Null(car.Driver)
        ' Without a driver, the car is expected to stay unreleased.
        Assert.False(car.Released)
    End Sub
End Class
