Imports System.Reflection
Imports FishFaceTX
Imports Xunit

' Drives the form against the stand-in controller on COM4, with the key contact I3 closed.
Public Class RobRechnerTests

    <Fact>
    Public Sub Start_then_Loesung_types_the_sum_and_a_bad_operand_drives_nothing()
        Dim inputs = Path.GetTempFileName()
        File.WriteAllText(inputs, "I3=1")
        Environment.SetEnvironmentVariable("FTMSC_PORTS", "COM4")
        Environment.SetEnvironmentVariable("FTMSC_INPUTS", inputs)
        Dim form As New Global.RobRechnerSimpleVB.RobRechnerSimpleVB()
        Dim tx = CType(form.GetType().GetField("tx", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), FishFace)
        form.Show()

        form.cmdAction.PerformClick()
        Assert.Equal("Gestartet", form.lblStatus.Text)
        Assert.Equal("Lösung", form.cmdAction.Text)

        ' The error goes to lblStatus before any motor moves.
        Dim counts = {tx.GetCounter(Cnt.C1), tx.GetCounter(Cnt.C2), tx.GetCounter(Cnt.C3)}
        form.txtOP1.Text = "1x"
        form.txtOP2.Text = "2"
        form.cmdAction.PerformClick()
        Assert.Equal(Assert.ThrowsAny(Of Exception)(Function() CInt("1x")).Message, form.lblStatus.Text)
        Assert.Equal(counts, {tx.GetCounter(Cnt.C1), tx.GetCounter(Cnt.C2), tx.GetCounter(Cnt.C3)})

        ' While the keys are pressed, the caption marks the run, so HALT halts and closing waits.
        Dim caption = ""
        Dim ticker As New Timer With {.Interval = 500}
        AddHandler ticker.Tick, Sub()
                                    ticker.Stop()
                                    caption = form.cmdEnde.Text
                                End Sub
        ticker.Start()
        form.txtOP1.Text = "1"
        form.cmdAction.PerformClick()
        Assert.Equal("&HALT", caption)
        Assert.Equal("3", form.txtErgebnis.Text)
        Assert.Equal("OK, das war's", form.lblStatus.Text)

        ' Escape, as the form's label says, halts a run rather than clicking Lösung again.
        Dim escape = Message.Create(form.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero)
        AddHandler ticker.Tick, Sub() form.PreProcessMessage(escape)
        ticker.Start()
        form.cmdAction.PerformClick()
        Assert.True(tx.NotHalt)

        form.cmdEnde.PerformClick()
        Assert.False(form.Visible)
        File.Delete(inputs)
    End Sub

End Class
