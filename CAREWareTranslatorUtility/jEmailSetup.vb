''' <summary>
''' Holds mail server settings and a recipient list, and is marked serializable so the whole object
''' can be persisted. The list is created on first read, so the getter never returns Nothing.
''' AddRecipient skips exact duplicates and RemoveRecipient ignores absent addresses, and each sets
''' HasChanges only when the list really changes. Writes to the public fields leave HasChanges
''' untouched. GetRecipientString joins the addresses with commas and no spaces, so "a" and "b" give
''' "a,b" and an empty list gives an empty string.
''' </summary>
<Serializable()> Public Class jEmailSetup
    Public Sub New()
        Me.HasChanges = False
    End Sub
    Public Property RecipientList() As ArrayList
        Get
            If IsNothing(Me.mRecipientList) Then
                Me.mRecipientList = New ArrayList
            End If
            Return Me.mRecipientList
        End Get
        Set(ByVal Value As ArrayList)
            Me.mRecipientList = Value
        End Set
    End Property
    Private mRecipientList As ArrayList = Nothing
    Public ServerAddress As String = ""
    Public RequiresAuthentication As Boolean = False
    Public UserName As String = ""
    Public Password As String = ""
    Public RequiresSSL As Boolean = False
    Public FromEmail As String = ""

    Public HasChanges As Boolean = False
    Public Sub AddRecipient(ByVal recipientAddress As String)
        If Not Me.RecipientList.Contains(recipientAddress) Then
            Me.RecipientList.Add(recipientAddress)
            Me.HasChanges = True
        End If
    End Sub
    Public Sub RemoveRecipient(ByVal recipientAddress As String)
        If Me.RecipientList.Contains(recipientAddress) Then
            Me.RecipientList.Remove(recipientAddress)
            Me.HasChanges = True
        End If
    End Sub
    Public Function GetRecipientString() As String
        Dim retVal As String = ""
        For Each recipientAddress As String In Me.RecipientList
            If retVal <> "" Then retVal += ","
            retVal += recipientAddress
        Next
        Return retVal
    End Function
End Class
