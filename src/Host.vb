''' <summary>
''' Holds one saved host's display name and its address string.
''' </summary>
Public Class Host

    Public Property HostName As String

    Public Property HostIP As String

End Class
