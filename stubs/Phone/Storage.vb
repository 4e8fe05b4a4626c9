' Stand-in for the phone's System.IO.IsolatedStorage.IsolatedStorageSettings and System.Net.HttpUtility.
' The settings are kept in the app's isolated store (the real one of .NET), so they last across runs.
Imports System.Text.Json

Namespace System.IO.IsolatedStorage
    Public NotInheritable Class IsolatedStorageSettings
        Private Const FileName As String = "__ApplicationSettings"
        Private Shared Opened As IsolatedStorageSettings
        Private ReadOnly Values As New Dictionary(Of String, Object)

        Public Shared ReadOnly Property ApplicationSettings As IsolatedStorageSettings
            Get
                If Opened Is Nothing Then Opened = New IsolatedStorageSettings()
                Return Opened
            End Get
        End Property

        ''' <summary>A new run of the app reads the settings from the store again.</summary>
        Friend Shared Sub Forget()
            Opened = Nothing
        End Sub

        Private Sub New()
            Using store = IsolatedStorageFile.GetUserStoreForApplication()
                If Not store.FileExists(FileName) Then Return
                Using reader As New StreamReader(store.OpenFile(FileName, FileMode.Open, FileAccess.Read))
                    For Each pair In JsonSerializer.Deserialize(Of Dictionary(Of String, String))(reader.ReadToEnd())
                        Values(pair.Key) = pair.Value
                    Next
                End Using
            End Using
        End Sub

        Default Public Property Item(key As String) As Object
            Get
                Return Values(key)
            End Get
            Set(value As Object)
                Values(key) = value
            End Set
        End Property

        Public Function Contains(key As String) As Boolean
            Return Values.ContainsKey(key)
        End Function

        Public Sub Add(key As String, value As Object)
            Values.Add(key, value)
        End Sub

        Public Function Remove(key As String) As Boolean
            Return Values.Remove(key)
        End Function

        Public Sub Clear()
            Values.Clear()
        End Sub

        Public Sub Save()
            Using store = IsolatedStorageFile.GetUserStoreForApplication()
                Using writer As New StreamWriter(store.CreateFile(FileName))
                    ' CStr stores every value as text, so after Forget and a new read an Integer 5
                    ' comes back as the String "5". The phone's settings keep each value's type.
                    writer.Write(JsonSerializer.Serialize(Values.ToDictionary(Function(p) p.Key, Function(p) CStr(p.Value))))
                End Using
            End Using
        End Sub
    End Class
End Namespace

Namespace System.Net
    Public NotInheritable Class HttpUtility
        Public Shared Function UrlDecode(url As String) As String
            Return WebUtility.UrlDecode(url)
        End Function
    End Class
End Namespace
