Imports System.Windows.Forms

''' <summary>
''' Answers the modal windows that a handler opens, on the window thread while the handler waits:
''' a new modal window takes the next answer given when it is of that answer's kind; otherwise a
''' message box is closed and the program's own windows (the busy window) are left alone.
''' </summary>
Public Class DialogAnswers
    Implements IDisposable

    Private ReadOnly mAnswers As New Queue(Of Tuple(Of Func(Of Form, Boolean), Action(Of Form)))
    Private ReadOnly mSeen As New HashSet(Of Form)
    Private WithEvents mTimer As New Timer With {.Interval = 100, .Enabled = True}

    ''' <summary>An answer for the next window of the program's type T.</summary>
    Public Sub Add(Of T As Form)(ByVal answer As Action(Of T))
        mAnswers.Enqueue(Tuple.Create(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) TypeOf f Is T, Sub(f) answer(CType(f, T))))
    End Sub

    ''' <summary>For the next file dialog: types the name into its file name box and presses Open.</summary>
    Public Sub AddFile(ByVal name As String)
        mAnswers.Enqueue(Tuple.Create(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.Controls.OfType(Of Button).Any(Function(b) b.Text = "Open"),
            Sub(f)
                f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = name
                f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
            End Sub))
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If f.Modal AndAlso f.Visible AndAlso mSeen.Add(f) Then
                If mAnswers.Count > 0 AndAlso mAnswers.Peek.Item1(f) Then
                    ' Run after the tick, so that a window the answer opens is answered too.
                    Dim answer As Action(Of Form) = mAnswers.Dequeue.Item2
                    f.BeginInvoke(New Action(Sub() answer(f)))
                ElseIf f.GetType.Assembly Is GetType(Form).Assembly Then
                    f.Close()
                End If
            End If
        Next
    End Sub

    ''' <summary>Clicks a control that has no PerformClick: a link (its first link) or a picture.</summary>
    Public Shared Sub Click(ByVal ctrl As Control)
        Dim link As LinkLabel = TryCast(ctrl, LinkLabel)
        If link Is Nothing Then Raise(ctrl, "OnClick", EventArgs.Empty) Else Raise(ctrl, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(link.Links(0)))
    End Sub

    ''' <summary>Raises a control's event through its protected On... method, as its input would.</summary>
    Public Shared Sub Raise(ByVal ctrl As Control, ByVal method As String, ByVal args As EventArgs)
        ctrl.GetType.GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctrl, {args})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class
