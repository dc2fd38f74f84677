' Edits one mapping between a source-file column and a field of the PDI template database, and
' hands the result back as a new CSVSetting. The constructor takes the column position, header,
' existing setting, filter text and source-file rows, and the position decides which match types
' the combo offers. Load reads the template's column schema, fills the filterable field list, and
' works out the current match type from which value of the incoming setting is non-empty. Changing
' the match type shows or hides the value and delimiter boxes. SaveAndClose checks the inputs the
' chosen type needs, builds the new setting and closes with OK. While the form is open, Merge
' fields picked in SourceFieldSelector reach AddRemoveSourceField through a shared event, which is
' subscribed in the constructor and removed when the form closes.
Imports System.IO
Public Class PDIFieldMatcher
    'Use this form to configure PDI field mapping--specifically Standard Match (some values may be truncated in this case), 
    'Constants, or Merges.

    'Standard match is editable, but use the values corresponding to the PDI template field that were initially provided.
    'Constants can be of one of two types: assigned to a PDI template field or not assigned to a PDI template field.
    'Merge--there will be a default value containing the distinct list of comma-separated source fields to merge.
    Public Enum FieldMatchType_
        ''' <summary>
        ''' FieldMatchType ties each member to a combo index one case at a time, so reordering the
        ''' members here does not move the combo entries.
        ''' </summary>
        Standard
        Constant
        Merge
        Split
        ROIMatch
        HasAnyValueYesNo
        MappedValue
    End Enum

    ''' <summary>
    ''' Sorts ListView rows by the text of one subitem through String.CompareTo, which is a
    ''' culture-aware text comparison. Numbers therefore sort as text: in the length column "100"
    ''' comes before "50".
    ''' </summary>
    Public Class itemComparer
        Implements IComparer
        ''' <summary>
        ''' The subitem index to sort on. ListView1_ColumnClick changes it, and it starts at 0
        ''' (table name) through mComparer.
        ''' </summary>
        Friend column As Integer
        ''' <summary>
        ''' Ascending when True. The descending branch swaps the two arguments instead of negating
        ''' the result.
        ''' </summary>
        Friend sortAsc As Boolean = True

        Sub New(ByVal col As Integer)
            column = col
        End Sub

        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' A Nothing x sorts first. CType throws if the ListView passes something that is not a
            ' ListViewItem.
            If IsNothing(CType(x, System.Windows.Forms.ListViewItem)) Then
                Return -1
            ElseIf IsNothing(CType(y, System.Windows.Forms.ListViewItem)) Then
                Return 1
            ElseIf sortAsc Then
                ' SubItems(column) needs the row to have that many subitems. loadValue always
                ' builds four, so column indexes 0 to 3 are valid.
                Return CType(x, System.Windows.Forms.ListViewItem).SubItems(column).Text.CompareTo(CType(y, System.Windows.Forms.ListViewItem).SubItems(column).Text)
            Else
                Return CType(y, System.Windows.Forms.ListViewItem).SubItems(column).Text.CompareTo(CType(x, System.Windows.Forms.ListViewItem).SubItems(column).Text)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Built on first read by the excludedTableNames property and reused after that.
    ''' </summary>
    Dim mExcludedTableNames As List(Of String)
    ''' <summary>
    ''' Set in Load from the template database. It stays Nothing if that load fails, and
    ''' loadAvailableList then shows an empty list.
    ''' </summary>
    Private mPDISchema As DataTable
    ''' <summary>
    ''' The filter text from the caller. Load copies it into txtFilterText so the list opens already
    ''' filtered.
    ''' </summary>
    Private mFilterText As String = ""
    ''' <summary>
    ''' Shared by the ListView as its sorter and by ListView1_ColumnClick. It starts as ascending on
    ''' column 0, so the list first appears ordered by table name.
    ''' </summary>
    Private mComparer As New itemComparer(0)
    ''' <summary>
    ''' Together with mOriginalValue, this holds the position and header captured in the
    ''' constructor. Match types that use a real column restore them after Constant or Merge has
    ''' shown "NA".
    ''' </summary>
    Private mOriginalPosition As String = ""
    Private mOriginalValue As String = ""
    ''' <summary>
    ''' The caller's source-file rows. SourceFieldSelector receives them, and txtDelimiter_Click
    ''' reads their subitems 1 and 2.
    ''' </summary>
    Private mSourceFileItems As List(Of ListViewItem) = Nothing
    ''' <summary>
    ''' The folder in which a MappedValue file name is looked up. It is reached through FilePath.
    ''' </summary>
    Public mFilepath As String = ""

    ''' <summary>
    ''' On entry this is the setting to edit, which Load reads. SaveAndClose replaces it with a new
    ''' CSVSetting, so the caller reads the result through PDIFieldMatchDetail once the dialog
    ''' returns OK.
    ''' </summary>
    Private mPDIFieldMatchDetail As CSVSetting = Nothing

    '#######################################################################################
    '    Constructor
    '#######################################################################################
    Public Sub New(ByVal pSourcePosition As String, ByVal pSourceValue As String, _
                   ByVal pPDIFieldMatchDetail As CSVSetting, filterText As String, ByVal pSourceFileItems As List(Of ListViewItem))
        ' The text boxes and combo only exist after InitializeComponent, so this call comes before
        ' any control is touched.
        Me.InitializeComponent()
        mOriginalPosition = pSourcePosition
        mOriginalValue = pSourceValue
        ' txtPosition must be filled before LoadMatchTypeCombo below, because that method picks
        ' the combo's list from this text.
        txtPosition.Text = pSourcePosition
        txtHeader.Text = pSourceValue
        mPDIFieldMatchDetail = pPDIFieldMatchDetail
        mFilterText = filterText
        mSourceFileItems = pSourceFileItems

        Me.LoadMatchTypeCombo()
        ' From here on, every ListView1.Sort call orders the rows with mComparer's current column
        ' and direction.
        Me.ListView1.ListViewItemSorter = mComparer
        ' SourceFieldSelected is reached through the type, so this subscription keeps a reference
        ' to this form until a matching RemoveHandler runs. PDIFieldMatcher_FormClosed is where
        ' that is done, however the form closes.
        AddHandler SourceFieldSelector.SourceFieldSelected, AddressOf AddRemoveSourceField
    End Sub

    ''' <summary>
    ''' The folder used by the MappedValue file check in SaveAndClose and for the mapping XML path
    ''' in lnkConfigureValues_LinkClicked.
    ''' </summary>
    Public Property FilePath As String
        Set(value As String)
            mFilepath = value
        End Set
        Get
            Return mFilepath
        End Get
    End Property

    ''' <summary>
    ''' Read by the caller after an OK result to get the saved mapping. Before Load runs it holds
    ''' the setting the form should show.
    ''' </summary>
    Public Property PDIFieldMatchDetail As CSVSetting
        Set(value As CSVSetting)
            mPDIFieldMatchDetail = value
        End Set
        Get
            Return mPDIFieldMatchDetail
        End Get
    End Property

    ''' <summary>
    ''' Combo indexes mean different types depending on txtPosition.Text, and they must line up with
    ''' the two lists in LoadMatchTypeCombo. With "NA", indexes 0 to 2 are Constant, Merge and
    ''' Split; otherwise indexes 0 to 3 are Standard, HasAnyValueYesNo, MappedValue and ROIMatch. A
    ''' type that is not in the current list falls back to index 0, so setting Split on a form with
    ''' a real position selects Standard.
    ''' </summary>
    Public Property FieldMatchType As FieldMatchType_
        Set(value As FieldMatchType_)
            'The match type values must be consistently ordered in the combo box and in this select statement.
            'The match types are:
            '   Standard Match
            '   Constant
            '   Merge
            '   Filter Matching Field (filter for Other)
            Select Case txtPosition.Text
                ' Round trip example on an "NA" form: setting Merge selects index 1, and the
                ' getter maps index 1 back to Merge.
                Case "NA"
                    Select Case value
                        Case FieldMatchType_.Constant
                            cmbMatchType.SelectedIndex = 0
                        Case FieldMatchType_.Merge
                            cmbMatchType.SelectedIndex = 1
                        Case FieldMatchType_.Split
                            cmbMatchType.SelectedIndex = 2
                        Case Else
                            cmbMatchType.SelectedIndex = 0
                    End Select

                ' Standard has no case of its own; it lands on index 0 through Case Else, which is
                ' the "Standard Match" entry.
                Case Else
                    Select Case value
                        Case FieldMatchType_.HasAnyValueYesNo
                            cmbMatchType.SelectedIndex = 1
                        Case FieldMatchType_.MappedValue
                            cmbMatchType.SelectedIndex = 2
                        Case FieldMatchType_.ROIMatch
                            cmbMatchType.SelectedIndex = 3
                        Case Else
                            cmbMatchType.SelectedIndex = 0
                    End Select
            End Select


        End Set
        Get
            ' With nothing selected (SelectedIndex -1), Case Else answers Constant on an "NA" form
            ' and Standard otherwise.
            If txtPosition.Text = "NA" Then
                Select Case cmbMatchType.SelectedIndex
                    Case 0
                        Return FieldMatchType_.Constant
                    Case 1
                        Return FieldMatchType_.Merge
                    Case 2
                        Return FieldMatchType_.Split
                    Case Else
                        Return FieldMatchType_.Constant
                End Select
            Else
                Select Case cmbMatchType.SelectedIndex
                    Case 3
                        Return FieldMatchType_.ROIMatch
                    Case 2
                        Return FieldMatchType_.MappedValue
                    Case 1
                        Return FieldMatchType_.HasAnyValueYesNo
                    Case Else
                        Return FieldMatchType_.Standard
                End Select

            End If
        End Get
    End Property

    ''' <summary>
    ''' A direct pass-through to txtDelimiter. SaveAndClose trims this text before storing it as the
    ''' split value.
    ''' </summary>
    Public Property Delimiter As String
        Set(value As String)
            txtDelimiter.Text = value
        End Set
        Get
            Return txtDelimiter.Text
        End Get
    End Property


    '#======================================================================================
    '    Event Handlers
    '#======================================================================================
    '#######################################################################################
    '    Event Handler=PDIFieldMatcher.Load
    '#######################################################################################
    Private Sub PDIFieldMatcher_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            'retrieve PDI table schema
            Dim schema As New TDI_AccessDBManager(IO.Path.Combine(Application.StartupPath, TDI_AccessDBManager.PDI_TEMPLATE_FILENAME))
            ' The schema comes from "PDI Template.mdb" in the application folder. Any failure here is
            ' reported and leaves the list empty.
            mPDISchema = schema.getColumnSchema()

            ' The default record number. It is overwritten below when an existing setting is
            ' passed in.
            RecNum.Text = "1"
            'Load up the list of available source fields.
            loadAvailableList()

            ' Assigning new text raises txtFilterText.TextChanged, which rebuilds the list with
            ' the filter applied. selectValue below therefore searches the filtered rows, and a
            ' saved field hidden by the filter stays unselected.
            txtFilterText.Text = mFilterText


            'Here I select the item in the listview corresponding to the mPDIFieldMatchDetail
            'to allow users to scroll there if needed. I also set the "original health area"
            'and "original value" for use by "standard match" and "constant" match types.
            'at this point, the default match type is Standard.
            If IsNothing(PDIFieldMatchDetail) Then
                txtFilterText.Text = mFilterText
                txtFilterText.Focus()
            Else
                ' RecNum is restored before the type is chosen, so SaveAndClose writes the same
                ' record number back unless the user edits it.
                RecNum.Text = PDIFieldMatchDetail.RecNum
                ' The first non-empty value decides the type, so the order of these tests matters.
                ' SaveAndClose stores the Split default text as DefaultValue, so a Split setting
                ' also has a DefaultValue. If it were not tested first, it would reopen as
                ' Constant.
                If PDIFieldMatchDetail.SplitValue <> "" Then

                    ' The type is set before the text boxes are filled. A change of SelectedIndex
                    ' raises SelectedIndexChanged, which rearranges the boxes and, for Standard,
                    ' clears txtDefaultValue.
                    FieldMatchType = FieldMatchType_.Split
                    txtDelimiter.Text = PDIFieldMatchDetail.SplitValue
                    txtDefaultValue.Text = PDIFieldMatchDetail.DefaultValue
                    ' The list is already loaded at this point, so the saved table and field can
                    ' be found and scrolled into view.
                    selectValue(PDIFieldMatchDetail.TableName, PDIFieldMatchDetail.ElementName)
                    ListView1.Focus()

                ElseIf PDIFieldMatchDetail.DefaultValue <> "" Then

                    FieldMatchType = FieldMatchType_.Constant
                    txtDefaultValue.Text = PDIFieldMatchDetail.DefaultValue
                    selectValue(PDIFieldMatchDetail.TableName, PDIFieldMatchDetail.ElementName)
                    ListView1.Focus()

                ElseIf PDIFieldMatchDetail.MergeValue <> "" Then

                    FieldMatchType = FieldMatchType_.Merge
                    txtDefaultValue.Text = PDIFieldMatchDetail.MergeValue
                    selectValue(PDIFieldMatchDetail.TableName, PDIFieldMatchDetail.ElementName)
                    ListView1.Focus()

                ElseIf PDIFieldMatchDetail.ROIValue <> "" Then
                    FieldMatchType = FieldMatchType_.ROIMatch
                    txtDefaultValue.Text = PDIFieldMatchDetail.ROIValue
                    selectValue(PDIFieldMatchDetail.TableName, PDIFieldMatchDetail.ElementName)
                    ListView1.Focus()
                ElseIf PDIFieldMatchDetail.HasAnyValueYesNo.ToLower = "yes" Then
                    ' This type keeps no text value; only the "yes" flag and the template field
                    ' are restored.
                    FieldMatchType = FieldMatchType_.HasAnyValueYesNo
                    selectValue(PDIFieldMatchDetail.TableName, PDIFieldMatchDetail.ElementName)
                ElseIf PDIFieldMatchDetail.MapFileValue <> "" Then
                    ' The file name goes back into the value box, where SaveAndClose checks it
                    ' again against FilePath.
                    FieldMatchType = FieldMatchType_.MappedValue
                    txtDefaultValue.Text = PDIFieldMatchDetail.MapFileValue
                    selectValue(PDIFieldMatchDetail.TableName, PDIFieldMatchDetail.ElementName)
                    ListView1.Focus()
                Else
                    ' A Standard mapping: its template field is selected, so Save keeps it.
                    selectValue(PDIFieldMatchDetail.TableName, PDIFieldMatchDetail.ElementName)
                End If


            End If
            ' Ensures a listed entry is selected, so the FieldMatchType getter reads a real choice
            ' instead of its fallback for -1.
            If cmbMatchType.SelectedIndex = -1 Then
                cmbMatchType.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show("Error loading form: " & ex.Message)
        End Try

    End Sub
    '#======================================================================================
    '    Event Handler=cmbMatchType.SelectedIndexChanged
    '#======================================================================================
    Private Sub cmbMatchType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMatchType.SelectedIndexChanged

        Try
            ' While the combo has no selection, the current layout is left as it is.
            If cmbMatchType.SelectedIndex <> -1 Then

                ' Which cases can run depends on txtPosition.Text: with "NA" only Constant, Merge and
                ' Split; otherwise only Standard, HasAnyValueYesNo, MappedValue and ROIMatch.
                ' HasAnyValueYesNo has no case, so the controls keep the state of the previous
                ' type.
                Select Case Me.FieldMatchType
                    ' The value box is cleared and hidden because a Standard save reads only the
                    ' selected template field and the column position.
                    Case FieldMatchType_.Standard
                        txtDefaultValue.Text = ""
                        txtDefaultValue.Visible = False
                        lblDefaultValue.Visible = False

                        lnkEditFields.Visible = False 'Don't allow edit of source fields

                        txtDelimiter.Visible = False
                        lblDelimiter.Visible = False

                        ' Restores the position and header captured in the constructor, in case an
                        ' earlier Constant or Merge choice replaced them with "NA".
                        txtPosition.Text = mOriginalPosition
                        txtHeader.Text = mOriginalValue

                        txtHeader.Text = mOriginalValue
                        txtFilterText.Enabled = True
                        ListView1.Enabled = True
                    ' The value box holds a file name. SaveAndClose combines it with FilePath and
                    ' refuses to save if that file does not exist.
                    Case FieldMatchType_.MappedValue

                        lblDefaultValue.Visible = True
                        lblDefaultValue.Text = "Mapping File Name:"
                        txtDefaultValue.Visible = True
                        txtDefaultValue.ReadOnly = False
                        lnkEditFields.Visible = False 'Don't allow edit of source fields

                        ShowHideDelimiterField(False)

                        txtPosition.Text = mOriginalPosition
                        txtHeader.Text = mOriginalValue

                        txtHeader.Text = mOriginalValue
                        txtFilterText.Enabled = True
                        ListView1.Enabled = True
                    ' Setting txtPosition to "NA" keeps the FieldMatchType getter reading the "NA"
                    ' list. SaveAndClose writes "NA" as the source column for this type.
                    Case FieldMatchType_.Constant
                        lblDefaultValue.Visible = True
                        lblDefaultValue.Text = "Value:"
                        txtDefaultValue.Visible = True
                        txtDefaultValue.ReadOnly = False
                        lnkEditFields.Visible = False 'Don't allow edit of source fields

                        ShowHideDelimiterField(False)

                        txtPosition.Text = "NA"
                        txtHeader.Text = "NA"

                        txtHeader.Text = mOriginalValue
                        txtFilterText.Enabled = True
                        ListView1.Enabled = True
                    ' The box is read-only because the list is edited only through lnkEditFields.
                    ' That link opens SourceFieldSelector, whose picks run AddRemoveSourceField.
                    Case FieldMatchType_.Merge
                        lblDefaultValue.Visible = True
                        lblDefaultValue.Text = "Source fields to merge (in order):"
                        txtDefaultValue.Visible = True
                        txtDefaultValue.ReadOnly = True
                        lnkEditFields.Visible = True 'Source fields can be edited

                        ShowHideDelimiterField(False)

                        txtPosition.Text = "NA"
                        txtHeader.Text = "NA"

                        txtHeader.Text = mOriginalValue
                        txtFilterText.Enabled = True
                        ListView1.Enabled = True
                    ' ShowHideDelimiterField(True) disables the value box and moves it to the
                    ' right of the now-visible delimiter box.
                    Case FieldMatchType_.Split
                        lblDefaultValue.Visible = True
                        lblDefaultValue.Text = "Not used for split:"
                        txtDefaultValue.Visible = True
                        txtDefaultValue.ReadOnly = False
                        lnkEditFields.Visible = False 'Don't allow edit of source fields

                        ShowHideDelimiterField(True)

                        txtPosition.Text = mOriginalPosition
                        txtHeader.Text = mOriginalValue

                        txtFilterText.Enabled = True
                        ListView1.Enabled = True
                    ' The value box holds the report field that SaveAndClose stores as the ROI
                    ' value. A template field is optional for this type.
                    Case FieldMatchType_.ROIMatch
                        lblDefaultValue.Visible = True
                        lblDefaultValue.Text = "Report field:"
                        txtDefaultValue.Visible = True
                        txtDefaultValue.ReadOnly = False
                        lnkEditFields.Visible = False 'Don't allow edit of source fields

                        ShowHideDelimiterField(False)

                        txtPosition.Text = mOriginalPosition
                        txtHeader.Text = mOriginalValue

                        txtFilterText.Enabled = True
                        ListView1.Enabled = True
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show("Error in SelectedIndexChanged: " & ex.Message)
        End Try

    End Sub

    Private Sub PDIFieldMatcher_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' RemoveHandler on a handler that is already detached does nothing, so the earlier removal
        ' in lnkEsc_LinkClicked does not make this call fail.
        RemoveHandler SourceFieldSelector.SourceFieldSelected, AddressOf AddRemoveSourceField
    End Sub

    '#======================================================================================
    '    Event Handler=lnkEsc.LinkClicked
    '#======================================================================================
    Private Sub lnkEsc_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEsc.LinkClicked
        Try
            RemoveHandler SourceFieldSelector.SourceFieldSelected, AddressOf AddRemoveSourceField
            ' Cancel tells the caller not to read PDIFieldMatchDetail. Closing then raises
            ' FormClosed, which removes the subscription again.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            MessageBox.Show("Error closing form: " & ex.Message)
        End Try
    End Sub


    '#======================================================================================
    '    Event Handler=ListView1.ColumnClick
    '#======================================================================================
    Private Sub ListView1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        Try
            Dim prevCol As Integer = e.Column

            ' Clicking the sorted column again flips the direction, while a new column always
            ' starts ascending. For example, clicking column 2 twice sorts types from A to Z and
            ' then from Z to A.
            If mComparer.column = e.Column Then

                If mComparer.sortAsc = True Then
                    mComparer.sortAsc = False
                Else
                    mComparer.sortAsc = True
                End If

            Else
                mComparer.column = e.Column
                mComparer.sortAsc = True

            End If

            ' Sort re-applies mComparer with the updated column and direction.
            ListView1.Sort()

        Catch ex As Exception
        End Try
    End Sub


    '#======================================================================================
    '    Event Handler=Button1.Click
    '#======================================================================================
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click


        Try
            ' SaveAndClose shows its own messages for missing input and leaves the form open. Only
            ' unexpected exceptions reach this handler.
            SaveAndClose()

        Catch ex As Exception
            MessageBox.Show("Error saving setting: " & ex.Message)

        End Try

    End Sub

    '#======================================================================================
    '    Event Handler=ListView1.DoubleClick
    '#======================================================================================
    Private Sub ListView1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Try
            ' A double-click that does not land on a row has no selection and is ignored.
            If ListView1.SelectedItems.Count <= 0 Then Exit Sub

            Select Case FieldMatchType
                ' Only Standard and Split save on a double-click. Every other type is saved
                ' through Button1.
                Case FieldMatchType_.Standard, FieldMatchType_.Split
                    SaveAndClose()
            End Select

        Catch ex As Exception
            MessageBox.Show("An error occurred selecting the item: " & ex.Message)
        End Try

    End Sub

    '#======================================================================================
    '    Event Handler=JRichTextbox1.TextChanged
    '#======================================================================================
    Private Sub JRichTextbox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilterText.TextChanged
        Try
            ' Each change of filter text rebuilds the whole list from the schema. Any row selected
            ' before the change is lost, and the user has to select it again.
            loadAvailableList()
        Catch ex As Exception
            MessageBox.Show("An error occurred filtering the list of available fields: " & ex.Message)

        End Try
    End Sub

    '#======================================================================================
    '    Event Handler=txtDefaultValue.MouseClick
    '#======================================================================================
    Private Sub txtDefaultValue_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDefaultValue.MouseClick
        Try
            If FieldMatchType = FieldMatchType_.Merge Then
            ElseIf FieldMatchType = FieldMatchType_.Split Then
            End If
        Catch ex As Exception
            MessageBox.Show("Error in txtDefaultValue.MouseClick: " & ex.Message)
        End Try

    End Sub

    '#======================================================================================
    '    Event Handler=lnkEditFields.LinkClicked
    '#======================================================================================
    Private Sub lnkEditFields_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEditFields.LinkClicked
        Try

            ' The selector gets the caller's source rows. Its picks arrive through the shared
            ' SourceFieldSelected event, which this form subscribed to in the constructor.
            Dim selector As New SourceFieldSelector(mSourceFileItems)
            ' Places the selector next to the Save button, level with the edit link, in screen
            ' coordinates taken from this form's location.
            selector.Location = New Point(Me.Location.X + Button1.Left, Me.Location.Y + lnkEditFields.Top)
            selector.ShowDialog()
            ' ShowDialog does not dispose a modal form when it closes, so it is disposed here.
            selector.Dispose()


        Catch ex As Exception
            MessageBox.Show("Error opening Edit form " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles one position in the comma-separated Merge list in txtDefaultValue. With text "3, 5":
    ''' position "5" gives "3" (removed), and position "7" gives "3, 5, 7" (appended).
    ''' </summary>
    Public Sub AddRemoveSourceField(ByVal position As String)
        Try
            ' An empty list simply becomes the single position.
            If txtDefaultValue.Text = "" Then
                txtDefaultValue.Text = position
            Else
                Dim newValue As String = ""
                Dim parts As String() = txtDefaultValue.Text.Split(","c)
                For Each p As String In parts
                    ' Parts are trimmed and compared exactly, so "5" matches " 5". A position that
                    ' appears twice is removed twice.
                    If p.Trim <> position Then
                        If newValue = "" Then

                            newValue = p.Trim
                        Else
                            newValue = newValue & ", " & p.Trim
                        End If
                    End If

                Next
                ' An unchanged list means the position was not in it, so it is appended at the
                ' end. This keeps the merge order equal to the order of picking.
                If newValue = txtDefaultValue.Text Then
                    newValue = txtDefaultValue.Text.Trim & ", " & position
                End If

                txtDefaultValue.Text = newValue
            End If
        Catch ex As Exception
            MessageBox.Show("Error in Adding or Removing SourceField " & ex.Message)
        End Try

    End Sub
    '#======================================================================================
    '   Load up the Match Type combo
    '#======================================================================================
    Public Sub LoadMatchTypeCombo()

        ' Runs once from the constructor, so the offered list is fixed by the position passed in.
        ' Later changes to txtPosition by SelectedIndexChanged do not reload it, and the order of
        ' each array must match the index mapping in FieldMatchType.
        If txtPosition.Text = "NA" Then
            cmbMatchType.DataSource = {"Constant Value", "Merge Values", "Split Values"}
        Else
            ' The filter matches a column of the file against the ROI report, so it is offered
            ' on column rows.
            cmbMatchType.DataSource = {"Standard Match", "Has Any Value Yes/No", "Mapped Value", "Filter Matching Field"}
        End If
    End Sub

    '#======================================================================================
    '   Hide/Show the delimiter field. In order to make room, the "Value" field is compressed
    '#======================================================================================
    Public Sub ShowHideDelimiterField(trueToShow As Boolean)
        ' The value box is disabled whenever the delimiter box is shown, and enabled again when it
        ' is hidden.
        txtDefaultValue.Enabled = Not trueToShow
        If trueToShow Then


            ' Example: with txtDelimiter.Right at 300 and Button1.Left at 500, the value box
            ' starts at 308 and is 500 - 300 - 20 = 180 wide, so it ends 12 pixels before the
            ' button.
            lblDefaultValue.Left = txtDelimiter.Right + 8
            txtDefaultValue.Left = txtDelimiter.Right + 8
            txtDefaultValue.Width = Button1.Left - (txtDelimiter.Right) - 20


            txtDelimiter.Visible = True
            lblDelimiter.Visible = True
        Else
            ' The same layout, anchored to the combo's right edge when the delimiter box is
            ' hidden.
            lblDefaultValue.Left = cmbMatchType.Right + 8
            txtDefaultValue.Left = cmbMatchType.Right + 8
            txtDefaultValue.Width = Button1.Left - (cmbMatchType.Right) - 20

            txtDelimiter.Visible = False
            lblDelimiter.Visible = False
        End If
    End Sub

    '#======================================================================================
    '   Save the mapedit setting. This occurs when the user clicks the "Save" button or
    '   double-clicks a mapedit item.
    '#======================================================================================
    Public Sub SaveAndClose()

        ' Every value starts empty, so values the chosen type does not use are saved empty. Load
        ' relies on that to tell the type when the setting is reopened.
        Dim tablename As String = ""
        Dim fieldname As String = ""
        Dim sourceFileCol As String = ""
        Dim fieldType As String = ""
        Dim fieldLength As String = ""
        Dim fieldDefVal As String = ""
        Dim matchVal As String = ""
        Dim delimiterVal As String = ""
        Dim filterVal As String = ""
        Dim mappedFileVal As String = ""
        Dim recNumb As String = ""
        ' Stays "No" unless the type is HasAnyValueYesNo. Load compares this value
        ' case-insensitively with "yes".
        Dim hasAnyValueYesNo As String = "No"
        Dim intVal As Integer = 0

        ' The record number is normalised: "007" is saved as "7", while empty or non-numeric text
        ' is saved as "1".
        If Integer.TryParse(RecNum.Text, intVal) Then
            recNumb = intVal.ToString
        Else
            recNumb = "1"
        End If

        ' Each case exits without closing when input is missing, leaving the form open for
        ' correction. No new setting is built in that case.
        Select Case FieldMatchType

            Case FieldMatchType_.Standard, FieldMatchType_.HasAnyValueYesNo
                'All variables should be filled in

                If ListView1.SelectedItems.Count = 0 Then
                    MsgBox("Select a PDI template field", vbOKOnly)
                    Exit Sub
                Else
                    ' Subitems 0 to 3 are table, field, type and length, as loadValue builds them.
                    ' The field is the displayed name, which can be a property name rather than
                    ' the database column name.
                    tablename = ListView1.SelectedItems(0).SubItems(0).Text
                    fieldname = ListView1.SelectedItems(0).SubItems(1).Text
                    sourceFileCol = txtPosition.Text
                    fieldType = ListView1.SelectedItems(0).SubItems(2).Text
                    fieldLength = ListView1.SelectedItems(0).SubItems(3).Text
                    If FieldMatchType = FieldMatchType_.HasAnyValueYesNo Then hasAnyValueYesNo = "Yes"
                End If

            ' Needs both a value and a template field, and always stores "NA" as the source
            ' column.
            Case FieldMatchType_.Constant

                If txtDefaultValue.Text = "" Then
                    MsgBox("Enter a Default Value", vbOKOnly)
                    txtDefaultValue.Focus()
                    Exit Sub
                ElseIf ListView1.SelectedItems.Count = 0 Then
                    MsgBox("Select a PDI template field", vbOKOnly)
                    Exit Sub
                Else

                    tablename = ListView1.SelectedItems(0).SubItems(0).Text
                    fieldname = ListView1.SelectedItems(0).SubItems(1).Text
                    sourceFileCol = "NA"
                    fieldType = ListView1.SelectedItems(0).SubItems(2).Text
                    fieldLength = ListView1.SelectedItems(0).SubItems(3).Text
                    fieldDefVal = txtDefaultValue.Text
                End If


            ' The comma list built by AddRemoveSourceField is saved as the merge value, with "NA"
            ' as the source column.
            Case FieldMatchType_.Merge

                If txtDefaultValue.Text = "" Then
                    MsgBox("Select at least 1 source field", vbOKOnly)
                    txtDefaultValue.Focus()
                    Exit Sub
                ElseIf ListView1.SelectedItems.Count = 0 Then
                    MsgBox("Select a PDI template field", vbOKOnly)
                    Exit Sub
                Else
                    tablename = ListView1.SelectedItems(0).SubItems(0).Text
                    fieldname = ListView1.SelectedItems(0).SubItems(1).Text
                    sourceFileCol = "NA"
                    fieldType = ListView1.SelectedItems(0).SubItems(2).Text
                    fieldLength = ListView1.SelectedItems(0).SubItems(3).Text
                    matchVal = txtDefaultValue.Text
                End If

            Case FieldMatchType_.Split

                ' The check runs on trimmed text, so a delimiter of only spaces counts as missing
                ' and the save is refused.
                If txtDelimiter.Text.Trim = "" Then
                    MsgBox("Delimiter is required for splits.", vbOKOnly)
                    txtDelimiter.Focus()
                    Exit Sub
                ElseIf ListView1.SelectedItems.Count = 0 Then
                    MsgBox("Select a PDI template field", vbOKOnly)
                    Exit Sub
                Else
                    tablename = ListView1.SelectedItems(0).SubItems(0).Text
                    fieldname = ListView1.SelectedItems(0).SubItems(1).Text
                    sourceFileCol = txtPosition.Text
                    fieldType = ListView1.SelectedItems(0).SubItems(2).Text
                    fieldLength = ListView1.SelectedItems(0).SubItems(3).Text
                    delimiterVal = txtDelimiter.Text.Trim
                    fieldDefVal = txtDefaultValue.Text.Trim
                End If

            ' This is the only type that may save without a template field. When nothing is
            ' selected, the table is left empty, so the column is read by the filter only, and
            ' field, type and length become "NA".
            Case FieldMatchType_.ROIMatch
                If txtDefaultValue.Text = "" Then
                    MsgBox("Enter a filter match field", vbOKOnly)
                    txtDefaultValue.Focus()
                    Exit Sub
                ElseIf ListView1.SelectedItems.Count = 0 Then
                    tablename = ""
                    fieldname = "NA"
                    fieldType = "NA"
                    fieldLength = "NA"
                Else
                    tablename = ListView1.SelectedItems(0).SubItems(0).Text
                    fieldname = ListView1.SelectedItems(0).SubItems(1).Text
                    fieldType = ListView1.SelectedItems(0).SubItems(2).Text
                    fieldLength = ListView1.SelectedItems(0).SubItems(3).Text
                End If
                ' Both branches above fall through to here, so the column position and filter
                ' field are saved whether or not a template field was selected.
                sourceFileCol = txtPosition.Text
                filterVal = txtDefaultValue.Text
            Case FieldMatchType_.MappedValue
                If ListView1.SelectedItems.Count = 0 Then
                    MsgBox("Select a PDI template field", vbOKOnly)
                    Exit Sub
                Else
                    ' The name is resolved under FilePath. An empty name combines to the folder
                    ' itself, which File.Exists reports as missing, so the save is refused.
                    If Not File.Exists(Path.Combine(mFilepath, txtDefaultValue.Text.Trim)) Then
                        MsgBox("Could not find file: " & Path.Combine(mFilepath, txtDefaultValue.Text.Trim))
                        Exit Sub
                    End If
                    tablename = ListView1.SelectedItems(0).SubItems(0).Text
                    fieldname = ListView1.SelectedItems(0).SubItems(1).Text
                    sourceFileCol = txtPosition.Text
                    fieldType = ListView1.SelectedItems(0).SubItems(2).Text
                    fieldLength = ListView1.SelectedItems(0).SubItems(3).Text
                    mappedFileVal = txtDefaultValue.Text.Trim

                End If
        End Select

        ' The property gets a new object; the setting passed in is not edited by this method. The
        ' remaining values are assigned after construction.
        PDIFieldMatchDetail = New CSVSetting(tablename, fieldname, sourceFileCol, fieldType, fieldLength, False, recNumb, hasAnyValueYesNo)
        PDIFieldMatchDetail.DefaultValue = fieldDefVal
        PDIFieldMatchDetail.MergeValue = matchVal
        PDIFieldMatchDetail.SplitValue = delimiterVal
        PDIFieldMatchDetail.ROIValue = filterVal
        PDIFieldMatchDetail.MapFileValue = mappedFileVal

        ' OK tells the caller to read PDIFieldMatchDetail. Closing raises FormClosed, which
        ' removes the SourceFieldSelected subscription.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    '#================================================================================
    '   Load up the available PDI template fields -- the available fields can be
    '   filtered using the filter textbox, as well.
    '#================================================================================
    Private Sub loadAvailableList()
        ' Clearing the list also drops the current selection. Callers that need a row selected,
        ' such as Load, call selectValue after this.
        ListView1.Items.Clear()

        ' If the schema failed to load there is nothing to list, and the list stays empty.
        If Not IsNothing(mPDISchema) Then
            For Each row As DataRow In mPDISchema.Rows
                ' A row is added only when its table is allowed and every filter word matches one
                ' of its values.
                If tableCanBePopulated(row("TABLE_NAME").ToString) AndAlso rowMeetsFilter(row) Then loadValue(row)
            Next
        End If

        ' Rows are re-sorted with mComparer's current column and direction, so a rebuild keeps the
        ' order the user chose.
        ListView1.Sort()
    End Sub

    '#======================================================================================
    '    Does the row meet the filter value, if any (true if no filter value)?
    '#======================================================================================
    Private Function rowMeetsFilter(row As DataRow) As Boolean
        ' An empty filter keeps every row of an allowed table.
        If txtFilterText.Text = "" Then
            Return True
        Else
            ' This type mapping must stay identical to the one in loadValue, so the filter tests
            ' the same type text that the list shows. Codes not listed stay as their raw text.
            Dim fieldType As String = row("DATA_TYPE").ToString()
            Dim fieldlength As String = "NA"
            Select Case fieldType
                Case "7"
                    fieldType = "Date"
                Case "130"
                    fieldType = "String"
                    fieldlength = row("CHARACTER_MAXIMUM_LENGTH").ToString()
                Case "11"
                    fieldType = "Boolean"
                Case "6"
                    fieldType = "Currency"
                Case "2"
                    fieldType = "Integer"
                Case "3"
                    fieldType = "Long"
                Case "4"
                    fieldType = "Single"
            End Select


            ' The filter tests the raw column name. A row shown under a property name by loadValue
            ' is therefore matched on its underlying column name, not on what is displayed.
            Dim tableName As String = row("TABLE_NAME").ToString()
            Dim fieldName As String = row("COLUMN_NAME").ToString()

            ' Words are split on single spaces. Each word must appear in the table, field, type or
            ' length text. Example: "client date" keeps Date columns of tables whose name contains
            ' "CLIENT". Non-string rows have length "NA", so the word "na" matches all of them.
            Dim filterText = txtFilterText.Text.Trim().Split(" "c)

            For Each filter As String In filterText
                Dim upperFilter As String = filter.ToUpper.Trim
                If Not tableName.ToUpper.Contains(upperFilter) AndAlso Not fieldName.ToUpper.Contains(upperFilter) AndAlso Not fieldType.ToUpper.Contains(upperFilter) AndAlso Not fieldlength.ToUpper.Contains(upperFilter) Then
                    Return False
                End If
            Next

            Return True
        End If
    End Function

    '#======================================================================================
    '    Select the item in the listview corresponding to the mPDIFieldMatchDetail
    '#======================================================================================
    Private Sub selectValue(ByVal tableName As String, ByVal fieldName As String)
        ' Matching ignores case, and the first row whose table and field both match is selected.
        ' If no row matches, nothing is selected, and most types then ask for a template field on
        ' save.
        For Each item As ListViewItem In ListView1.Items
            If item.SubItems(0).Text.ToUpper = tableName.ToUpper AndAlso item.SubItems(1).Text.ToUpper = fieldName.ToUpper Then
                item.EnsureVisible()
                item.Selected = True
                txtDefaultValue.Tag = item
                Exit For
            End If
        Next
    End Sub

    '#======================================================================================
    '    Helper Functions
    '#======================================================================================

    '#================================================================================
    '   Load a value 
    '#================================================================================
    Private Sub loadValue(ByVal row As DataRow)

        'Convert the datatype code to string
        Dim fieldType As String = row("DATA_TYPE").ToString()
        Dim fieldlength As String = "NA"
        Select Case fieldType
            Case "7"
                fieldType = "Date"
            Case "130"
                fieldType = "String"
                fieldlength = row("CHARACTER_MAXIMUM_LENGTH").ToString()
            Case "11"
                fieldType = "Boolean"
            Case "6"
                fieldType = "Currency"
            Case "2"
                fieldType = "Integer"
            Case "3"
                fieldType = "Long"
            Case "4"
                fieldType = "Single"

        End Select

        ' The shown field name comes from PropertyFieldMapManager when it returns a non-empty
        ' name, and falls back to the database column name otherwise.
        Dim propertyNme As String = PropertyFieldMapManager.instance.PropertyName(row("TABLE_NAME").ToString, row("COLUMN_NAME").ToString)
        Dim fieldName As String = propertyNme
        If fieldName = "" Then fieldName = row("COLUMN_NAME").ToString()

        ' The subitem order (table, field, type, length) is what SaveAndClose, selectValue and
        ' itemComparer index into.
        Dim listItem As New ListViewItem(New String() {row("TABLE_NAME").ToString, fieldName, fieldType, fieldlength})

        ListView1.Items.Add(listItem)


    End Sub

    '#================================================================================
    '   Return false for tables that are not updatable.
    '#================================================================================
    Private Function tableCanBePopulated(ByVal tableName As String) As Boolean
        ' The check ignores case because the name is upper-cased and the listed names are upper
        ' case. Example: "MSysObjects" starts with "MSYS" once upper-cased, so it is excluded.
        Return Not tableName.ToUpper.StartsWith("MSYS") AndAlso Not excludedTableNames.Contains(tableName.ToUpper)
    End Function


    '#================================================================================
    '   List of tables that are not updatable
    '#================================================================================
    Private ReadOnly Property excludedTableNames As List(Of String)
        Get
            ' The list is built on the first call and kept for the life of the form.
            If IsNothing(mExcludedTableNames) Then
                mExcludedTableNames = New List(Of String)
                mExcludedTableNames.Add("EXP_COUNTY_RFT")
                mExcludedTableNames.Add("EXP_MAP_CLIENT_PROVIDER")
                mExcludedTableNames.Add("EXP_OWNERSHIP_STATUS_RFT")
                mExcludedTableNames.Add("EXP_PROVIDER_TYPE_RFT")
                mExcludedTableNames.Add("EXP_STATE_RFT")
                mExcludedTableNames.Add("EXP_TEST_DEFINITION")
                mExcludedTableNames.Add("EXP_VERSION")
                mExcludedTableNames.Add("EXP_VERSION_HISTORY")
            End If

            Return mExcludedTableNames
        End Get
    End Property

    Private Sub RecNum_KeyPress(sender As Object, e As KeyPressEventArgs) Handles RecNum.KeyPress
        ' Character code 8 (backspace) and codes 48 to 57, the digits 0 to 9, get through. Every
        ' other typed key is swallowed.
        If AscW(e.KeyChar) <> 8 Then
            If AscW(e.KeyChar) < 48 OrElse AscW(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub txtDelimiter_Click(sender As Object, e As EventArgs) Handles txtDelimiter.Click
        Dim display As New List(Of String)
        ' Each source row is shown as its subitem 1 and subitem 2 joined by " - ". These rows come
        ' from the caller's mSourceFileItems.
        For Each itm As ListViewItem In mSourceFileItems
            display.Add(itm.SubItems(1).Text & " - " & itm.SubItems(2).Text)
            Debug.WriteLine(itm.SubItems(1).Text & " - " & itm.SubItems(2).Text)
        Next

        ' The Splitter dialog starts from the current delimiter and the list of source rows.
        Dim splitter As New Splitter(txtDelimiter.Text, display)

        splitter.ShowDialog()

        ' The delimiter changes only when the dialog reports Ok, so cancelling keeps the old text.
        If splitter.Ok Then txtDelimiter.Text = splitter.Rval
        splitter.Dispose()


    End Sub

    Private Sub lnkConfigureValues_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' Example: position "4" with record number "2" gives "MappedValues_4_2.xml" in the
        ' FilePath folder.
        Dim fileNme = "MappedValues_" & txtPosition.Text & "_" & RecNum.Text & ".xml"
        Dim fullPath As String = Path.Combine(FilePath, fileNme)
        Dim tbl As DataTable = GetMappingDataset(fullPath).Tables(0)

    End Sub

    ''' <summary>
    ''' An existing file is read with ReadXml. A missing file gets a new dataset with a "Mappings"
    ''' table of "key" and "value" columns, which is written straight to that path. Either way
    ''' Tables(0) is present when the file holds a table.
    ''' </summary>
    Private Function GetMappingDataset(ByVal filePathandName As String) As DataSet
        Dim ds As DataSet
        If IO.File.Exists(filePathandName) Then
            ds = New DataSet
            ds.ReadXml(filePathandName)
        Else
            ds = New DataSet
            Dim table As DataTable = New DataTable("Mappings")
            table.Columns.Add("key")
            table.Columns.Add("value")
            ds.Tables.Add(table)
            ' Writing the empty table at once means the next call for the same path reads a file
            ' instead of creating one.
            ds.WriteXml(filePathandName)
        End If
        Return ds
    End Function

End Class
