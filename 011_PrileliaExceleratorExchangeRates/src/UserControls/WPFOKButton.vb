' Builds an OK button whose content is created once it initializes: a horizontal panel holding the
' text OK and then a 20 by 20 image loaded from a relative Images path, inside a fixed 120 by 25
' size.
Imports System.Windows.Controls

Namespace UserControls
Public Class WPFOKButton
    Inherits Button

    Private Sub WPFOKButton_Initialized(sender As Object, e As EventArgs) Handles MyBase.Initialized
        Width = 120
        Height = 25
        Dim panel = New StackPanel
        Dim textBlock = New TextBlock With {
            .Text = "OK"
        }
        Dim imageName = "close_24.png"

        With textBlock
            .VerticalAlignment = System.Windows.VerticalAlignment.Center
        End With

        Dim bitmap = New System.Windows.Media.Imaging.BitmapImage()
        With bitmap
            ' The Uri has to be assigned between BeginInit and EndInit, because BitmapImage
            ' applies its source settings when initialization ends.
            .BeginInit()
            .UriSource = New Uri("/Images/" & imageName, UriKind.Relative)
            .EndInit()
        End With

        Dim image = New Image With {
            .Source = bitmap
        }
        With image
            .Margin = New System.Windows.Thickness(3, 0, 0, 0)
            .Width = 20
            .Height = 20
        End With

        With panel
            .Orientation = Orientation.Horizontal
            .Children.Add(textBlock)
            .Children.Add(image)
        End With

        Content = panel
    End Sub
End Class
End Namespace
