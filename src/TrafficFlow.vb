Imports GTA

''' <summary>
''' Every tick, replaces off-screen taxis within 80 units of the player with a random car and
''' driver at the same position, heading and speed.
''' </summary>
Public Class TrafficFlow
    Inherits Script
    Dim vehbadpos As Vector3
    Dim vehbadheading As Integer
    Dim vehbadspeed As Integer
    Dim driver As Ped
    Dim taxisFound As Integer
    Dim taxisDeleted As Integer

    Sub New()
        taxisFound = 0
        taxisDeleted = 0
        ' Milliseconds, so the check runs about every 6 seconds.
        Interval = 6000
    End Sub

    Private Sub TrafficCheck_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick
        Dim cars() As Vehicle = GTA.World.GetVehicles(Player.Character.Position, 80)
        Dim car As Vehicle

        For Each car In cars
            ' Only cars off screen are replaced, so the swap happens out of the player's view.
            If Exists(car) AndAlso car.isOnScreen = False Then

                ' A "taxi" is always replaced; a "taxi2" is skipped while the player is
                ' driving it.
                If (car.Model = "taxi") Or _
                    (car.Model = "taxi2" AndAlso Player.Character.CurrentVehicle <> car) Then

                    'This code is used to catch most (or maybe all) of invalid taxi cabs off screen,
                    'then re-spawning almost dentical new taxi cab somewhere away.
                    taxisFound += 1
                    ' These must be read before Delete, because Spawncar uses these fields to
                    ' place the new car.
                    vehbadpos = car.Position
                    ' Heading and speed are stored as Integer, so they are rounded to whole
                    ' numbers.
                    vehbadheading = car.Heading
                    vehbadspeed = car.Speed
                    car.Delete()
                    Spawncar()
                End If
            End If
        Next
        'Capture the number of taxi cabs deleted at each check cycle:  Debug purpose
        GTA.Game.Console.Print(taxisFound & " Taxi cabs found in this tick.")
        taxisDeleted = taxisDeleted + taxisFound
        GTA.Game.Console.Print(taxisDeleted & " Taxi cabs deleted in total.")
        ' Reset so the next tick's count starts at zero; taxisDeleted keeps the running total.
        taxisFound = 0
    End Sub

    'Spawncar: This subroutine is used to respawn the deleted taxi or taxi2 cabs elsewhere.
    'This is done by generating  a random driver and a random car, then putting the driver in the driving seat
    'of the car, which will kick off pedestrian AI to drive it around.
    'If the created ped is invalid (model does not exist for any reason), then a fallback ped model
    'is tried instead, so that the car still gets a driver.

    Private Sub Spawncar()
        Dim cargen As Vehicle
        cargen = GTA.World.CreateVehicle(RandomVehModel, vehbadpos)

        If (Exists(cargen) = True) Then
            ' The driver spawns anywhere within 200 units of the player; WarpIntoVehicle then
            ' puts it in the driver seat.
            driver = GTA.World.CreatePed(RandomPedModel, Player.Character.Position.Around(200), RelationshipGroup.Civillian_Male)

            If Exists(driver) Then
                cargen.Heading = vehbadheading
                cargen.NeedsToBeHotwired = False
                cargen.EngineRunning = True
                cargen.Speed = vehbadspeed
                driver.WarpIntoVehicle(cargen, VehicleSeat.Driver)
                driver.Task.CruiseWithVehicle(cargen, 20, True)
                driver.Task.AlwaysKeepTask = True
                ' The car and driver are released only after the driver has been seated and
                ' given its cruise task.
                cargen.NoLongerNeeded()
                driver.NoLongerNeeded()
            Else
                'This code is here just to ensure that a car can be spawned even so ped is not valid:
                'In rare cases a ped can sometimes be invalid
                driver = GTA.World.CreatePed("m_y_street_01", Player.Character.Position.Around(200), RelationshipGroup.Civillian_Male)

                If Exists(driver) = True Then
                    cargen.Heading = vehbadheading
                    cargen.NeedsToBeHotwired = False
                    cargen.EngineRunning = True
                    cargen.Speed = vehbadspeed
                    driver.WarpIntoVehicle(cargen, VehicleSeat.Driver)
                    driver.Task.CruiseWithVehicle(cargen, 20, True)
                    driver.Task.AlwaysKeepTask = True
                    cargen.NoLongerNeeded()
                    driver.NoLongerNeeded()
                End If
            End If
        End If
    End Sub

    'RandomPedModel,  RandomVehModel:  These consruct a list of Ped and car models 
    'to be used in Spawncar, then generate a random number to be used to pick a model from the list
    Private Function RandomPedModel()
        Dim str As Model
        Dim c As Integer
        Randomize()
        ' Rnd is in [0, 1), so c is 1 to 10; for example, Rnd 0.95 gives 10.5, so c is 10 and
        ' the Else branch is used.
        c = Int((10 * Rnd()) + 1)
        If c = 1 Then
            str = "f_y_pbronx_01"
        ElseIf c = 2 Then
            str = "f_y_pcool_01"
        ElseIf c = 3 Then
            str = "f_y_shopper_05"
        ElseIf c = 4 Then
            str = "f_y_street_02"
        ElseIf c = 5 Then
            str = "f_y_street_34"
        ElseIf c = 6 Then
            str = "m_m_trucker_01"
        ElseIf c = 7 Then
            str = "m_y_street_04"
        ElseIf c = 8 Then
            str = "m_y_street_01"
        ElseIf c = 9 Then
            str = "m_y_thief"
        Else
            str = "m_y_business_01"
        End If
        Return str
    End Function

    Private Function RandomVehModel()
        Dim str As Model
        Dim c As Integer
        Randomize()
        c = Int((10 * Rnd()) + 1)
        If c = 1 Then
            str = "bobcat"
        ElseIf c = 2 Then
            str = "admiral"
        ElseIf c = 3 Then
            str = "huntley"
        ElseIf c = 4 Then
            str = "faggio"
        ElseIf c = 5 Then
            str = "patriot"
        ElseIf c = 6 Then
            str = "landstalker"
        ElseIf c = 7 Then
            str = "manana"
        ElseIf c = 8 Then
            str = "minivan"
        ElseIf c = 9 Then
            str = "speedo"
        Else
            str = "schafter"
        End If
        Return str
    End Function

    Private WithEvents Label1 As GTA.Forms.Label
End Class
