''' <summary>
''' A text box control that shows DefaulText as gray italic placeholder text while it is empty,
''' shows an X image on the right while it holds real text, and clears that text when the image is
''' clicked. Enter removes the placeholder and Leave puts it back if the box is still empty. The
''' handler for the inner box's text changes records the last value in mPreviousText, so the
''' control's own TextChanged is raised only for real edits and not when the placeholder is swapped
''' in or out. Key presses are passed to the host through TextBoxKeyDown.
''' </summary>
Public Class jRichTextbox

    Private mDefaultText As String
    Private mPreviousText As String

    ''' <summary>
    ''' Load writes the placeholder into the box, which would otherwise run the text-change handler
    ''' and raise TextChanged before any user edit.
    ''' </summary>
    Private mloading As Boolean = True 'when true, value changed  does not fire.

    Public Event TextChanged(sender As Object, e As EventArgs)
    Public Event TextBoxKeyDown(sender As Object, e As KeyEventArgs)

    Property DefaulText() As String
        Get
            Return mDefaultText
        End Get
        Set(pValue As String)
            mDefaultText = pValue
        End Set
    End Property


    ''' <summary>
    ''' The placeholder reads as "", and setting "" clears the text, as the X image does, and then
    ''' shows the placeholder. A typed value equal to DefaulText also reads as "".
    ''' </summary>
    Overloads Property Text As String
        Get
            If TextBox1.Text = mDefaultText Then
                Return ""
            Else
                Return TextBox1.Text
            End If
        End Get
        Set(pValue As String)
            If pValue = "" Then
                TextBox1.Text = ""
                ' Calling the Leave handler directly puts the placeholder back at once, even while
                ' the control still has focus.
                TextBox1_LostFocus(Me, EventArgs.Empty)
            Else
                TextBox1.Text = pValue
            End If
        End Set
    End Property

    Property ReadOnlyText() As Boolean
        Get
            Return TextBox1.ReadOnly
        End Get
        Set(pValue As Boolean)
            TextBox1.ReadOnly = pValue
        End Set
    End Property

    ''' <summary>
    ''' Emptying the box lets the text-change handler remove the image. The placeholder comes back
    ''' only on Leave.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        TextBox1.Text = ""
    End Sub

    Private Sub jRichTextbox_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        TextBox1.ForeColor = Color.Gray
        TextBox1.Text = mDefaultText
        mPreviousText = mDefaultText
        TextBox1.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Italic)
        TextBox1.BorderStyle = BorderStyle.None
        PictureBox1.BorderStyle = BorderStyle.None
        Me.BorderStyle = BorderStyle.Fixed3D 'sets up the border

        TextBox1.Dock = DockStyle.None
        TextBox1.Location = New Point(0, 2)
        mloading = False
    End Sub

    ''' <summary>
    ''' Only the placeholder is cleared here, so real text survives when focus returns.
    ''' </summary>
    Private Sub TextBox1_GotFocus(sender As Object, e As EventArgs) Handles Me.Enter
        If TextBox1.Text = mDefaultText Then
            TextBox1.Text = ""
            TextBox1.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular)
        End If

        TextBox1.ForeColor = Color.Black

    End Sub

    ''' <summary>
    ''' This handles KeyDown. Enter and Escape are suppressed in the box, but the same arguments
    ''' still go to TextBoxKeyDown, so listeners still see e.KeyCode.
    ''' </summary>
    Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True 'this line supresses the windows "Ding" 
        End If
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True 'this line supresses the windows "Ding" 
        End If

        RaiseEvent TextBoxKeyDown(sender, e)
    End Sub

    Private Sub TextBox1_LostFocus(sender As Object, e As EventArgs) Handles Me.Leave

        If TextBox1.Text = "" Then
            TextBox1.ForeColor = Color.Gray
            TextBox1.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Italic)
            TextBox1.Text = mDefaultText
            PictureBox1.Image = Nothing
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged
        Try
            If mloading Then Exit Sub


            If TextBox1.Text = mDefaultText Then
                ' The event is raised only if the previous text was a non-empty part of the
                ' placeholder. For example, with placeholder "Search", typing "Sea" and then
                ' "Search" raises it. Restoring the placeholder after "" does not, because the
                ' previous text is "".
                If mPreviousText <> "" AndAlso mDefaultText.Contains(mPreviousText) Then
                    mPreviousText = mDefaultText
                    RaiseEvent TextChanged(sender, e)
                Else
                    mPreviousText = mDefaultText

                End If
                TextBox1.Location = New Point(0, 2)

            ElseIf TextBox1.Text = "" Then
                PictureBox1.Image = Nothing
                ' When Enter removes the placeholder, the previous text is still the placeholder,
                ' so no event is raised for that.
                If mPreviousText <> mDefaultText Then
                    mPreviousText = ""
                    RaiseEvent TextChanged(sender, e)

                Else
                    mPreviousText = ""
                End If

                TextBox1.Location = New Point(0, 2)
            Else

                If TextBox1.Text <> "" Then
                    ' The X image is reloaded from resources each time the text changes while
                    ' non-empty. The inner box is then narrowed to make room for it. For example,
                    ' a control 200 wide with a 20-wide image gives 200 - 20 - 5 = 175.
                    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(jRichTextbox))

                    PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
                    PictureBox1.Height = Me.Height 'set the height of the image equal to the height of the control
                    PictureBox1.Location = New Point(Me.Width - PictureBox1.Width, 0) 'setup the X button to be visible ont the rigth hand side.
                    TextBox1.Dock = DockStyle.None
                    TextBox1.Location = New Point(0, 2)
                    TextBox1.Width = Me.Width - PictureBox1.Width - 5
                    TextBox1.Height = Me.Height
                    TextBox1.BorderStyle = BorderStyle.None
                    PictureBox1.BorderStyle = BorderStyle.None
                    Me.BorderStyle = BorderStyle.Fixed3D 'sets up the border
                    TextBox1.Font = New Font("Microsoft Sans Serif", 8.6, FontStyle.Regular)
                    mPreviousText = TextBox1.Text
                    RaiseEvent TextChanged(sender, e)

                End If
            End If
        Catch ex As Exception
            ' Any layout or resource failure is shown to the user instead of being passed on.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub jRichTextbox_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' This repeats the layout from the text-change handler so the X stays on the right edge
        ' after a resize.
        TextBox1.Width = Me.Width - PictureBox1.Width - 5
        PictureBox1.Location = New Point(Me.Width - PictureBox1.Width, 0) 'setup the X button to be visible ont the rigth hand side.
    End Sub

End Class
