' Runs a three-point light regulator on a FishFace controller from a Windows form. Pressing the
' action button opens the controller on the entered port, switches on the lamp, and then
' repeatedly reads the analog light sensor. It turns the motor one way below a band around the
' setpoint, the other way above it, and stops it inside the band. The loop ends when tx.Finish
' reports true. The Ende button's caption doubles as the running flag, which the halt and
' form-closing handlers both check.
Imports FishFaceTX


Public Class DreipunktunvVB

    '          Dreipunktunregelung mit dem Lichtsensor
    '

    ' Grundsaeches

    Private tx As New FishFace

    ' Sollwert und Istwert (real gemessener Wert)

    Private ReglerMotor As Mot = FishFaceTX.Mot.M1
    Private LichtSensor As Inp = FishFaceTX.Inp.I4
    Private LichtQuelle As Out = FishFaceTX.Out.O6

    ''' <summary>
    ''' The setpoint and band limits are written by the ValueChanged handler and read by the control
    ''' loop.
    ''' </summary>
    Dim Sollwert As Integer
    Dim LimitHigh As Integer
    Dim LimitLow As Integer
    Dim ActualValue As Integer

    Private Sub numSollWert_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numSollWert.ValueChanged

        Sollwert = Me.numSollWert.Value

        ' Example: setpoint 700 gives a band of 600 to 800.
        LimitHigh = Sollwert + 100
        LimitLow = Sollwert - 100

    End Sub

    Private Sub Action()

        ' Assigning a different value raises ValueChanged, which recomputes the limits before the
        ' loop starts.
        Me.numSollWert.Value = 700


        ' Lampe einschalten
        tx.SetLamp(LichtQuelle, Dir.On)

        ' Stabilisierung nach power-on

        tx.Pause(1234)

        Do
            ' Regelverfahren

            ActualValue = tx.GetAnalog(LichtSensor)


            lblIstwert.Text = ActualValue.ToString

            ' With the 600 to 800 band, a reading of 550 drives the motor right. Readings of
            ' exactly 600 or 800 stop it.
            If ActualValue < LimitLow Then
                tx.SetMotor(ReglerMotor, Dir.Right, 400)
            ElseIf ActualValue > LimitHigh Then
                tx.SetMotor(ReglerMotor, Dir.Left, 400)
            Else
                tx.SetMotor(ReglerMotor, Dir.Off)
            End If

            ' Regulierungsabstand

            tx.Pause(111)



        Loop Until tx.Finish

    End Sub

    Private Sub cmdAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAction.Click

        Try

            ' A FishFaceException from here or from Action is shown in a message box. Finally
            ' still closes the controller and restores the buttons.
            tx.OpenController(txtComName.Text)

            cmdAction.Enabled = False
            cmdEnde.Text = "&HALT"

            lblStatus.Text = "--- Bei der Arbeit ---"

            Action()

        Catch ex As FishFaceException

            MsgBox(ex.Message)

        Finally

            ' Steuerverbindung zuletzt unterbrechen

            tx.CloseController()

            cmdAction.Enabled = True
            cmdEnde.Text = "&ENDE"
            lblStatus.Text = "--- Auf ein Neues ---"

            ' Focus sonstwohin verschieben
            ' (angesichts der Cancel-Leiste)

            cmdEnde.Focus()


        End Try

    End Sub

    Private Sub cmdEnde_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnde.Click

        ' While running, this button sets NotHalt instead of closing the form.
        If cmdEnde.Text = "&HALT" Then
            tx.NotHalt = True
        Else
            Me.Close()
        End If

    End Sub


    Private Sub frmClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' ACHTUNG ! Diese Prozedur als Eingang in die anderen FishFace-Projekte kopieren.
        ' Sie verhindert, dass die Dialogbox waehrend des Interface-Betriebs geschlossen werden kann.

        If cmdEnde.Text = "&HALT" Then
            ' Closing the form is refused while a run is in progress.
            e.Cancel = True
        End If

    End Sub

End Class
