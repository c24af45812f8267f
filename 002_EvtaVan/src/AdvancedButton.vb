' Draws a flat owner-painted button that shows either a bitmap or a filled, outlined rectangle,
' and switches between an off look and an on look. Mouse down toggles the on flag and repaints.
' Mouse up always clears the flag, repaints and raises the control's own parameterless Click
' event, so the on look shows only while the button is held.
Imports System.Drawing

Public Class AdvancedButton
    Inherits Control
    Event Click()
    Private _Icon As Bitmap
    Private _IconOn As Bitmap
    Private _On As Boolean
    ''' <summary>
    ''' Only the Icon setter sets this flag. While it is False, the off state is drawn as a red box
    ''' with a black outline instead of the bitmap.
    ''' </summary>
    Private IsGraphic As Boolean
    Private IsGraphicOn As Boolean
    Public Property Icon() As Bitmap
        Get
            Return _Icon
        End Get
        Set(ByVal Value As Bitmap)
            IsGraphic = True
            _Icon = Value
        End Set
    End Property
    Public Property IconOn() As Bitmap
        Get
            Return _IconOn
        End Get
        Set(ByVal Value As Bitmap)
            IsGraphicOn = True
            _IconOn = Value
        End Set
    End Property
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        PaintControl()
    End Sub

    Private Sub PaintControl()
        Dim g As Graphics = CreateGraphics()
        If _On = False Then
            If IsGraphic = False Then
                Using br As New SolidBrush(Color.Red), pn As New Pen(Color.Black)
                    g.FillRectangle(br, 0, 0, Width, Height)
                    ' Width - 1 and Height - 1 keep the outline inside the client area: for a
                    ' 40-pixel-wide button the border runs from x 0 to 39.
                    g.DrawRectangle(pn, 0, 0, Width - 1, Height - 1)
                End Using
            Else
                g.DrawImage(_Icon, 0, 0)
            End If
        Else
            If IsGraphicOn = False Then
                Using br As New SolidBrush(Color.Blue), pn As New Pen(Color.LawnGreen)
                    g.FillRectangle(br, 0, 0, Width, Height)
                    g.DrawRectangle(pn, 0, 0, Width - 1, Height - 1)
                End Using
            Else
                g.DrawImage(_IconOn, 0, 0)
            End If
        End If
        g.Dispose()
    End Sub

    ''' <summary>
    ''' The body is left empty so the base background fill is skipped and only PaintControl draws
    ''' the control.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        _On = False
        PaintControl()
        RaiseEvent Click()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If _On = False Then
            _On = True
        Else
            _On = False
        End If
        PaintControl()
    End Sub
End Class
