Namespace Cylaza.Mediware.CAS.Domain
    Public Class TVDisplayRoomsMappingDto
        ''' <summary>
        ''' Zero makes SaveDisplayRoomMapping insert a row; any other value updates the row with
        ''' this serial.
        ''' </summary>
        Public Property TmnSlNo As Integer
        Public Property MhCode As String
        Public Property TrnSlNo As Integer
        Public Property EqCode As String
        Public Property UserCode As String
        Public Property RmdEdDate As DateTime
    End Class
End Namespace
