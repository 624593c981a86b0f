Imports FishFaceTX
Imports Xunit

' Runs the form's ACTION against the stand-in controller on COM4 and looks at motor M1 as the
' library sees it after each run: its end switch I1 and its counter C1.
Public Class ActionTests

    Private ReadOnly inputs As String = Path.GetTempFileName()
    Private ReadOnly form As New Global.DreipunktunvVB.DreipunktunvVB()

    Public Sub New()
        Environment.SetEnvironmentVariable("FTMSC_PORTS", "COM4")
        Environment.SetEnvironmentVariable("FTMSC_INPUTS", inputs)
        form.Show()
    End Sub

    ' Clicks ACTION with the light sensor I4 at sensor; a timer sets the setpoint at its first
    ' tick when one is given, and clicks HALT after haltAfter ms.
    Private Sub Run(sensor As Integer, haltAfter As Integer, Optional setpoint As Integer = 0)
        File.WriteAllText(inputs, "I4=" & sensor)
        Dim clock = Stopwatch.StartNew()
        Dim ticker As New Timer With {.Interval = 100}
        AddHandler ticker.Tick, Sub()
                                    If setpoint > 0 Then form.numSollWert.Value = setpoint
                                    setpoint = 0
                                    If clock.ElapsedMilliseconds < haltAfter Then Return
                                    ticker.Stop()
                                    form.cmdEnde.PerformClick()
                                End Sub
        ticker.Start()
        form.cmdAction.PerformClick()
        Assert.Equal("&ENDE", form.cmdEnde.Text)
        Assert.True(form.cmdAction.Enabled)
        Assert.Equal("--- Auf ein Neues ---", form.lblStatus.Text)
    End Sub

    ' Opens the library after a run and returns M1's end switch and counter, clearing it.
    Private Function M1Switch(ByRef count As Integer) As Boolean
        Dim tx As New FishFace
        tx.OpenController("COM4")
        M1Switch = tx.GetInput(Inp.I1)
        count = tx.GetCounter(Cnt.C1)
        tx.ClearCounter(Cnt.C1)
        tx.CloseController()
    End Function

    <Fact>
    Public Sub Action_drives_M1_by_the_band_around_the_setpoint_until_HALT()
        Dim moved, count As Integer

        ' Below the band around 700: M1 runs Right, away from its end switch.
        Run(500, 2500)
        Assert.Equal("500", form.lblIstwert.Text)
        Assert.False(M1Switch(moved))
        Assert.True(moved > 100)

        ' 550 is inside the band around the setpoint 600 set during the run: M1 stands.
        Run(550, 2300, 600)
        Assert.False(M1Switch(count))
        Assert.Equal(0, count)

        ' Above the band: M1 runs Left, all the way back to its end switch.
        Run(900, 3500)
        Assert.True(M1Switch(count))
        Assert.Equal(moved, count)

        ' Between runs, Escape ends the program rather than clicking ACTION; a run that it started
        ' would be halted by the timer.
        Dim halt As New Timer With {.Interval = 2000}
        AddHandler halt.Tick, Sub() form.cmdEnde.PerformClick()
        halt.Start()
        form.PreProcessMessage(Message.Create(form.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero))
        halt.Stop()
        Assert.False(form.Visible)
        File.Delete(inputs)
    End Sub

End Class
