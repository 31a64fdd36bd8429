' STAND-IN for the button library CButtonLib (gradient buttons of the login form), which cannot be had
' here: a plain Button that keeps the designer's settings and raises ClickButtonArea when clicked.
Imports System.Drawing
Imports System.Windows.Forms

Namespace CButtonLib

    Public Class DesignerRectTracker
        Public Property IsActive As Boolean
        Public Property TrackerRectangle As RectangleF
    End Class

    Public Class cBlendItems
        Public Property iColor As Color()
        Public Property iPoint As Single()
    End Class

    Public Class cFocalPoints
        Public Property CenterPtX As Single
        Public Property CenterPtY As Single
        Public Property FocusPtX As Single
        Public Property FocusPtY As Single
    End Class

    Public Class CButton
        Inherits Button

        Public Event ClickButtonArea(sender As Object, e As MouseEventArgs)

        Public Property BorderColor As Color
        Public Property CenterPtTracker As DesignerRectTracker
        Public Property FocusPtTracker As DesignerRectTracker
        Public Property ColorFillBlend As cBlendItems
        Public Property ColorFillSolid As Color
        Public Property TextShadowShow As Boolean = True
        Public ReadOnly Property FocalPoints As New cFocalPoints

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            RaiseEvent ClickButtonArea(Me, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        End Sub
    End Class
End Namespace
