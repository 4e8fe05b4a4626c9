Imports System.IO
Imports System.IO.IsolatedStorage
''' <summary>
''' Holds the saved computers for the life of the process. App loads it again when the app comes
''' back and it reports no data.
''' </summary>
Public Class MainViewModel

    Private ListOfHost As New List(Of Host)

    Public Property IsDataLoaded As Boolean

    ''' <summary>
    ''' Reads the computers as MainPage.LoadUserSettings does: the name is the file name before
    ''' ".txt" and the address is the file's first line.
    ''' </summary>
    Public Sub LoadData()
        ListOfHost.Clear()
        Using isoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
            If isoStore.DirectoryExists("UserPC") Then
                For Each FileName As String In isoStore.GetFileNames("UserPC/*.txt")
                    Using reader As New StreamReader(isoStore.OpenFile("UserPC/" & FileName, FileMode.Open, FileAccess.Read))
                        ListOfHost.Add(New Host With {.HostName = FileName.Remove(FileName.IndexOf(".txt")), .HostIP = reader.ReadLine})
                    End Using
                Next
            End If
        End Using
        IsDataLoaded = True
    End Sub

End Class
