Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Shared conversions for database and form values. The nz functions treat Nothing, DBNull, an
''' empty string and MinValue sentinels as missing and return the given default.
''' </summary>
Public Class jHelperMethods

    ''' <summary>
    ''' Drives nzDate parsing, shortDateString and SQLDateStyle. The latter two treat only "en-US",
    ''' compared case-insensitively, as month-first; every other value gives day-first.
    ''' </summary>
    Public Shared _CultureString As String = "en-US"

    ''' <summary>
    ''' GregorianYear must be 1 to 9999. The year is re-read through the current culture's calendar,
    ''' so it comes back unchanged only when that calendar is Gregorian.
    ''' </summary>
    Public Shared Function LocalYear(ByVal GregorianYear As Integer) As Integer
        Dim gregorianDate As New DateTime(GregorianYear, 1, 1, New System.Globalization.GregorianCalendar())
        Return Integer.Parse(gregorianDate.ToString("yyyy"))
    End Function

    ''' <summary>
    ''' Double, Single and Integer MinValue all count as missing and map to defaultValue. Anything
    ''' else goes through CType, so a non-numeric string throws InvalidCastException.
    ''' </summary>
    Public Shared Function nzDbl(ByVal Value As Object, Optional ByVal defaultValue As Double = Double.MinValue) As Double

        ' If the value is not recorded
        If IsNothing(Value) Then
            Return defaultValue

            ' If the returning value's type is DBNull
        ElseIf Value.GetType Is GetType(DBNull) Then
            Return defaultValue

            ' If the returning value is an empty string
        ElseIf Value.ToString() = "" Then
            Return defaultValue

            ' If the returning value is Double.MinValue
        ElseIf TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue Then
            Return defaultValue

            ' If the returning value is Single.MinValue
        ElseIf TypeOf (Value) Is Single AndAlso CType(Value, Single) = Single.MinValue Then
            Return defaultValue

            ' If the returning value is Integer.MinValue
        ElseIf TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue Then
            Return defaultValue

        Else
            Return CType(Value, Double)

        End If

    End Function

    Public Shared Function nzSng(ByVal Value As Object, Optional ByVal defaultValue As Single = Single.MinValue) As Single

        ' If the value is not recorded
        If IsNothing(Value) Then
            Return defaultValue

            ' If the returning value's type is DBNull
        ElseIf Value.GetType Is GetType(DBNull) Then
            Return defaultValue

            ' If the returning value is an empty string
        ElseIf Value.ToString() = "" Then
            Return defaultValue

            ' If the returning value is Double.MinValue
        ElseIf TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue Then
            Return defaultValue

            ' If the returning value is Single.MinValue
        ElseIf TypeOf (Value) Is Single AndAlso CType(Value, Single) = Single.MinValue Then
            Return defaultValue

            ' If the returning value is Integer.MinValue
        ElseIf TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue Then
            Return defaultValue

        Else
            Return CType(Value, Single)

        End If

    End Function

    ''' <summary>
    ''' Date is tested before DBNull so the short-date option applies; a Date.MinValue then yields
    ''' "" rather than valueIfNull. Only Double and Integer MinValue count as missing here, not
    ''' Single.
    ''' </summary>
    Public Shared Function nzStr(ByVal Value As Object, Optional ByVal valueIfNull As String = "", Optional ByVal useShortDateFormatForDates As Boolean = False) As String

        ' If the value is not recorded
        If IsNothing(Value) Then
            Return valueIfNull

        ElseIf Value.GetType Is GetType(Date) AndAlso useShortDateFormatForDates Then
            Return shortDateString(CType(Value, Date))

            ' If the returning value's type is DBNull
        ElseIf Value.GetType Is GetType(DBNull) Then
            Return valueIfNull

        ElseIf Value.GetType Is GetType(System.String) Then
            Return Value.ToString()

        ElseIf Value.GetType Is GetType(System.Guid) Then
            Return Value.ToString()

            ' If the returning value is not DBNull
        ElseIf Not (IsDBNull(Value)) Then

            ' If the returning value is Double.MinValue
            If Value.GetType Is GetType(Double) AndAlso CType(Value, Double) = Double.MinValue Then
                Return valueIfNull

                ' If the returning value is Integer.MinValue
            ElseIf Value.GetType Is GetType(Integer) AndAlso CType(Value, Integer) = Integer.MinValue Then
                Return valueIfNull

            Else
                Return Value.ToString()

            End If
            ' If the value type is DBNull, return whatever you want to use for the default
        Else
            Return valueIfNull

        End If

    End Function

    ''' <summary>
    ''' Same missing-value rules as nzDbl. Fractions are rounded to even by CType, so 2.5 becomes 2
    ''' and 3.5 becomes 4; out-of-range values throw OverflowException.
    ''' </summary>
    Public Shared Function nzInt(ByVal Value As Object, Optional ByVal defaultValue As Integer = Integer.MinValue) As Integer

        If IsNothing(Value) Then
            Return defaultValue

        ElseIf Value.GetType Is GetType(DBNull) Then
            Return defaultValue


        ElseIf Value.ToString() = "" Then
            Return defaultValue

        ElseIf TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue Then
            Return defaultValue

        ElseIf TypeOf (Value) Is Single AndAlso CType(Value, Single) = Single.MinValue Then
            Return defaultValue

        ElseIf TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue Then
            Return defaultValue

        Else
            Return CType(Value, Integer)

        End If

    End Function

    Public Shared Function nzLong(ByVal Value As Object, Optional ByVal defaultValue As Long = Int64.MinValue) As Long

        If IsNothing(Value) Then
            Return defaultValue
        ElseIf Value.GetType Is GetType(DBNull) Then
            Return defaultValue
        ElseIf Value.ToString() = "" Then
            Return defaultValue
        ElseIf TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue Then
            Return defaultValue
        ElseIf TypeOf (Value) Is Single AndAlso CType(Value, Single) = Single.MinValue Then
            Return defaultValue
        ElseIf TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue Then
            Return defaultValue
        Else
            Return CType(Value, Long)
        End If

    End Function

    ''' <summary>
    ''' Missing values give Date.MinValue. Strings are trimmed and parsed with the culture in
    ''' _CultureString, then as a compact date; other values are cast directly.
    ''' </summary>
    Public Shared Function nzDate(ByVal Value As Object) As Date
        Try

            If IsNothing(Value) Then
                Return Date.MinValue
            ElseIf Value.GetType Is GetType(DBNull) Then
                Return Date.MinValue
            ElseIf Value.ToString() = "" Then
                Return Date.MinValue

            Else

                Dim d As Date = Date.MinValue
                Dim pProvider As IFormatProvider = New CultureInfo(_CultureString)

                If TypeOf (Value) Is String Then

                    Value = Value.ToString.Trim()

                    If DateTime.TryParse(CStr(Value), pProvider, DateTimeStyles.None, d) = False Then
                        d = DateFromHL7String(CType(Value, String))
                    End If
                Else
                    d = CType(Value, Date)
                End If


                Return d

            End If
        Catch ex As Exception
            Throw ex

        End Try
    End Function

    Private Shared Function DateFromHL7String(ByVal s As String) As Date
        Try

            ' Reads only the first eight characters as yyyyMMdd, so trailing digits are ignored. A
            ' shorter string, non-digits or an invalid day all surface as one generic Exception
            ' naming the input.
            Return New Date(CInt(s.Substring(0, 4)), CInt(s.Substring(4, 2)), CInt(s.Substring(6, 2)))

        Catch ex As Exception
            Throw New Exception("Could not parse date from string: " & s)
        End Try
    End Function

    ''' <summary>
    ''' Non-Boolean values go through CType: "True"/"False" strings and numbers convert, nonzero
    ''' giving True. Any conversion failure returns defaultValue instead of throwing.
    ''' </summary>
    Public Shared Function nzBool(ByVal Value As Object, Optional ByVal defaultValue As Boolean = False) As Boolean

        If IsNothing(Value) Then
            Return defaultValue

        ElseIf Value.GetType Is GetType(DBNull) Then
            Return defaultValue


        ElseIf Value.GetType() Is GetType(Boolean) Then
            Return CType(Value, Boolean)

        Else
            Try
                Return CType(Value, Boolean)
            Catch ex As Exception
                Return defaultValue
            End Try

        End If

    End Function

    ''' <summary>
    ''' Left-pads to five digits, e.g. 42 becomes "00042". Values outside 0 to 99999 throw.
    ''' </summary>
    Public Shared Function SFBatchNumber(ByVal numberToConvert As Integer) As String
        If numberToConvert < 0 OrElse numberToConvert > 99999 Then
            Throw New Exception("Value must be a number between 0 and 99,999")

        ElseIf numberToConvert < 10 Then
            Return "0000" & numberToConvert
        ElseIf numberToConvert < 100 Then
            Return "000" & numberToConvert
        ElseIf numberToConvert < 1000 Then
            Return "00" & numberToConvert
        ElseIf numberToConvert < 10000 Then
            Return "0" & numberToConvert
        Else
            Return CStr(numberToConvert)

        End If
    End Function

    ''' <summary>
    ''' The trailer is "_" plus four hex digits, five characters. Labels shorter than maxLabelLength
    ''' - 5 are kept whole; longer ones keep maxLabelLength - 6 characters, so max 8 turns "AGE"
    ''' into "AG" plus trailer, 7 characters. A maxLabelLength below 6 makes Substring throw for any
    ''' label.
    ''' </summary>
    Public Shared Function UniqueLabel(ByVal originalLabel As String, ByVal maxLabelLength As Integer) As String
        ' Ensures that a variable created from originalLabel does not exceed maxLabelLength characters in length, and that it cannot be confused with
        ' an identically named variable instantiated from a lower question's label.
        Dim allowedOriginalTrunkLength As Integer = maxLabelLength - 5
        Dim trailer As String = "_" & Guid.NewGuid.ToString.Substring(0, 4)
        Dim newLabel As String
        If originalLabel.Length < allowedOriginalTrunkLength Then
            newLabel = originalLabel & trailer
        Else
            Dim trunk As String = originalLabel.Substring(0, allowedOriginalTrunkLength - 1)
            newLabel = trunk & trailer
        End If

        Return newLabel
    End Function

    Public Shared Property cultureString() As String
        Get
            Return _CultureString
        End Get
        Set(ByVal value As String)
            _CultureString = value
        End Set
    End Property

    Public Shared Function shortDateString(ByVal dateValue As Date) As String
        If dateValue = Date.MinValue Then
            Return ""
        Else
            If _CultureString.ToUpper = "EN-US" Then
                Return Format(dateValue, "MM/dd/yyyy")
            Else
                Return Format(dateValue, "dd/MM/yyyy")
            End If
        End If
    End Function

    Public Shared Function SQLDateStyle() As String
        If _CultureString.ToUpper = "EN-US" Then
            ' SQL Server CONVERT style numbers: 1 is month-first and 3 is day-first, matching the
            ' order shortDateString picks.
            Return "1"
        Else
            Return "3"
        End If
    End Function

    Public Shared Function Chop(ByVal originalString As String, ByVal maxLength As Integer) As String
        If IsNothing(originalString) OrElse originalString = "" Then
            Return ""
        End If

        Dim s As String = originalString
        If s.Length > maxLength Then
            s = originalString.Substring(0, maxLength)
        End If

        Return s

    End Function

    ''' <summary>
    ''' Always returns at least one element; consecutive or trailing delimiters yield empty strings,
    ''' e.g. "a,,b" on "," gives {"a","","b"}.
    ''' </summary>
    Public Shared Function Split(ByVal stringToSplit As String, ByVal delimiter As String) As String()
        ' Splits a single string on a delimeter into an array of strings.
        ' Example:  the string "5/1/2010" split on "/" becomes {"5","1","2010"}

        Dim splitStrings() As String
        Dim sourceString As String = stringToSplit
        Dim i As Integer = 0

        While sourceString.IndexOf(delimiter) <> -1
            ReDim Preserve splitStrings(i)
            splitStrings(i) = nzStr(sourceString.Substring(0, sourceString.IndexOf(delimiter)))

            sourceString = sourceString.Substring(sourceString.IndexOf(delimiter) + delimiter.Length)
            i += 1
        End While

        ReDim Preserve splitStrings(i)
        splitStrings(i) = nzStr(sourceString)

        Return splitStrings
    End Function

    ''' <summary>
    ''' The "f" prefix is decided from the original first character before punctuation is stripped,
    ''' e.g. "1st Visit!" becomes "f1stVisit" and "_id" becomes "fid".
    ''' </summary>
    Public Shared Function makeDBFriendlyString(ByVal inputString As String) As String
        ' Returns a modified version of inputString that can be used as a column heading 
        ' in a database or as Excel variable names.

        ' Start the return string as the input string.
        Dim outputString As String

        ' Check for bad input values.  The default name of "f" is used 
        ' if the input string is empty.
        If IsNothing(inputString) OrElse inputString.Length = 0 Then : Return "f" : End If
        outputString = inputString

        ' Excel variable names must begin with a letter.  If inputString begins
        ' with an invalid character, prepend "f" to the value.
        If Not Char.IsLetter(inputString(0)) Then : outputString = "f" & inputString : End If

        ' Remove all invalid punctuation from the string.
        For Each c As Char In inputString.ToCharArray()
            If Not Char.IsLetterOrDigit(c) Then
                outputString = outputString.Replace(CStr(c), "")
            End If
        Next

        Return outputString

    End Function

    ''' <summary>
    ''' The object graph must be marked Serializable, or BinaryFormatter throws
    ''' SerializationException. The caller casts the returned Object.
    ''' </summary>
    Public Shared Function DeepCopy(ByVal pSerializableObject As Object) As Object
        Dim objStream As New MemoryStream()
        Dim objFormatterBin As New BinaryFormatter()

        objFormatterBin.Serialize(objStream, pSerializableObject)
        objStream.Position = 0

        Return objFormatterBin.Deserialize(objStream)
    End Function


End Class
