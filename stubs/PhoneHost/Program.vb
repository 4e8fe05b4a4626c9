' The stand-in phone's host program: starts the app on the stand-in phone, shows the current page as
' text after each gesture and reads the user's gestures one per line from standard input.
Imports System.Windows
Imports StandInPhone

Module Program
    Function Main() As Integer
        Console.OutputEncoding = Text.Encoding.UTF8
        Device.Echo = AddressOf Console.WriteLine
        Device.AskUser = Function()
                             Console.WriteLine("(ok or cancel?)")
                             Return If(Console.ReadLine()?.Trim().ToLowerInvariant() = "cancel", MessageBoxResult.Cancel, MessageBoxResult.OK)
                         End Function
        Try
            Device.Start(GetType(PCFileDownload.App).Assembly)
            Console.WriteLine(Device.Screen())
            Do Until Device.Closed
                Dim line As String = Console.ReadLine()
                If line Is Nothing Then Exit Do
                If line.Trim() = "" Then Continue Do
                Try
                    Device.Gesture(line)
                Catch ex As ArgumentException
                    Console.WriteLine("? " & ex.Message & " (gestures: tap X, hold X, pick TEXT, type X TEXT, tick X, untick X, swipe, button X, menu X, back, tile N)")
                    Continue Do
                End Try
                Console.WriteLine(Device.Screen())
            Loop
            Return 0
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return 1
        End Try
    End Function
End Module
