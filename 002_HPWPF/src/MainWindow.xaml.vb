''' <summary>
''' Interaction logic for MainWindow.xaml: the chord's name, typed in German naming, goes to Window1.
''' </summary>
Class MainWindow

    Public Shared chstr As String = ""
    Public Shared english As Boolean
    Public Shared usesnf As Boolean
    Public Shared chwin_disp As Boolean

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        english = CheckBox1.IsChecked
        usesnf = CheckBox2.IsChecked
        Dim mystr As String = TextBox1.Text
        Window1.EnglishConvert(mystr)
        chstr = mystr
        If chwin_disp = False Then
            chwin_disp = True
            Dim chwin As New Window1
            chwin.Show()
        End If
    End Sub

End Class
