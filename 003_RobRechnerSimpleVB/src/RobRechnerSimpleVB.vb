Option Explicit On 
Option Strict On

Imports FishFaceTX.FishFace
Imports FishFaceTX


Public Class RobRechnerSimpleVB

    ' Dies ist eine Demo-VB-Anwendung. Sie fährt Koordinaten zu Tasten eines Taschenrechners an.
    ' Die Taschenrechnerposition wird durch Taster festgelegt (Rob auf Home-Position fahren, 
    ' Taster fahren, Taster für Zeilenzeröffnung und eben jenen Taster anfahren)
    ' Es wird eine einfache Additionsaufgabe gerechnet, Eingabe zwei Zahlen (bis 5 Stellen je)
    ' Der Rechner berechnet die Tasterpositionen und merkt sich diese in einem
    ' Positionsfeld.
    '
    ' Ein Endanschlagstaster (für die Homeposition) gehört ebenfalls zur Ausrüstung.

    Private tx As New FishFaceTX.FishFace

    ' Constant und Variablendefs

    Const xMotor As FishFaceTX.Mot = FishFaceTX.Mot.M1
    Const yMotor As FishFaceTX.Mot = FishFaceTX.Mot.M2
    Const taster As FishFaceTX.Mot = FishFaceTX.Mot.M3
    Const tEnd As FishFaceTX.Inp = FishFaceTX.Inp.I3

    Const txFull As Integer = 512


    ' X-Achse
    Const xMax As Integer = 1040
    Dim xStart As Integer = 0
    Dim xDest As Integer = 0
    ' Y-Achse
    Const yMax As Integer = 1040
    Dim yStart As Integer = 0
    Dim yDest As Integer = 0

    ' Positionsfeld fixe Positionen des Rechners
    Dim TasPos(,) As Integer = {{&H3AC, &H136}, {&H334, &H136}, {&H334, &H24E}, {&H334, &H302}, _
                                {&H294, &H172}, {&H294, &H24E}, {&H294, &H302}, {&H212, &H172}, _
                                {&H212, &H24E}, {&H212, &H302}, {&H3AC, &H3F2}, {&H3AC, &H302}, {&H3AC, &HB4}}

#Region "Private functions and Procedures"

    Private Sub TasterGo()
        ' Fährt den Taster jeweils vor um eine immer gleiche Haptickbewegung im Rechner zu haben
        tx.SetMotor(taster, FishFaceTX.Dir.Right)      ' Taster entgegen der Tasterposition fahren
        ' The press reverses only after input tEnd closes, then returns for a fixed 555 ms.
        tx.WaitForInput(tEnd)                          ' Kontakt abwarten
        tx.SetMotor(taster, FishFaceTX.Dir.Left)       ' Taster zurückdrehen
        tx.Pause(555)                                  ' Pausezeit
        tx.SetMotor(taster, FishFaceTX.Dir.Off)        ' Taster stoppen
    End Sub

    Private Sub MoveHome()
        ' Rob in home-Position bringen, das erfolgt nach dem Einschalten aber noch ohne Koordinatenaktion
        ' durch Fahren in die Mechanische Homeposition

        ' Die Koordinaten müssen nachgeführt werden ( immer zum Verständnis der Sachlage )
        xDest = 0                                                           ' Ziel
        yDest = 0
        ' 9999 is far beyond the 1040 range, so the move covers the whole axis from any position.
        tx.StartRobMotor(xMotor, FishFaceTX.Dir.Left, txFull, 9999)         ' X-Motor in Endposition fahren
        tx.StartRobMotor(yMotor, FishFaceTX.Dir.Left, txFull, 9999)         ' Y-Motor in Endposition fahren
        tx.WaitForMotors(New FishFaceTX.Mot() {xMotor, yMotor})             ' Warten bis Motoren auf Endposition 
        ' MoveTo computes every move relative to these values, so they must be 0 right after
        ' homing.
        xStart = 0                                                          ' Aktuelle Homeposition der Motoren
        yStart = 0

    End Sub

    Private Sub MoveTo(ByVal x As Integer, ByVal y As Integer)
        Dim z As Integer
        Dim vzx = 1
        Dim vzy = 1

        ' Korrekte Koordinaten bestimmen (es kann immer nur die Endstellung erreicht werden, wichtig für
        ' die weitere Positionspflege (Zielkoordinatenpflege)

        If x > xMax Then xDest = xMax Else xDest = x    ' Maximum einstellen, wird bei x > xMax auf xMax eingestellt.
        ' Only the upper bound is clamped. If xDest equals xStart, no motor is started for this
        ' axis.
        If xDest > xStart Then
            ' Vorwärts Fahrt
            tx.StartMotor(xMotor, FishFaceTX.Dir.Right, txFull, xDest - xStart)
            vzx = 1
        Else
            If xStart - xDest > 0 Then
                tx.StartRobMotor(xMotor, FishFaceTX.Dir.Left, txFull, xStart - xDest)
                vzx = -1
            End If
        End If

        If y > yMax Then yDest = yMax Else yDest = y        ' Y-Richtung genauso
        If yDest > yStart Then
            tx.StartMotor(yMotor, FishFaceTX.Dir.Right, txFull, yDest - yStart)
            vzy = 1
        Else
            If yStart - yDest > 0 Then
                tx.StartRobMotor(yMotor, FishFaceTX.Dir.Left, txFull, yStart - yDest)
                vzy = -1
            End If
        End If

        ' Both axes were started before either wait, so they travel together. X is collected
        ' first, then Y.
        z = tx.WaitForMotor(xMotor)         ' Auf Xmotor warten
        ' The value WaitForMotor returns is added in the direction of travel. For example, moving
        ' right from 0 with xDest = 500 and a return of 3 gives xStart = 503. If the axis did not
        ' move, vzx stays 1.
        xStart = xDest + z * vzx            ' Effektive neue Position
        z = tx.WaitForMotor(yMotor)         ' Ymotor
        yStart = yDest + z * vzy
    End Sub

#End Region

#Region "Eventhandlers"

    Private Sub cmdAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAction.Click
        ' Nur zur Demo des Interfaces, es werden Positionen angefahren.

        Dim i1 As Integer
        Dim op1 As Integer
        Dim op2 As Integer
        Dim anz As Integer
        ' Holds 25 entries: the start key, both operands' digits, plus and equals. For "12345" +
        ' "678" that is 11 entries, so anz = 10. More than 22 digits in total overflow the array,
        ' and the error is shown in lblStatus.
        Dim erg(24) As Integer

        Try
            ' The button caption doubles as the state: START opens and homes, Lösung presses the
            ' keys.
            If cmdAction.Text = "START" Then

                tx.OpenController(txtComName.Text)                      ' Port öffnen

                ' cmdEnde_Click and frmClosing compare against exactly "&HALT".
                cmdEnde.Text = "&HALT"
                lblStatus.Text = "--- Fährt auf Home-Position ---"
                ' Die Taster in sich einfahren zum Zurücksetzen auf 0
                TasterGo()
                MoveHome()
                ' Jetzt auf Endposition den Taster
                MoveTo(TasPos(12, 0), TasPos(12, 1))
                ' Einmal ausprobieren als Tastendruck
                TasterGo()
                lblStatus.Text = "Gestartet"
                cmdEnde.Text = "ENDE"
                cmdAction.Text = "Lösung"
                cmdEnde.Focus()
            ElseIf cmdAction.Text = "Lösung" Then

                ' Lösungsart : Jede Ziffer ist den indizierten Koordinaten zuzuordnen derart, daß
                ' die Rechnertasten angefahren werden. Dazu wird eine Koordinatenliste aufgebaut
                ' und letztendlich abgearbeitet bis alle Positionen angefahren sind.
                ' Zuordnung : nur Zahlen und eine Addition

                op1 = CInt(txtOP1.Text)
                op2 = CInt(txtOP2.Text)
                anz = 0

                ' TasPos rows 0 to 9 are the digit keys, 10 is plus, 11 is equals and 12 is the
                ' start position. Entry 0 is pressed too.
                erg(anz) = 12                           ' Taschenrechnermitte rechts fahren zum Start.
                ' Erste Ziffer aufbauen
                For i1 = 0 To txtOP1.Text.Length - 1
                    anz += 1
                    erg(anz) = CInt(txtOP1.Text.Substring(i1, 1))
                Next

                ' Additionszeichen
                anz += 1
                erg(anz) = 10
                ' Zweite Ziffer aufbauen
                For i1 = 0 To txtOP2.Text.Length - 1
                    anz += 1
                    erg(anz) = CInt(txtOP2.Text.Substring(i1, 1))
                Next

                ' Endbetätigung : 11 = Gleich
                anz += 1
                erg(anz) = 11

                cmdEnde.Text = "&HALT"
                lblStatus.Text = "Kontrolle mit dem Taschenrechner"

                ' Jetzt die Koordinaten abarbeiten, nur Taster anfahren
                For i1 = 0 To anz
                    MoveTo(TasPos(erg(i1), 0), TasPos(erg(i1), 1))
                    ' Taster betätigen
                    TasterGo()
                Next


                ' Damit ist das Ergebnis fertig
                txtErgebnis.Text = CStr(op1 + op2)

                lblStatus.Text = "OK, das war's"
                cmdEnde.Text = "ENDE"
            End If
        Catch ex As FishFaceException
            ' FishFace errors get a message box; all other errors go to the status label.
            MsgBox(ex.Message)
        Catch ex As Exception
            lblStatus.Text = ex.Message
        End Try

    End Sub

    Private Sub cmdEnde_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnde.Click
        ' Entweder Halt der Laufenden Bewegungen oder Programm beenden
        If cmdEnde.Text = "&HALT" Then
            tx.NotHalt = True
        Else
            tx.CloseController()    ' Controller entladen
            Me.Close()              ' Programm auch
        End If
    End Sub

    Private Sub frmClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Schließen verhindern, solange der Rob fährt, sonst Controller entladen
        If cmdEnde.Text = "&HALT" Then
            ' Keeps the window open while the caption marks a running move.
            e.Cancel = True
        Else
            tx.CloseController()
        End If
    End Sub

#End Region

End Class
