' Runs a minutes-and-seconds countdown in a draggable window, with totalSeconds as the one count
' that the text boxes, arrow buttons and timer all change. UpdateDisplay splits that count back
' into the two zero-padded boxes. Start runs a one-second DispatcherTimer whose ticks decrement
' the count, play a tick sound through the last ten seconds, and stop with an alarm at zero.
' UpdateButtons swaps Start and Pause by isRunning.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Media

Namespace App
Public Class CountdownWindow
    ''' <summary>
    ''' Main remaining time; minutes and seconds are its split form, used for display and text
    ''' parsing.
    ''' </summary>
    Private totalSeconds As Integer = 60
    Private minutes As Integer = 1
    Private seconds As Integer = 0
    Private isRunning As Boolean = False
    Private countdownTimer As DispatcherTimer
    Private tickSound As SoundPlayer
    Private alarmSound As SoundPlayer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sounds and timer are created here, so the Start, Pause and Close handlers depend on the
    ''' window having loaded first.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As EventArgs)
        tickSound = New SoundPlayer(My.Resources.TickSound)
        alarmSound = New SoundPlayer(My.Resources.AlarmSound)
        UpdateButtons()
        countdownTimer = New DispatcherTimer()
        countdownTimer.Interval = TimeSpan.FromSeconds(1)
        AddHandler countdownTimer.Tick, AddressOf CountdownTimer_Tick
    End Sub

    ''' <summary>
    ''' A box that won't parse keeps its previous part. Typing 2 and 75 gives 195 seconds, shown as
    ''' 03:15 only at the next UpdateDisplay, whose own Text writes re-enter here harmlessly.
    ''' </summary>
    Private Sub TimeTextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim value As Integer
        If Integer.TryParse(MinutesTextBox.Text, value) AndAlso minutes <> value Then
            minutes = value
        End If
        If Integer.TryParse(SecondsTextBox.Text, value) AndAlso seconds <> value Then
            seconds = value
        End If
        totalSeconds = minutes * 60 + seconds
    End Sub

    Private Sub AdjustButton_Click(sender As Object, e As RoutedEventArgs)
        ' All four arrow buttons share this handler and are told apart by control name.
        Select Case CType(sender, Button).Name
            Case "MinuteUpButton"
                totalSeconds += 60
            Case "MinuteDownButton"
                If totalSeconds >= 60 Then
                    totalSeconds -= 60
                End If
            Case "SecondUpButton"
                totalSeconds += 1
            Case "SecondDownButton"
                ' Stepping down from zero wraps to 59 seconds instead of going negative.
                If totalSeconds <= 0 Then
                    totalSeconds = 59
                Else
                    totalSeconds -= 1
                End If
        End Select
        UpdateDisplay()
    End Sub

    Private Sub UpdateDisplay()
        If totalSeconds <= 0 Then
            totalSeconds = 0
        End If
        ' For example, 125 seconds becomes 02 and 05.
        minutes = totalSeconds \ 60
        seconds = totalSeconds Mod 60
        MinutesTextBox.Text = minutes.ToString("00")
        SecondsTextBox.Text = seconds.ToString("00")
    End Sub

    Private Sub UpdateButtons()
        If isRunning Then
            StartButton.Visibility = Visibility.Hidden
            PauseButton.Visibility = Visibility.Visible
            Return
        End If
        PauseButton.Visibility = Visibility.Hidden
        StartButton.Visibility = Visibility.Visible
    End Sub

    Private Sub CountdownTimer_Tick(sender As Object, e As EventArgs)
        ' A count of 1 or less ends the run, so ticks sound on the counts 10 down to 1, and 1 goes
        ' straight to the alarm. Starting at 0 sounds the alarm after one second.
        If totalSeconds > 1 Then
            totalSeconds -= 1
            If totalSeconds <= 10 Then
                tickSound.Play()
            End If
        Else
            totalSeconds = 0
            countdownTimer.Stop()
            isRunning = False
            alarmSound.Play()
        End If
        UpdateDisplay()
        UpdateButtons()
    End Sub

    Private Sub StartButton_Click(sender As Object, e As RoutedEventArgs)
        countdownTimer.Start()
        isRunning = True
        UpdateButtons()
    End Sub

    Private Sub PauseButton_Click(sender As Object, e As RoutedEventArgs)
        countdownTimer.Stop()
        isRunning = False
        UpdateButtons()
    End Sub

    Private Sub Window_MouseMove(sender As Object, e As MouseEventArgs)
        If e.LeftButton = MouseButtonState.Pressed Then
            DragMove()
        End If
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As RoutedEventArgs)
        ' Stops the timer before closing so it fires no more ticks.
        countdownTimer.Stop()
        Close()
    End Sub
End Class
End Namespace
