''' <summary>
''' Takes part of one column as described by the split setting. The column position comes from
''' mSH.CsvPos, not ElementArrayPosition.
''' </summary>
Public Class CSVSplitDataNibbler
    Inherits CSVDataNibbler
    Protected mSH As SplitterHelper

    Public Sub New(ByVal pTableName As String, ByVal pPropertyName As String, _
                   ByVal pDataType As String, ByVal pElementArrayPosition As Integer, _
                   ByVal pMaxLength As Integer, ByVal pUserRequired As Boolean, _
                   ByVal pSplitValue As String, _
                   ByVal pRecNum As String)
        MyBase.New(pTableName, pPropertyName, pDataType, pElementArrayPosition, pMaxLength, pUserRequired, pRecNum)

        'create a splitter helper
        mSH = New SplitterHelper(pSplitValue)

    End Sub

    Public Overrides Sub SetValue(ByVal parsedArray As System.Array, ByVal csvObject As CSV_RecordType)

        Dim value As String = GetValue(parsedArray)

        If value <> "" AndAlso value.ToUpper <> "NULL" Then

            'split the value
            Dim splitval As String = mSH.GetSplit(value)

            'stip out chars of datatype is number/double (a leading minus sign stays)
            If DataType = CSVDataNibbler.DataType_.Double_ OrElse DataType = CSVDataNibbler.DataType_.Integer_ Then
                Dim s As String = ""
                For Each c As Char In splitval.ToCharArray
                    If (c >= "0"c AndAlso c <= "9"c) OrElse c = "."c OrElse (c = "-"c AndAlso s = "") Then
                        s = s & c
                    End If
                Next
                splitval = s
            Else        'otherwise just trim it
                splitval = splitval.Trim
            End If

            'if obj has prop, then set it
            If ObjectHasProperty(csvObject, PropertyName) Then
                ' MaxLength is not applied to the split value.
                CallByName(csvObject, PropertyName, CallType.Set, splitval)
            Else            'else if object does not have prop, assume dyna-rec
                'NOTE: GOING FORWARD: treat all new fields that do not fail this as dyna-fied data
                csvObject.AddValueGeneric(PropertyName, splitval, DataType)
            End If

        End If

    End Sub

    Public Overrides Function GetValue(ByVal pParsedArray As System.Array) As Object

        Try
            ' Any failure here, including a position past the end of the row, is rethrown with the
            ' encoded split setting.
            Return pParsedArray(mSH.CsvPos)
        Catch ex As Exception
            Throw New System.Exception("Error getting split value: " & mSH.Encode)
        End Try

    End Function


End Class
