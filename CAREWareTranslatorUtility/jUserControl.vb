''' <summary>
''' User control that passes error and warning calls to its ErrorProviderManager.
''' </summary>
Public Class jUserControl
    Implements iErrorProviderManager

    Public Property ErrorProviderManager() As jErrorProviderManager Implements iErrorProviderManager.ErrorProviderManager
        Get
            ' Created on first read, so the methods below work without assigning one. Setting
            ' Nothing makes the next read create a new one.
            If IsNothing(mErrorProviderManager) Then
                mErrorProviderManager = New jErrorProviderManager
            End If
            Return mErrorProviderManager
        End Get
        Set(value As jErrorProviderManager)
            mErrorProviderManager = value
        End Set
    End Property
    Dim mErrorProviderManager As jErrorProviderManager

#Region "ERROR PROVIDER CODE"
    ''' <summary>
    ''' Clears all errors in the error provider manager
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearAllErrors() Implements iErrorProviderManager.ClearAllErrors
        ErrorProviderManager.ClearAllErrors()
    End Sub


    ''' <summary>
    ''' Given a control this function will clear any errors from the error provider manager
    ''' </summary>
    ''' <param name="ctrl">Control to clear errors from</param>
    ''' <remarks></remarks>
    Public Sub ClearError(ctrl As Control) Implements iErrorProviderManager.ClearError
        ErrorProviderManager.ClearError(ctrl)
    End Sub


    ''' <summary>
    ''' SETS an error in the error provider manager with the specified message passed in
    ''' </summary>
    ''' <param name="control">Control to set error color on and bind error message to.</param>
    ''' <param name="value">Value denoting error message to display</param>
    ''' <remarks></remarks>
    Public Sub SetError(control As Control, value As String) Implements iErrorProviderManager.SetError
        ErrorProviderManager.SetError(control, value)
    End Sub

    ''' <summary>
    ''' SETS a WARNING in the error provider manager with the specified message passed in
    ''' </summary>
    ''' <param name="control">Control to set warning color on and bind error message to.</param>
    ''' <param name="value">Value denoting warning message to display</param>
    ''' <remarks></remarks>
    Public Sub SetWarning(control As Control, value As String) Implements iErrorProviderManager.SetWarning
        ErrorProviderManager.SetWarning(control, value)
    End Sub

    ''' <summary>
    ''' The string overloads resolve the name through GetControl and throw if it is not found.
    ''' </summary>
    Public Sub ClearError(controlName As String)
        ErrorProviderManager.ClearError(GetControl(controlName))
    End Sub
    Public Sub SetError(controlName As String, value As String)
        ErrorProviderManager.SetError(GetControl(controlName), value)
    End Sub

    Public Sub SetWarning(controlName As String, value As String)
        ErrorProviderManager.SetWarning(GetControl(controlName), value)
    End Sub

    ''' <summary>
    ''' Given the name of a control names searches for the control name in the controls list and returns
    ''' it. Throws an exception if one is not found in the list
    ''' </summary>
    ''' <param name="controlName">String name of control to find</param>
    ''' <returns>System.Windows.Forms.Control Object</returns>
    ''' <remarks>Throws an error if there is an issue with the control searching, or if the control is not found</remarks>
    Private Function GetControl(controlName As String) As Control
        ' Only direct child controls are searched, not controls nested in containers. Names are
        ' compared in upper case, and the first match wins.
        For Each ctrl As Control In Me.Controls
            If ctrl.Name.ToUpper = controlName.ToUpper Then Return ctrl
        Next
        Throw New Exception("Unknown control: " & controlName)
    End Function
#End Region
End Class
