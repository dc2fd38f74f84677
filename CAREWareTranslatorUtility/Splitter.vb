Public Class Splitter
    ''' <summary>
    ''' Set to True only after a valid OK click, so callers can read Ok and Rval once the form has
    ''' closed.
    ''' </summary>
    Public Ok As Boolean = False
    Public Rval As String = ""

    ''' <summary>
    ''' Fills the form from an encoded "pos|elem|delim" string, using the decoded position as an
    ''' index into filed_pos_list.
    ''' </summary>
    Public Sub New(ByVal delimiter_vals As String, ByVal filed_pos_list As List(Of String))
        ' This call is required by the designer.
        InitializeComponent()

        cmbFieldPos.DataSource = filed_pos_list

        Dim helper As New SplitterHelper(delimiter_vals)
        cmbFieldPos.SelectedIndex = helper.CsvPos
        txtDelimiter.Text = helper.Delimiter
        cmbElementPos.Text = helper.ElemPos
    End Sub

    Private Sub OkBtn_Click(sender As Object, e As EventArgs) Handles OkBtn.Click
        Try
            Rval = ""

            If cmbFieldPos.SelectedIndex = -1 Then
                MsgBox("Field Position is required")
                Exit Sub
            End If

            If txtDelimiter.Text = "" Then
                MsgBox("Delimiter is required")
                Exit Sub
            End If

            If cmbElementPos.SelectedIndex = -1 Then
                MsgBox("Element position is required")
                Exit Sub
            End If

            ' The field index goes in as a string, and the constructor keeps only the part before
            ' any "-".
            Dim helper As New SplitterHelper(cmbFieldPos.SelectedIndex.ToString, cmbElementPos.SelectedItem.ToString, txtDelimiter.Text)
            Rval = helper.Encode
            Ok = True
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Cancel leaves Ok False and Rval empty.
    ''' </summary>
    Private Sub CancleBtn_Click(sender As Object, e As EventArgs) Handles CancleBtn.Click
        Rval = ""
        Me.Close()
    End Sub
End Class


Public Class SplitterHelper
    Public CsvPos As Integer
    Public ElemPos As String
    Public Delimiter As String

    ''' <summary>
    ''' Decodes "2|Last|," into CsvPos 2, ElemPos "Last" and Delimiter ",". If the first pipe is
    ''' missing or is the first character, no field is set.
    ''' </summary>
    Public Sub New(ByVal parse_this As String)
        Dim i As Integer = parse_this.IndexOf("|", 0)
        If i > 0 Then
            CsvPos = Integer.Parse(parse_this.Substring(0, i))
            Dim start As Integer = i + 1
            i = parse_this.IndexOf("|", start)
            If i > 0 Then

                ElemPos = parse_this.Substring(start, i - start)

                ' Everything after the second pipe becomes the delimiter, so a trailing pipe gives
                ' an empty Delimiter.
                If parse_this.Length > i Then
                    Delimiter = parse_this.Substring(i + 1)
                End If
            End If
        End If
    End Sub

    Public Sub New(ByVal pCsvPos As String, ByVal pElemPos As String, ByVal pDelimiter As String)
        ' "3 - Name" gives 3, and a non-numeric first part makes Integer.Parse throw.
        CsvPos = Integer.Parse(pCsvPos.Split("-"c)(0).Trim)
        ElemPos = pElemPos
        Delimiter = pDelimiter
    End Sub

    Public Function Encode() As String
        ' Produces the same layout that the single-string constructor parses.
        Return CsvPos.ToString + "|" + ElemPos + "|" + Delimiter
    End Function

    Public Function GetSplit(ByVal csv_col_val As String) As String
        ' CChar keeps only the first character of Delimiter, so longer delimiters split on that
        ' character alone.
        Dim ele() As String = csv_col_val.Split(CChar(Delimiter))
        Dim r_val As Integer = -1

        ' Names map to zero-based indexes, and "Last" depends on the split count, so "a,b,c" gives
        ' 2.
        Select Case ElemPos
            Case "First"
                r_val = 0
            Case "Last"
                r_val = ele.Length - 1
            Case "2nd"
                r_val = 1
            Case "3rd"
                r_val = 2
            Case "4th"
                r_val = 3
            Case "5th"
                r_val = 4
        End Select

        ' A position past the last element, or an unknown one, gives an empty string rather than
        ' an error.
        If r_val > -1 AndAlso ele.Length > r_val Then
            Return ele(r_val).Trim
        Else
            Return ""
        End If

    End Function

End Class
