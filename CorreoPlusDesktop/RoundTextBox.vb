Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Caja de texto WPF con las esquinas redondeadas, alojada en un ElementHost del login; con
''' IsPassword oculta los caracteres y al pulsar Intro lanza EnterDown.
''' </summary>
Public Class RoundTextBox
    Inherits UserControl

    Public Event EnterDown()

    ''' <summary>
    ''' The border holds a grid that puts both boxes in the same cell, and only one of them is
    ''' visible at a time.
    ''' </summary>
    Private ReadOnly brBorder As New Border
    Private ReadOnly txText As New TextBox
    Private ReadOnly txPassword As New PasswordBox

    Public Sub New()
        Dim grid As New Grid
        txText.BorderThickness = New Thickness(0)
        txText.VerticalContentAlignment = VerticalAlignment.Center
        txPassword.BorderThickness = New Thickness(0)
        txPassword.VerticalContentAlignment = VerticalAlignment.Center
        ' The password box starts collapsed, so a new control acts as a plain text box until
        ' IsPassword is set to True.
        txPassword.Visibility = Visibility.Collapsed
        grid.Children.Add(txText)
        grid.Children.Add(txPassword)
        brBorder.BorderThickness = New Thickness(1)
        brBorder.BorderBrush = Media.Brushes.Silver
        brBorder.Padding = New Thickness(4, 0, 4, 0)
        brBorder.Child = grid
        Content = brBorder
        ' Both boxes share one handler, so Enter raises EnterDown whichever box is visible.
        AddHandler txText.KeyDown, AddressOf Box_KeyDown
        AddHandler txPassword.KeyDown, AddressOf Box_KeyDown
    End Sub

    Public Property CornerRadious As Double
        Get
            ' The getter reports only the top-left radius, while the setter applies one value to
            ' all four corners. For example, 6 gives CornerRadius(6, 6, 6, 6).
            Return brBorder.CornerRadius.TopLeft
        End Get
        Set(value As Double)
            brBorder.CornerRadius = New CornerRadius(value)
        End Set
    End Property

    Public Property IsPassword As Boolean
        Get
            Return txPassword.Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            ' Text is not copied between the boxes here. Text reads and writes only the visible
            ' box, so set IsPassword before setting Text.
            txPassword.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            txText.Visibility = If(value, Visibility.Collapsed, Visibility.Visible)
        End Set
    End Property

    Public Property Text As String
        Get
            Return If(IsPassword, txPassword.Password, txText.Text)
        End Get
        Set(value As String)
            If IsPassword Then txPassword.Password = value Else txText.Text = value
        End Set
    End Property

    Private Sub Box_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then RaiseEvent EnterDown()
    End Sub
End Class
