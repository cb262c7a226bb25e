Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace EldaRex
Class Timer
    ''' <summary>
    ''' Total remaining seconds; minutes and seconds only mirror it for the text boxes. The default
    ''' of 60 shows as 01:00.
    ''' </summary>
    Dim time As Integer = 60
    Dim minutes As Integer = 1
    Dim seconds As Integer = 0
    Dim running As Boolean = False
    Dim tickTimer As System.Windows.Threading.DispatcherTimer
    Dim secondSound As System.Media.SoundPlayer
    Dim timeOverSound As System.Media.SoundPlayer


    ''' <summary>
    ''' Builds the sound players and the one-second timer without starting it, so TimerStart,
    ''' TimerStop and Exits rely on this handler having run. With running still False, StartStop
    ''' shows Start1 and hides Stop1.
    ''' </summary>
    Private Sub Load(sender As Object, e As System.EventArgs)
        secondSound = New System.Media.SoundPlayer(My.Resources.TickSound)
        timeOverSound = New System.Media.SoundPlayer(My.Resources.AlarmSound)
        StartStop()

        ' Create the DispatcherTimer
        tickTimer = New System.Windows.Threading.DispatcherTimer()

        ' Set the interval to 1 second
        tickTimer.Interval = TimeSpan.FromSeconds(1)

        ' Set the event handler
        AddHandler tickTimer.Tick, AddressOf TimerTick
    End Sub

    Private Sub TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim value As Integer
        ' A box that fails to parse keeps its last value. For example, "2" and "30" give 150
        ' seconds.
        If Integer.TryParse(TextBox1.Text, value) AndAlso minutes <> value Then
            minutes = value
        End If
        If Integer.TryParse(TextBox2.Text, value) AndAlso seconds <> value Then
            seconds = value
        End If
        time = minutes * 60 + seconds
    End Sub
    Private Sub UpDown(sender As Object, e As RoutedEventArgs)
        Dim clickedButton As Button = CType(sender, Button)
        ' The button's Name picks the step. Any other name changes nothing but still redraws.
        Select Case clickedButton.Name
            Case "Mup"
                time += 60
            Case "Mdown"
                ' A minute is taken off only when a full minute remains, so time never goes
                ' negative.
                If time >= 60 Then
                    time -= 60
                End If
            Case "Sup"
                time += 1
            Case "Sdown"
                ' Stepping seconds down from zero wraps to 59 instead of going negative.
                If time <= 0 Then
                    time = 59
                Else
                    time -= 1
                End If
        End Select
        ShowMinutesSeconds()
    End Sub
    Private Sub ShowMinutesSeconds()
        If time <= 0 Then
            time = 0
        End If
        ' For example, 125 becomes 02 and 05. Setting the boxes raises TextChanged, which rebuilds
        ' the same total.
        minutes = time \ 60
        seconds = time Mod 60

        TextBox1.Text = minutes.ToString("D2")
        TextBox2.Text = seconds.ToString("D2")
    End Sub
    Private Sub StartStop()
        If running Then
            Start1.Visibility = Visibility.Hidden
            Stop1.Visibility = Visibility.Visible
        Else
            Stop1.Visibility = Visibility.Hidden
            Start1.Visibility = Visibility.Visible
        End If
    End Sub
    Private Sub TimerTick(sender As Object, e As EventArgs)
        ' A tick sounds once time has dropped to 10 or fewer seconds. The tick that finds 1 or
        ' less ends the countdown and plays the alarm.
        If time > 1 Then
            time -= 1
            If time <= 10 Then
                secondSound.Play()
            End If
        Else
            time = 0
            tickTimer.Stop()
            running = False
            timeOverSound.Play()
        End If
        ShowMinutesSeconds()
        StartStop()
    End Sub
    Private Sub TimerStart(sender As Object, e As RoutedEventArgs)
        tickTimer.Start()
        running = True
        StartStop()
    End Sub
    Private Sub TimerStop(sender As Object, e As RoutedEventArgs)
        tickTimer.Stop()
        running = False
        StartStop()
    End Sub

    Private Sub Window_MouseMove(sender As Object, e As MouseEventArgs)
        If e.LeftButton = MouseButtonState.Pressed Then
            ' Holding the left button while moving drags the window.
            Me.DragMove()
        End If
    End Sub

    Private Sub Exits(sender As Object, e As RoutedEventArgs)
        ' The timer is stopped before closing so it raises no further ticks.
        tickTimer.Stop()
        Me.Close()
    End Sub

End Class
End Namespace
