' Stand-in for System.Speech.Synthesis (System.Speech.dll, the Windows speech engine), which Mono
' does not have. There is no voice device here: the one installed voice speaks nowhere. Used by
' Kernel_common.vb:11 (mSpeech), Kernel_common.Checks_and_speech.vb Speak_it, Kernel_common.Error_display.vb and
' Kernel_common.Version_check.vb.

Imports System.Collections.ObjectModel

Namespace Global.System.Speech.Synthesis

    ''' <summary>
    ''' A speech synthesizer with a single voice and no sound output.
    ''' </summary>
    Public Class SpeechSynthesizer

        ''' <summary>
        ''' The name of the only installed voice: it is silent, as there is no voice device.
        ''' </summary>
        Private Const Silent_voice_name As String = "Template silent voice"

        Private Shared ReadOnly mVoices As New ReadOnlyCollection(Of InstalledVoice)(
            New InstalledVoice() {New InstalledVoice(New VoiceInfo(Silent_voice_name))})

        Private mVoice As VoiceInfo = mVoices(0).VoiceInfo

        ''' <summary>
        ''' The voices this synthesizer can speak with.
        ''' </summary>
        Public Function GetInstalledVoices() As ReadOnlyCollection(Of InstalledVoice)
            Return mVoices
        End Function

        ''' <summary>
        ''' The voice in use.
        ''' </summary>
        Public ReadOnly Property Voice As VoiceInfo
            Get
                Return mVoice
            End Get
        End Property

        ''' <summary>
        ''' Uses the installed voice of that name. As in System.Speech, a name that no installed
        ''' voice has throws ArgumentException "Cannot set voice. ..." and the voice stays as it was.
        ''' </summary>
        Public Sub SelectVoice(name As String)
            If name Is Nothing Then Throw New ArgumentNullException(NameOf(name))
            For Each tVoice As InstalledVoice In mVoices
                If String.Equals(tVoice.VoiceInfo.Name, name, StringComparison.Ordinal) Then
                    mVoice = tVoice.VoiceInfo
                    Exit Sub
                End If
            Next
            Throw New ArgumentException("Cannot set voice. No matching voice is installed or the voice was disabled.", NameOf(name))
        End Sub

        ''' <summary>
        ''' Says textToSpeak and returns when it has been said (at once, as nothing is heard).
        ''' </summary>
        Public Sub Speak(textToSpeak As String)
            If textToSpeak Is Nothing Then Throw New ArgumentNullException(NameOf(textToSpeak))
        End Sub

        ''' <summary>
        ''' Says textToSpeak without waiting (it is said at once); the returned prompt stands for it.
        ''' </summary>
        Public Function SpeakAsync(textToSpeak As String) As Prompt
            Speak(textToSpeak)
            Return New Prompt()
        End Function

    End Class

    ''' <summary>
    ''' One voice installed for the synthesizer.
    ''' </summary>
    Public Class InstalledVoice

        Friend Sub New(tInfo As VoiceInfo)
            VoiceInfo = tInfo
        End Sub

        Public ReadOnly Property VoiceInfo As VoiceInfo

    End Class

    ''' <summary>
    ''' The description of a voice.
    ''' </summary>
    Public Class VoiceInfo

        Friend Sub New(tName As String)
            Name = tName
        End Sub

        Public ReadOnly Property Name As String

    End Class

    ''' <summary>
    ''' What SpeakAsync queued (the code discards it).
    ''' </summary>
    Public Class Prompt

        Friend Sub New()
        End Sub

    End Class

End Namespace
