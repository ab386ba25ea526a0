' Stand-in for the PureComponents NicePanel control: a Panel that draws in plain form what its
' style says: the body in the container colour, a header band with image and text, a footer band
' with text, a minimize and a close button. Gradients, shapes and flashing are drawn plain.

Namespace PureComponents.NicePanel

    Public Enum ImageClipArt
        None
    End Enum

    Public Enum ContainerImageSize
        Small
    End Enum

    Public Enum BorderStyle
        None
    End Enum

    Public Enum CaptionAlign
        Left
    End Enum

    Public Enum FillStyle
        Flat
    End Enum

    Public Enum Shape
        Rectangle
    End Enum

    Public Enum PanelHeaderSize
        Small = 16
    End Enum

    Public Enum MouseMoveTarget
        None
        Both
    End Enum

    Public Class HeaderImage
        Public Property ClipArt As ImageClipArt
        Public Property Image As Image
    End Class

    Public Class ContainerImage
        Inherits HeaderImage
        Public Property Alignment As ContentAlignment
        Public Property Size As ContainerImageSize
        Public Property Transparency As Integer
    End Class

    Public Class ContainerStyle
        Public Property BackColor As Color
        Public Property BaseColor As Color
        Public Property BorderColor As Color
        Public Property BorderStyle As BorderStyle
        Public Property CaptionAlign As CaptionAlign
        Public Property FadeColor As Color
        Public Property FillStyle As FillStyle
        Public Property FlashItemBackColor As Color
        Public Property FocusItemBackColor As Color
        Public Property Font As Font
        Public Property ForeColor As Color
        Public Property Shape As Shape
    End Class

    Public Class PanelHeaderStyle
        Public Property BackColor As Color
        Public Property ButtonColor As Color
        Public Property FadeColor As Color
        Public Property FillStyle As FillStyle
        Public Property FlashBackColor As Color
        Public Property FlashFadeColor As Color
        Public Property FlashForeColor As Color
        Public Property Font As Font
        Public Property ForeColor As Color
        Public Property Size As PanelHeaderSize
    End Class

    Public Class PanelStyle
        Public Property ContainerStyle As ContainerStyle
        Public Property FooterStyle As PanelHeaderStyle
        Public Property HeaderStyle As PanelHeaderStyle
    End Class

    Public Class NicePanel
        Inherits Panel

        Private _FooterText As String
        Private _DragStart As Point? = Nothing

        Public Event Minimizing As CancelEventHandler

        Public Property CloseButton As Boolean
        Public Property CollapseButton As Boolean
        Public Property ContainerImage As ContainerImage
        Public Property ContextMenuButton As Boolean
        Public Property FooterImage As HeaderImage
        Public Property HeaderImage As HeaderImage
        Public Property HeaderText As String
        Public Property IsExpanded As Boolean
        Public Property MinimizeButton As Boolean
        Public Property MouseMoveTarget As MouseMoveTarget
        Public Property OriginalFooterVisible As Boolean
        Public Property OriginalHeight As Integer
        Public Property Resizable As Boolean
        Public Property Style As PanelStyle

        Public Sub New()
            DoubleBuffered = True
        End Sub

        Public Property FooterText() As String
            Get
                Return _FooterText
            End Get
            Set(ByVal Value As String)
                _FooterText = Value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The body's colour, which the child controls take on as theirs.
        ''' </summary>
        Public Overrides Property BackColor() As Color
            Get
                If Style IsNot Nothing AndAlso Style.ContainerStyle IsNot Nothing Then Return Style.ContainerStyle.BackColor
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As Color)
                MyBase.BackColor = Value
            End Set
        End Property

        Private Function HeaderHöhe() As Integer
            If Style Is Nothing OrElse Style.HeaderStyle Is Nothing Then Return 0
            Return Style.HeaderStyle.Size
        End Function

        Private Function Knopf(ByVal Nummer As Integer) As Rectangle
            Dim Seite As Integer = HeaderHöhe() - 6
            Return New Rectangle(Width - Nummer * (Seite + 4) - 2, 3, Seite, Seite)
        End Function

        Private Function CloseKnopf() As Rectangle
            Return If(CloseButton, Knopf(1), Rectangle.Empty)
        End Function

        Private Function MinimizeKnopf() As Rectangle
            Return If(MinimizeButton, Knopf(If(CloseButton, 2, 1)), Rectangle.Empty)
        End Function

        Private Sub ZeichneBand(ByVal g As Graphics, ByVal Stil As PanelHeaderStyle, ByVal y As Integer, ByVal Bild As HeaderImage, ByVal Text As String)
            If Stil Is Nothing Then Exit Sub
            Dim Band As New Rectangle(0, y, Width, Stil.Size)
            Using Pinsel As New SolidBrush(Stil.BackColor)
                g.FillRectangle(Pinsel, Band)
            End Using
            Dim x As Integer = 4
            If Bild IsNot Nothing AndAlso Bild.Image IsNot Nothing Then
                Dim Seite As Integer = Stil.Size - 4
                g.DrawImage(Bild.Image, x, y + 2, Seite, Seite)
                x += Seite + 4
            End If
            TextRenderer.DrawText(g, Text, If(Stil.Font, Font), New Rectangle(x, y, Width - x - 4, Stil.Size), Stil.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
        End Sub

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            Using Pinsel As New SolidBrush(BackColor)
                e.Graphics.FillRectangle(Pinsel, ClientRectangle)
            End Using
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Style Is Nothing Then Exit Sub
            ZeichneBand(e.Graphics, Style.HeaderStyle, 0, HeaderImage, HeaderText)
            If Style.FooterStyle IsNot Nothing Then ZeichneBand(e.Graphics, Style.FooterStyle, Height - Style.FooterStyle.Size, FooterImage, FooterText)
            If Style.HeaderStyle Is Nothing Then Exit Sub
            Using Stift As New Pen(Style.HeaderStyle.ButtonColor, 2)
                Dim r As Rectangle = MinimizeKnopf()
                If MinimizeButton Then e.Graphics.DrawLine(Stift, r.Left + 2, r.Bottom - 2, r.Right - 2, r.Bottom - 2)
                r = CloseKnopf()
                If CloseButton Then
                    e.Graphics.DrawLine(Stift, r.Left + 2, r.Top + 2, r.Right - 2, r.Bottom - 2)
                    e.Graphics.DrawLine(Stift, r.Left + 2, r.Bottom - 2, r.Right - 2, r.Top + 2)
                End If
            End Using
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Exit Sub
            Dim Fenster As Form = FindForm()
            If CloseKnopf().Contains(e.Location) Then
                Fenster.Close()
            ElseIf MinimizeKnopf().Contains(e.Location) Then
                Dim Abbrechen As New CancelEventArgs
                RaiseEvent Minimizing(Me, Abbrechen)
                If Not Abbrechen.Cancel Then Fenster.WindowState = FormWindowState.Minimized
            ElseIf MouseMoveTarget = MouseMoveTarget.Both AndAlso e.Y < HeaderHöhe() Then
                _DragStart = e.Location
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _DragStart.HasValue Then
                Dim Fenster As Form = FindForm()
                Fenster.Location = New Point(Fenster.Left + e.X - _DragStart.Value.X, Fenster.Top + e.Y - _DragStart.Value.Y)
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            _DragStart = Nothing
        End Sub
    End Class

End Namespace
