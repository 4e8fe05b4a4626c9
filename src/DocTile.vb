''' <summary>
''' One entry of a computer's file list: its name without the extension, the extension (or
''' "folder"), and its address on the computer.
''' </summary>
Public Class DocTile

    Public Property Title As String

    Public Property Type As String

    Public Property url As Uri

End Class
