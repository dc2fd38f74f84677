''' <summary>
''' This class manages the "error provider" controls on forms.
'''
''' It flags controls with error or warning icons and messages.
''' 
''' When an icon would overlap a sibling control or the right edge of the
''' parent, the flagged control is narrowed to make room for the icon.
''' Clearing the errors restores the original widths.
''' </summary>
Public Class jErrorProviderManager

    ''' <summary>
    ''' Maps each flagged control to its width before any narrowing. A key here means the control is
    ''' already flagged, so later SetError or SetWarning calls on it change neither message nor
    ''' width until it is cleared.
    ''' </summary>
    Private mErrorControls As New Dictionary(Of Control, Integer)
    Private mErrorProvider As New jErrorProvider
    Private mWarningProvider As New jErrorProvider

    Private Const ICON_OFFSET As Integer = 16

    ''' <summary>
    ''' Sets a warning on a control
    ''' </summary>
    ''' <param name="control">The control to flag</param>
    ''' <param name="value">The warning message to display</param>
    Public Sub SetWarning(ByVal control As Control, ByVal value As String)
        ' An empty message clears both indicators and restores the width rather than setting a
        ' blank warning.
        If value = "" Then
            ClearError(control)
            Exit Sub
        End If

        ' Instantiate the warning provider first
        If IsNothing(mWarningProvider) Then
            mWarningProvider = New jErrorProvider
            mWarningProvider.SetIconAlignment(control, ErrorIconAlignment.MiddleRight)
        End If

        SyncLock (mErrorControls)
            ' Return if this control was already processed.
            If mErrorControls.ContainsKey(control) Then
                Exit Sub
            End If

            ' Recorded before narrowing so ClearError can return the control to its original
            ' width.
            mErrorControls.Add(control, control.Width)
        End SyncLock

        ' Make room for the icon if it would overlap something
        If OverlappingControlExists(control) Then
            ' Narrowed once per flagging, e.g. a 200 px control becomes 184 px.
            control.Width = control.Width - ICON_OFFSET
        End If

        mWarningProvider.SetWarning(control, value)

    End Sub

    ''' <summary>
    ''' Sets an error on a control
    ''' </summary>
    ''' <param name="control">The control to flag</param>
    ''' <param name="value">The error message to display</param>
    Public Sub SetError(ByVal control As Control, ByVal value As String)
        If value = "" Then
            ClearError(control)
            Exit Sub
        End If

        ' Instantiate the error provider first
        If IsNothing(mErrorProvider) Then
            mErrorProvider = New jErrorProvider
            mErrorProvider.SetIconAlignment(control, ErrorIconAlignment.MiddleRight)
        End If

        SyncLock (mErrorControls)
            ' Return if this control was already processed.
            If mErrorControls.ContainsKey(control) Then
                Exit Sub
            End If

            mErrorControls.Add(control, control.Width)
        End SyncLock

        ' Make room for the icon if it would overlap something
        If OverlappingControlExists(control) Then
            control.Width = control.Width - ICON_OFFSET
        End If

        mErrorProvider.SetError(control, value)

    End Sub

    ''' <summary>
    ''' Removes all error and warning indicators and restores the original control widths.
    ''' </summary>
    Public Sub ClearAllErrors()
        If Not IsNothing(mErrorProvider) Then
            mErrorProvider.Clear()
        End If

        If Not IsNothing(mWarningProvider) Then
            mWarningProvider.Clear()
        End If

        SyncLock (mErrorControls)
            For Each control As Control In mErrorControls.Keys
                DirectCast(control, Control).Width = CType(mErrorControls.Item(control), Integer)
            Next

            mErrorControls.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removes error indicators from a single control and restores its original width.
    ''' </summary>
    Public Sub ClearError(ByVal ctrl As Control)

        SyncLock (mErrorControls)
            If mErrorControls.ContainsKey(ctrl) Then

                If Not IsNothing(mErrorProvider) Then
                    ' Both providers are cleared because the entry does not record which of them
                    ' flagged the control.
                    mErrorProvider.SetError(ctrl, "")
                End If

                If Not IsNothing(mWarningProvider) Then
                    mWarningProvider.SetWarning(ctrl, "")
                End If

                ctrl.Width = CType(mErrorControls.Item(ctrl), Integer)
                mErrorControls.Remove(ctrl)

            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' Identifies when an error icon would overlap a sibling control or the parent's edge.
    ''' </summary>
    Public Function OverlappingControlExists(ByVal pControl As Control) As Boolean

        ' The control must have a parent, since siblings are found through it.
        Dim lParent As Control = pControl.Parent
        Dim pErrorControl As Control = Nothing

        'Check whether any sibling lies where the icon would be drawn
        For Each pSibling As Control In lParent.Controls

            ' A sibling blocks the icon when it starts within 16 px right of the control, reaches
            ' at least the control's right edge and overlaps it vertically.
            If pSibling Is pControl Then
                Continue For

            ElseIf pSibling.Left <= pControl.Right + ICON_OFFSET AndAlso _
                   pSibling.Right >= pControl.Right AndAlso _
                   pSibling.Top <= pControl.Bottom AndAlso Not pSibling.Bottom < pControl.Top Then
                pErrorControl = pSibling
                Return True
            End If

        Next pSibling

        ' With no blocking sibling, the parent's edge decides: Right 290 plus 16 is 306, which
        ' reaches a 300 px wide parent.
        Return (pControl.Right + ICON_OFFSET >= lParent.Width)

    End Function
End Class
