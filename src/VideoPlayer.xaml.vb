''' <summary>
''' Plays one custom slide video. The Booleans follow the MediaElement's own events, and the
''' Video* events tell the presenter controls when they change.
''' </summary>
Public Class VideoPlayer

    Private Controller As New Controller
    Private StartHidden As Boolean = False

    Public MediaPlaying As Boolean = False
    Public MediaLoaded As Boolean = False
    Public MediaFailed As Boolean = False
    Public MediaEnded As Boolean = False

    Public Event VideoPlaying()
    Public Event VideoPaused()
    Public Event VideoEnded()
    Public Event VideoLoaded()
    Public Event VideoFailed()


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub


    Public Sub New(Path As String, StartHidden As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        Me.StartHidden = StartHidden
        MediaElementVideo.Source = New Uri(Path, UriKind.RelativeOrAbsolute)
    End Sub


    Public Sub PlayMedia()
        ' A video that has ended starts again from the beginning.
        If MediaEnded Then MediaElementVideo.Position = TimeSpan.Zero
        MediaElementVideo.Play()
        MediaPlaying = True
        MediaEnded = False
        RaiseEvent VideoPlaying()
    End Sub


    Public Sub PlayPauseMedia()
        If MediaPlaying Then
            MediaElementVideo.Pause()
            MediaPlaying = False
            RaiseEvent VideoPaused()
        Else
            PlayMedia()
        End If
    End Sub


    Private Sub VideoPlayer_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' With LoadedBehavior Manual the media opens on the first Play or Pause. A slide that
        ' starts hidden, or autoplay turned off, opens it paused on its first frame.
        If MediaElementVideo.Source IsNot Nothing Then
            If Controller.Preferences().MediaAutoPlay And Not StartHidden Then
                PlayMedia()
            Else
                MediaElementVideo.Pause()
            End If
        End If
    End Sub


    Private Sub VideoPlayer_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        ' UnloadedBehavior Close shuts the media when the slide is removed.
        MediaPlaying = False
        MediaLoaded = False
    End Sub


    Private Sub MediaElementVideo_MediaOpened(sender As Object, e As RoutedEventArgs) Handles MediaElementVideo.MediaOpened
        MediaLoaded = True
        MediaFailed = False
        RaiseEvent VideoLoaded()
    End Sub


    Private Sub MediaElementVideo_MediaEnded(sender As Object, e As RoutedEventArgs) Handles MediaElementVideo.MediaEnded
        MediaPlaying = False
        MediaEnded = True
        RaiseEvent VideoEnded()
    End Sub


    Private Sub MediaElementVideo_MediaFailed(sender As Object, e As ExceptionRoutedEventArgs) Handles MediaElementVideo.MediaFailed
        MediaPlaying = False
        MediaLoaded = False
        MediaFailed = True
        Controller.LogEvent("VideoPlayer - MediaFailed", e.ErrorException)
        RaiseEvent VideoFailed()
    End Sub

End Class
