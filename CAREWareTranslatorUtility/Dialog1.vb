Imports System.Windows.Forms

''' <summary>
''' Asks for one line of text under a prompt.
''' </summary>
Public Class Dialog1

    Public Sub New(ByVal pPrompt As String)
        ' This call is Required by the Windows Form Designer.
        InitializeComponent()

        Me.lblPrompt.Text = pPrompt
        Me.Text = pPrompt
    End Sub

    ''' <summary>
    ''' The text entered, trimmed; "" when nothing was entered.
    ''' </summary>
    Public Property TextValue As String
        Get
            Return Me.txtValue.Text.Trim
        End Get
        Set(ByVal value As String)
            Me.txtValue.Text = value
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
