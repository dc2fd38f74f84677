''' <summary>
'''  A basic form
''' </summary>
Public Class ScreenGrabForm
    Implements iErrorProviderManager

    Private mPanel As Panel

    ''' <summary>
    ''' Holds what ShowDataEntryPanel changed, so HideDataEntryPanel can undo it: the gray backing
    ''' panel it added and the controls it switched off.
    ''' </summary>
    Public Class DataEntryPanelStateHolder
        Public ShadowPanel As Panel
        Dim mDisabledControls As List(Of Control)
        Public Property DisabledControls As List(Of Control)
            Get
                ' The list is created on first read, so callers can Add without checking for
                ' Nothing.
                If IsNothing(mDisabledControls) Then mDisabledControls = New List(Of Control)
                Return mDisabledControls
            End Get
            Set(ByVal value As List(Of Control))
                mDisabledControls = value
            End Set
        End Property

    End Class

    Public Sub me_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+J saves a capture of the form, but only if a "screenshots" folder already exists on
        ' the desktop; otherwise the key press does nothing.
        If e.Control AndAlso e.KeyCode = Keys.J Then
            Dim path As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "screenshots")
            If System.IO.Directory.Exists(path) Then
                Dim bmp As New Bitmap(Me.Width, Me.Height)
                Dim g As Graphics = Graphics.FromImage(bmp)
                ' A modal form is copied from its Location; otherwise the copy starts 2 pixels
                ' right and 22 pixels down from it, with the same size.
                If Me.Modal Then
                    g.CopyFromScreen(Me.Location, New Drawing.Point(0, 0), Me.Size)
                Else
                    g.CopyFromScreen(New Drawing.Point(Me.Location.X + 2, Me.Location.Y + 22), New Drawing.Point(0, 0), Me.Size)
                End If
                bmp.Save(System.IO.Path.Combine(path, "screenGrab_" & NextScreenGrabNumber(path) & ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)
                g.Dispose()
                bmp.Dispose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gives a number one higher than any "screenGrab_N" file in the folder. For example, with
    ''' "screenGrab_7.jpg" present, "7.jpg" splits to "7" and the result is 8. With no matching
    ''' files the result is 2, because curNumber starts at 1.
    ''' </summary>
    Public Function NextScreenGrabNumber(ByVal dirPath As String) As Integer

        Dim curNumber As Integer = 1
        Dim directoryInfo As New System.IO.DirectoryInfo(dirPath)

        For Each foundFile As System.IO.FileInfo In directoryInfo.GetFiles("screenGrab*")
            Dim parts() As String = foundFile.Name.Split(New Char() {"_"c})
            If parts.Length > 1 Then
                Try
                    Dim parts2() As String = parts(1).Split(New Char() {"."c})
                    ' A name that is not a number makes CInt throw; the empty Catch skips that
                    ' file.
                    If CInt(parts2(0)) > curNumber Then
                        curNumber = CInt(parts2(0))
                    End If

                Catch ex As Exception

                End Try
            End If
        Next
        Return curNumber + 1
    End Function

    Public Function GetToolTip() As ToolTip
        Dim t As New ToolTip
        ' Times are in milliseconds: the tip shows for 10 seconds, appears after 100 ms, and 250
        ' ms passes when moving between tools.
        t.AutoPopDelay = 10000
        t.InitialDelay = 100
        t.ReshowDelay = 250
        Return t
    End Function

    Dim mErrorProviderManager As jErrorProviderManager
    Public Property ErrorProviderManager() As jErrorProviderManager Implements iErrorProviderManager.ErrorProviderManager
        Get
            ' Created on first use, so the four delegating methods below always have a manager to
            ' call.
            If IsNothing(mErrorProviderManager) Then mErrorProviderManager = New jErrorProviderManager
            Return mErrorProviderManager
        End Get
        Set(ByVal value As jErrorProviderManager)
            mErrorProviderManager = value
        End Set
    End Property

    Public Sub ClearAllErrors() Implements iErrorProviderManager.ClearAllErrors
        ErrorProviderManager.ClearAllErrors()
    End Sub

    Public Sub ClearError(ByVal ctrl As System.Windows.Forms.Control) Implements iErrorProviderManager.ClearError
        ErrorProviderManager.ClearError(ctrl)
    End Sub

    Public Sub SetError(ByVal control As System.Windows.Forms.Control, ByVal value As String) Implements iErrorProviderManager.SetError
        ErrorProviderManager.SetError(control, value)
    End Sub

    Public Sub SetWarning(ByVal control As System.Windows.Forms.Control, ByVal value As String) Implements iErrorProviderManager.SetWarning
        ErrorProviderManager.SetWarning(control, value)
    End Sub
    Public Function CenterLocationForPanel(ByVal p As Panel) As Point
        ' Uses the form's outer Width and Height. For a 800x600 form and a 400x200 panel, the
        ' result is (200, 200).
        Dim x As Integer = CInt((Me.Width - p.Width) / 2)
        Dim y As Integer = CInt((Me.Height - p.Height) / 2)
        Return New Drawing.Point(x, y)
    End Function
    Public Sub ShowDataEntryPanel(ByVal p As Panel)
        Dim currState As New DataEntryPanelStateHolder

        'disable all controls
        For Each ctrl As Control In Me.Controls
            ' Only direct children of the form are switched off, and only those that were enabled,
            ' so HideDataEntryPanel turns back on just the ones this call disabled.
            If ctrl.Enabled AndAlso ctrl IsNot p Then
                currState.DisabledControls.Add(ctrl)
                ctrl.Enabled = False
            End If
        Next

        p.Location = CenterLocationForPanel(p)
        p.Enabled = True
        p.Visible = True
        ' Must come after p.Location is set, because the shadow's position is worked out from it.
        currState.ShadowPanel = GetShadowPanel(p)
        p.Parent.Controls.Add(currState.ShadowPanel)
        ' Index 0 puts p in front and index 1 puts the shadow just behind it, so only its 4-pixel
        ' offset shows as a drop shadow.
        p.Parent.Controls.SetChildIndex(p, 0)
        p.Parent.Controls.SetChildIndex(currState.ShadowPanel, 1)
        ' The state is kept on p.Tag, so the matching HideDataEntryPanel call needs only the
        ' panel.
        p.Tag = currState


    End Sub
    Public Sub HideDataEntryPanel(ByVal p As Panel)

        ' If Tag is empty, as after an earlier hide, nothing is re-enabled or removed.
        If Not IsNothing(p.Tag) Then
            Dim currState As DataEntryPanelStateHolder = CType(p.Tag, DataEntryPanelStateHolder)
            For Each ctrl As Control In currState.DisabledControls
                ctrl.Enabled = True
            Next
            Me.Controls.Remove(currState.ShadowPanel)
            currState.ShadowPanel.Dispose()
            currState = Nothing
            ' The state is used once: a second hide re-enables nothing.
            p.Tag = Nothing
        End If


        ' The panel is hidden even when there was no stored state.
        p.Visible = False

    End Sub
    Private Function GetShadowPanel(ByVal p As Panel) As Panel
        Dim t As New Panel
        t.BackColor = Color.Gray
        ' Offset 4 pixels right and down from p, at the same size, so it shows along p's right and
        ' bottom edges.
        t.Location = New Point(p.Location.X + 4, p.Location.Y + 4)
        t.Name = "pnlShader"
        t.Size = p.Size
        t.TabStop = False

        Return t
    End Function
End Class
