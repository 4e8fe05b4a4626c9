' Tips page that builds its whole layout in code each time Loaded fires. It is a fixed-height
' scroll viewer holding a wrapping text block of setup steps, followed by a button that opens a
' video tutorial in the phone's browser. The button takes the user off the page, so Loaded runs
' again on return and the layout is rebuilt from scratch rather than added to.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Tasks

Partial Public Class tips
    Inherits PhoneApplicationPage

    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub


    Private Sub PhoneApplicationPage_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Dim myScrollViewer As New ScrollViewer
        Dim myTextBlock As New TextBlock()
        myTextBlock.TextWrapping = TextWrapping.Wrap
        myScrollViewer.Content = myTextBlock

        ' A vertical StackPanel gives its children unlimited height, so without a fixed height the
        ' ScrollViewer would stretch to the full text and never scroll.
        myScrollViewer.Height = 570

        Dim mystack As New StackPanel
        mystack.Children.Add(myScrollViewer)

        Dim PlayVideo As New Button
        PlayVideo.Content = "A video tutorial"
        ' A new button gets this handler on every load, and the old one is dropped with the old
        ' panel by the Clear below.
        AddHandler PlayVideo.Click, AddressOf PlayVideo_Click
        mystack.Children.Add(PlayVideo)

        ' Loaded fires again when the user comes back from the tutorial, so the earlier copy goes.
        ContentPanel.Children.Clear()
        ContentPanel.Children.Add(mystack)

        ' The text block is new on each load, so appending with &= starts from empty and the text
        ' never appears twice.
        myTextBlock.Text &= "A few facts you should know before you comment on this app: windows phone does not allow third party apps to access the Office hub, the only way to transfer Office documents to your phone is via the Internet Explorer. For the same reason this App cannot upload files from to a PC, because it does not have the right to access Office hub. Third party apps can download any data to its own isolated storage space but again that won't be accessible to other apps so it is useless for this app to download a Word document to its own isolated storage. If your Phone is unlocked then you don't need this app, unless you like wireless file transfer, which I do all the time."
        ' Two line breaks before each step leave a blank line between paragraphs.
        myTextBlock.Text &= ControlChars.NewLine & ControlChars.NewLine & "1.   Download HFS from this website on your PC: http://www.rejetto.com/hfs/?f=dl . It is absolutely safe, although it does change registry settings in order to add a right-click menu item."
        myTextBlock.Text &= ControlChars.NewLine & ControlChars.NewLine & "2.   Run HFS. In the window (left-pane), drag and drop all the files that you want to copy to your phone. Or if you have allowed it to add a right-click menu item you can directly click on a file and choose 'Add to HFS'."
        myTextBlock.Text &= ControlChars.NewLine & ControlChars.NewLine & "3.   Connect your phone to PC via USB and run Zune software (recommended) .Or connect your phone to the same wireless LAN (sometimes needs to change firewall settings). Launch the App and tap 'Add new...' On the next page, enter the IP address and the port number as given by HFS into the corresponding boxes."
        myTextBlock.Text &= ControlChars.NewLine & ControlChars.NewLine & "4.   Tap on big tile in the App or the 'refresh' button in the application bar to load the file list onto your Phone. Tap on any item to open it. If you transfer Office documents, don't forget to 'Save as' a copy on your phone. PDF files are automatically saved."
        myTextBlock.Text &= ControlChars.NewLine & ControlChars.NewLine & "5.   Do not try to load too many files into HFS at once. You have to download them one by one any way. The button below is a video tutorial for a previous version of this app, but it is essentially the same except the UI."

    End Sub

    Private Sub PlayVideo_Click(sender As Object, e As RoutedEventArgs)
        Dim WebBrowserTask1 As New WebBrowserTask()
        WebBrowserTask1.Uri = New Uri("http://video.example/tutorial", UriKind.Absolute)
        ' Show hands the address to the phone's browser, which leaves the app. Coming back brings
        ' this page back and fires Loaded again.
        WebBrowserTask1.Show()
    End Sub

End Class
