''' <summary>
''' Asks for the file name of the ROI report, which is read from the Config Folder.
''' </summary>
Public Class ROIFilterConfig
    Inherits Dialog1

    Public Sub New()
        MyBase.New("ROI report file name (in the Config Folder)")
    End Sub

    Public Property ConfigValue As String
        Get
            Return TextValue
        End Get
        Set(ByVal value As String)
            TextValue = value
        End Set
    End Property
End Class
