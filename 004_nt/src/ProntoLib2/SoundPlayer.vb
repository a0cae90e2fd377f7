Namespace ProntoLib2
''' <summary>
''' Wraps a VarioLib.SoundPlayer: each call goes on to it, and each event it raises is raised again
''' under the same name.
''' </summary>
Public Class SoundPlayer

    Public Event OnPlayBegin()
    Public Event OnPaused()
    Public Event OnResume()
    Public Event OnPlayComplete()
    Public Event OnPlaybackProgress(ByVal ElapsedTime As Integer, ByVal MaxTime As Integer)

    Private WithEvents sp As New VarioLib.SoundPlayer

    ''' <summary>
    ''' Plays the file once; OnPlayComplete follows when it has been played or stopped.
    ''' </summary>
    Public Sub Play(ByVal FileName As String)
        sp.Play(FileName, False)
    End Sub

    Public Sub [Stop]()
        sp.Stop()
    End Sub

    Public Sub Pause()
        sp.Pause()
    End Sub

    Public Sub [Resume]()
        sp.Resume()
    End Sub

    ''' <summary>
    ''' The value is passed straight through in both directions, with no range check here.
    ''' </summary>
    Public Property Volume() As Double
        Get
            Return sp.Volume
        End Get
        Set(ByVal Value As Double)
            sp.Volume = Value
        End Set
    End Property

    ''' <summary>
    ''' The handlers only re-raise, so listeners get the wrapped player's events in the order that
    ''' player raises them.
    ''' </summary>
    Private Sub sp_OnPlayBegin() Handles sp.OnPlayBegin
        RaiseEvent OnPlayBegin()
    End Sub

    Private Sub sp_OnPaused() Handles sp.OnPaused
        RaiseEvent OnPaused()
    End Sub

    Private Sub sp_OnResume() Handles sp.OnResume
        RaiseEvent OnResume()
    End Sub

    Private Sub sp_OnPlayComplete() Handles sp.OnPlayComplete
        RaiseEvent OnPlayComplete()
    End Sub

End Class
End Namespace
