' Stand-in for the NETXP controls: XPButton is a plain Button with a light face, NotifyIconEx
' hands on to Windows Forms' NotifyIcon.

Namespace NETXP.Controls
    Public Class XPButton
        Inherits Button

        Public Sub New()
            BackColor = SystemColors.Control
        End Sub
    End Class
End Namespace

Namespace NETXP.Components
    Public Class NotifyIconEx
        Inherits Component

        Private WithEvents _NotifyIcon As New NotifyIcon

        Public Event DoubleClick As EventHandler

        Public Property Icon() As Icon
            Get
                Return _NotifyIcon.Icon
            End Get
            Set(ByVal Value As Icon)
                _NotifyIcon.Icon = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return _NotifyIcon.Text
            End Get
            Set(ByVal Value As String)
                _NotifyIcon.Text = Value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return _NotifyIcon.Visible
            End Get
            Set(ByVal Value As Boolean)
                _NotifyIcon.Visible = Value
            End Set
        End Property

        Private Sub _NotifyIcon_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles _NotifyIcon.DoubleClick
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _NotifyIcon.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
