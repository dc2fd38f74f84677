''' <summary>
''' Extends the Windows Forms ErrorProvider so one instance can flag controls in either an error or
''' a warning style. The constructors keep the default icon so SetError can restore it after
''' SetWarning swaps in the warning icon. Errors blink at 550 ms when the message changes, while
''' warnings never blink. Because Icon applies to every control on the provider, the latest call
''' restyles all of them.
''' </summary>
Public Class jErrorProvider
    Inherits ErrorProvider

    Private mOriginalIcon As Icon
    Private mWarningIcon As Icon

    Public Sub New()
        MyBase.New()
        mOriginalIcon = MyBase.Icon
    End Sub

    Public Sub New(ByVal components As System.ComponentModel.IContainer)
        MyBase.New(components)
        mOriginalIcon = MyBase.Icon
    End Sub


    Public Overloads Sub SetError(ByVal control As Control, ByVal value As String)
        MyBase.Icon = mOriginalIcon
        MyBase.BlinkStyle = ErrorBlinkStyle.BlinkIfDifferentError
        MyBase.BlinkRate = 550
        MyBase.SetError(control, value)
    End Sub

    Public Overloads Sub SetWarning(ByVal control As Control, ByVal value As String)
        ' Loaded on the first call from CW021.ICO, resolved against the current working directory.
        If IsNothing(mWarningIcon) Then mWarningIcon = New System.Drawing.Icon("CW021.ICO")
        MyBase.Icon = mWarningIcon
        MyBase.BlinkStyle = ErrorBlinkStyle.NeverBlink
        Me.SetIconAlignment(control, ErrorIconAlignment.MiddleRight)
        MyBase.SetError(control, value)
    End Sub

End Class
