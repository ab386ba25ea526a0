' Shared drawing helpers for Windows Forms: a gradient fill drawn during a form's Paint event, a
' rounded clip region for a form or control, and a window drag started through User32. The methods
' share no state and can be called in any order.
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D

Public Class Grafik



#Region "API-Aufrufe"

    Private Declare Sub ReleaseCapture Lib "User32" ()
    Private Declare Function SendMessage Lib "User32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Object) As Long

    ''' <summary>
    ''' WM_NCLBUTTONDOWN with HTCAPTION reports a left button press on the caption area.
    ''' </summary>
    Private Const WM_NCLBUTTONDOWN = &HA1
    Private Const HTCAPTION = 2
#End Region

#Region "Grafik Methoden"
    'Hinzufügen eines Farbverlaufs auf eine Form
    Public Shared Sub Farbverlauf(ByVal Fenster As System.Windows.Forms.Form, ByVal e As System.Windows.Forms.PaintEventArgs, ByVal Farbe1 As System.Drawing.Color, ByVal Farbe2 As System.Drawing.Color, ByVal Richtung As Drawing2D.LinearGradientMode)
        ' The rectangle uses the form's outer Width and Height, so the gradient covers the whole
        ' client area. The brush is disposed right after the fill because a new one is made on
        ' every paint.
        Dim r As New Rectangle(0, 0, Fenster.Width, Fenster.Height)
        Dim Farbverlauf As New LinearGradientBrush(r, Farbe1, Farbe2, Richtung)
        e.Graphics.FillRectangle(Farbverlauf, r)
        Farbverlauf.Dispose()
    End Sub
    'Abrunden eines Steuerelementes.
    Public Shared Sub Abrunden(ByVal Objekt As Object, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal radius As Integer)
        ' Traces a rounded rectangle clockwise, from the top edge: each arc is a quarter turn
        ' inside a radius-by-radius square at one corner. For x=0, y=0, width=100, height=50,
        ' radius=20, the top line runs from 20 to 80 and the top-right arc sits in the square at
        ' (80, 0). Objekt is late bound, so it must expose a settable Region.
        Dim gp As New Drawing2D.GraphicsPath
        gp.AddLine(x + radius, y, x + width - radius, y)
        gp.AddArc(x + width - radius, y, radius, radius, 270, 90)
        gp.AddLine(x + width, y + radius, x + width, y + height - radius)
        gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90)
        gp.AddLine(x + width - radius, y + height, x + radius, y + height)
        gp.AddArc(x, y + height - radius, radius, radius, 90, 90)
        gp.AddLine(x, y + height - radius, x, y + radius)
        gp.AddArc(x, y, radius, radius, 180, 90)
        gp.CloseFigure()
        Objekt.region = (New Region(gp))
        gp.Dispose()
    End Sub
    'Schiebt das angegebene Objekt die Form.
    'Einsetzbar für buttons, labels...
    Public Shared Sub Objektverschieben(ByVal Objekt)
        ' Releasing capture first lets Windows start a caption drag of the window whose Handle is
        ' passed, so it follows the mouse; call it from a MouseDown handler.
        ReleaseCapture()
        SendMessage(Objekt.Handle.ToInt32, WM_NCLBUTTONDOWN, HTCAPTION, 0&)
    End Sub

#End Region


End Class
