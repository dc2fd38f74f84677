''' <summary>
''' A small Windows form that lists source-file fields and lets the user pick one by
''' double-clicking. The constructor copies the given items into the form's list. A double-click
''' then broadcasts the chosen field's first-column text through a Shared event, so every handler
''' attached at class level receives it from any open instance.
''' </summary>
Public Class SourceFieldSelector


    Public Shared Event SourceFieldSelected(ByVal IndexOfSelectedField As String)

    Private mSourceFileItems As List(Of ListViewItem) = Nothing

    Public Sub New(ByVal pSourceFileItems As List(Of ListViewItem))
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mSourceFileItems = pSourceFileItems
        loadElements()

    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        If Me.ListView1.SelectedItems.Count > 0 Then
            ' The event sends the text of the first column, not an index.
            RaiseEvent SourceFieldSelected(Me.ListView1.SelectedItems(0).SubItems(0).Text)
        End If
    End Sub


    Private Sub lnkEsc_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEsc.LinkClicked
        Me.Close()
    End Sub

    Private Sub loadElements()
        Me.ListView1.Items.Clear()

        For Each SourceFileItem As ListViewItem In mSourceFileItems

            ' Each source item must have at least three subitems. Columns 1 and 2 become the new
            ' row, and the Tag is carried over unchanged.
            Dim NewListViewItem As New ListViewItem(New String() {SourceFileItem.SubItems.Item(1).Text, SourceFileItem.SubItems.Item(2).Text})
            NewListViewItem.Tag = SourceFileItem.Tag

            Me.ListView1.Items.Add(NewListViewItem)


        Next
        Me.ListView1.Refresh()

    End Sub

End Class
