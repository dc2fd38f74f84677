''' <summary>
''' Contract for setting and clearing warning and error messages on Windows Forms controls, plus the
''' exposed jErrorProviderManager.
''' </summary>
Public Interface iErrorProviderManager
	Property ErrorProviderManager As jErrorProviderManager

	Sub SetWarning(control As Windows.Forms.Control, value As String)
	Sub SetError(control As Windows.Forms.Control, value As String)
	Sub ClearAllErrors()
	Sub ClearError(ctrl As Windows.Forms.Control)
End Interface
