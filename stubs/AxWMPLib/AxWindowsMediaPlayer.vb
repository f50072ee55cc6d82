' Stand-in for Windows Media Player's ActiveX control and its interop (AxWMPLib, WMPLib), which
' need COM and Windows. It plays nothing: it keeps URL, playState, status and fullScreen as a
' player would and raises StatusChange when the state changes.

Namespace WMPLib
    Public Enum WMPPlayState
        wmppsStopped
        wmppsPlaying
    End Enum
End Namespace

Namespace AxWMPLib
    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private m_URL As String = ""

        Public Event StatusChange As EventHandler

        Public Property OcxState As AxHost.State
        Public Property fullScreen As Boolean
        Public Property playState As WMPLib.WMPPlayState
        Public Property status As String = ""

        ' A media URL starts playing; "" stops the player.
        Public Property URL As String
            Get
                Return m_URL
            End Get
            Set(ByVal value As String)
                m_URL = value
                If value = "" Then
                    playState = WMPLib.WMPPlayState.wmppsStopped
                    status = "Stopped"
                Else
                    playState = WMPLib.WMPPlayState.wmppsPlaying
                    status = "Playing " & value
                End If
                RaiseEvent StatusChange(Me, EventArgs.Empty)
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
