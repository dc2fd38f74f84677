' Shows a busy form with a caption and a trail of dots that grows on each timer tick. Callers pass
' an optional message (default "Working"), may change it through the message property, and call
' endWait to close the form.
Imports System.Windows.Forms

Public Class jBusyWindow

    Public Sub New()
        MyClass.New("Working")
    End Sub
    Public Sub New(ByVal message As String)
        ' This call is Required by the Windows Form Designer.
        InitializeComponent()

        Me.lblMessage.Text = message
        Me._counter = 0
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me._counter += 1
        ' Every twentieth tick resets the trail to one dot, so tick 39 shows twenty dots and tick
        ' 40 shows one.
        If Me._counter Mod 20 = 0 Then
            Me._dots = "."
        Else
            Me._dots += "."
        End If
        Me.lblDots.Text = Me._dots

        Me.Refresh()
    End Sub

    Public Sub endWait()
        Me.Close()
    End Sub

    Public Property message As String
        Get
            Return Me.lblMessage.Text
        End Get
        Set(ByVal value As String)
            Me.lblMessage.Text = value
        End Set
    End Property

    Private _counter As Integer
    Private _message As String
    Private _dots As String
End Class
