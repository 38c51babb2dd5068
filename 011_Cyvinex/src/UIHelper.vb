Imports System.Windows.Threading

''' <summary>
''' The dialogs that every screen of the suite shares: the calendar, the patient search, the picture
''' picker and the short "saved" notice. Owner is the window they open over.
''' </summary>
Public Class UIHelper
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property Owner As Window
    ''' <summary>The date the calendar opens on, and the date picked in it.</summary>
    Public Property SelectedDate As Date
    ''' <summary>Dates that the calendar marks as holding data.</summary>
    Public Property SelectedList As New List(Of Date)
    ''' <summary>The patient found by PatientSearch.</summary>
    Public Property KI As KanjyaItem

    Public Sub New(gr As GlobalRegistry, BS As BaseSettingInfo)
        Me.gr = gr
        Me.BS = BS
    End Sub

    ''' <summary>Opens the calendar on SelectedDate; True and SelectedDate set when a date was picked.</summary>
    Public Function ShowCalendar() As Boolean
        Dim c As New Cal2(SelectedList) With {.Owner = Owner, .gr = gr, .BS = BS, .SelectedDate = SelectedDate}
        If c.ShowDialog() = True Then
            SelectedDate = c.SelectedDate
            Return True
        End If
        Return False
    End Function

    ''' <summary>Searches a patient by chart number or kana; True and KI set when one was chosen.</summary>
    Public Function PatientSearch() As Boolean
        Dim w As New WinNumPad With {.Owner = Owner, .gr = gr, .BS = BS}
        If w.ShowDialog() = True AndAlso w.Kanjya IsNot Nothing Then
            KI = w.Kanjya
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Lets the user pick pictures of patient KNo (Filter: name part of CP chart images, "" for
    ''' all). Nothing when cancelled.
    ''' </summary>
    Public Function GetPicture(KNo As String, Filter As String) As List(Of Picture.ImageListItem)
        Dim w As New Picture(gr, BS, KNo, Filter) With {.Owner = Owner, .UI = Me}
        If w.ShowDialog() = True Then Return w.SelectedItems
        Return Nothing
    End Function

    ''' <summary>Shows the "saved" notice over Owner in the given colours for Wait milliseconds.</summary>
    Public Sub ShowSave(BG As Media.Brush, BD As Media.Brush, Owner As Window, Optional Wait As Integer = 500)
        Dim w As New WinSave With {.Owner = Owner, .Background = BG}
        w.SubBorder.BorderBrush = BD
        w.SubBorder.Child = New TextBlock With {.Text = "保存しました", .FontSize = 24, .Foreground = BD}
        Dim t As New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(Wait)}
        AddHandler t.Tick, Sub()
                               t.Stop()
                               w.Close()
                           End Sub
        t.Start()
        w.ShowDialog()
    End Sub
End Class
