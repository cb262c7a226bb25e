Namespace My.Resources
''' <summary>
''' The program's sounds, embedded from the Resources folder. Both are short placeholder tones.
''' </summary>
Friend Module Resources
    Friend ReadOnly Property TickSound As IO.Stream
        Get
            Return Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("TickSound.wav")
        End Get
    End Property

    Friend ReadOnly Property AlarmSound As IO.Stream
        Get
            Return Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("AlarmSound.wav")
        End Get
    End Property
End Module
End Namespace
