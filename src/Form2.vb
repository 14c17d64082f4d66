' Hides the form whenever its Closing event is raised.
Imports System.ComponentModel

Public Class Form2

    Private Sub Form2_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Me.Hide()
    End Sub
End Class
