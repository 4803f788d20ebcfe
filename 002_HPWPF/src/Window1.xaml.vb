' Shows the chord name held in MainWindow.chstr in its own window and tints the window's
' background by the name's root note. A DispatcherTimer started on load polls the shared string on
' each tick. It sorts the leading letters into one of twelve pitch classes, or an unknown case,
' and maps that class to a fixed colour. Closing the window stops the timer and clears
' MainWindow.chwin_disp. EnglishConvert is a shared helper that rewrites German B/H note names
' into English ones.
Imports System.Threading

''' <summary>
''' Interaction logic for chordwindow.xaml
''' </summary>
Partial Public Class Window1

    ''' <summary>
    ''' A DispatcherTimer raises Tick on the UI thread, so sync can set TextBlock1 and Background
    ''' directly.
    ''' </summary>
    Dim WithEvents Timer As System.Windows.Threading.DispatcherTimer = New System.Windows.Threading.DispatcherTimer
    Public Shared mystr As String

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' TimeSpan(Long) counts 100-nanosecond ticks, so 50000 gives a 5 ms polling interval.
        Timer.Interval = New System.TimeSpan(50000)
        Timer.Start()

    End Sub

    Private Sub sync() Handles Timer.Tick

        mystr = MainWindow.chstr

        Dim blackisis As String = "♯" ' = "#" ' e. g. HC#M = "C#Major" (if english=false)
        Dim blackisisdes As String = "♭" ' = "b" ' e. g. CbM = "Cb" (if english=false)
        ' The array has slots 0 to 12, but only 0 to 11 are set; slot i is true when the name
        ' starts with the pitch class i semitones above C.
        Dim b(12) As Boolean

        b(0) = (mystr.StartsWith("C") And Not mystr.StartsWith("Cis") And Not mystr.StartsWith("C" + blackisis))
        b(1) = (mystr.StartsWith("C" + blackisis) Or mystr.StartsWith("Cis") Or mystr.StartsWith("D" + blackisisdes) Or mystr.StartsWith("Des"))
        b(2) = (mystr.StartsWith("D") And Not mystr.StartsWith("Dis") And Not mystr.StartsWith("D" + blackisis) And Not mystr.StartsWith("Des") And Not mystr.StartsWith("D" + blackisisdes))
        b(3) = (mystr.StartsWith("D" + blackisis) Or mystr.StartsWith("Dis") Or mystr.StartsWith("E" + blackisisdes) Or mystr.StartsWith("Es"))
        b(4) = (mystr.StartsWith("E") And Not mystr.StartsWith("Es") And Not mystr.StartsWith("E" + blackisisdes))
        b(5) = (mystr.StartsWith("F") And Not mystr.StartsWith("Fis") And Not mystr.StartsWith("F" + blackisis))
        b(6) = (mystr.StartsWith("F" + blackisis) Or mystr.StartsWith("Fis") Or mystr.StartsWith("G" + blackisisdes) Or mystr.StartsWith("Ges"))
        b(7) = (mystr.StartsWith("G") And Not mystr.StartsWith("Gis") And Not mystr.StartsWith("G" + blackisis) And Not mystr.StartsWith("Ges") And Not mystr.StartsWith("G" + blackisisdes))
        b(8) = (mystr.StartsWith("G" + blackisis) Or mystr.StartsWith("Gis") Or mystr.StartsWith("A" + blackisisdes) Or mystr.StartsWith("As"))
        b(9) = (mystr.StartsWith("A") And Not mystr.StartsWith("Ais") And Not mystr.StartsWith("A" + blackisis) And Not mystr.StartsWith("As") And Not mystr.StartsWith("A" + blackisisdes))
        ' In German naming (english False), a plain "B" is B-flat and goes to class 10, while "H"
        ' is natural B in class 11.
        If MainWindow.english = True Then b(10) = (mystr.StartsWith("A" + blackisis) Or mystr.StartsWith("Ais") Or mystr.StartsWith("B" + blackisisdes) Or mystr.StartsWith("Bes")) Else b(10) = (mystr.StartsWith("A" + blackisis) Or mystr.StartsWith("Ais") Or mystr.StartsWith("B"))
        If MainWindow.english = True Then b(11) = (mystr.StartsWith("B") And Not mystr.StartsWith("Bes") And Not mystr.StartsWith("B" + blackisisdes)) Else b(11) = (mystr.StartsWith("H"))

        Dim i As Integer
        ' r starts at 12, the unknown case, and the loop keeps the highest i whose flag is true.
        ' For example, "F♯m" leaves b(5) false but sets b(6), so r becomes 6.
        Dim r As Integer = 12

        For i = 0 To 11 Step 1
            If b(i) Then r = i
        Next

        Dim mycolor As Windows.Media.Color
        mycolor.A = 255

        ' Each class gets an opaque RGB mix of 0xFF, 0xB2/0xB3 and 0x66 channels; a name that
        ' matched no class is shown on white.
        Select Case r
            Case 0
                mycolor.R = 255
                mycolor.G = &H66
                mycolor.B = &H66
            Case 1
                mycolor.R = 255
                mycolor.G = &HB2
                mycolor.B = &H66
            Case 2
                mycolor.R = 255
                mycolor.G = 255
                mycolor.B = &H66
            Case 3
                mycolor.R = &HB3
                mycolor.G = 255
                mycolor.B = &H66
            Case 4
                mycolor.R = &H66
                mycolor.G = 255
                mycolor.B = &H66
            Case 5
                mycolor.R = &H66
                mycolor.G = 255
                mycolor.B = &HB3
            Case 6
                mycolor.R = &H66
                mycolor.G = 255
                mycolor.B = 255
            Case 7
                mycolor.R = &H66
                mycolor.G = &HB3
                mycolor.B = 255
            Case 8
                mycolor.R = &H66
                mycolor.G = &H66
                mycolor.B = 255
            Case 9
                mycolor.R = &HB3
                mycolor.G = &H66
                mycolor.B = 255
            Case 10
                mycolor.R = 255
                mycolor.G = &H66
                mycolor.B = 255
            Case 11
                mycolor.R = 255
                mycolor.G = &H66
                mycolor.B = &HB2
            Case 12 ' unknown name
                mycolor.R = 255
                mycolor.G = 255
                mycolor.B = 255
        End Select

        TextBlock1.Text = mystr
        Me.Background = New System.Windows.Media.SolidColorBrush(mycolor)

    End Sub

    ''' <summary>
    ''' The result is written back through the ByRef argument. "B" is replaced before "H" so that B
    ''' produced from H is not turned into B-flat again. Replace acts on every occurrence, not only
    ''' the root; with usesnf False, "H7" becomes "B7" and "B" becomes "Bes".
    ''' </summary>
    Public Shared Sub EnglishConvert(ByRef mystr As String)
        If MainWindow.english = True Then
            If MainWindow.usesnf Then
                mystr = Replace(mystr, "B", "B♭") ' =  B-Flat
                mystr = Replace(mystr, "H", "B") ' = natural B
            Else
                mystr = Replace(mystr, "B", "Bes") ' = B-Flat
                mystr = Replace(mystr, "H", "B") ' = natural B
            End If

        End If

    End Sub

    ''' <summary>
    ''' Stopping the timer here ends polling once the window starts closing.
    ''' </summary>
    Private Sub Window_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        MainWindow.chwin_disp = False
        Timer.Stop()
    End Sub

End Class
