''' <summary>
''' Sets both calendars' toolbars to the current year and month when the form loads, and puts the
''' date from either calendar's button event in the window title.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TsCalendar1.SetToolBar(DateTime.Now.Year, DateTime.Now.Month)
        TsCalendar2.SetToolBar(DateTime.Now.Year, DateTime.Now.Month)
    End Sub

    Private Sub TsCalendar1_OnPushButton(ByVal sender As Object, ByVal e As COMTSTCalendar.ToolBarEventArgs) Handles TsCalendar1.OnPushButton
        Me.Text = e.date.ToShortDateString()
    End Sub

    ''' <summary>
    ''' Both handlers write the title, so it shows whichever calendar was pushed last.
    ''' </summary>
    Private Sub TsCalendar2_OnPushButton(ByVal sender As Object, ByVal e As COMTSTCalendar.ToolBarEventArgs) Handles TsCalendar2.OnPushButton
        Me.Text = e.date.ToShortDateString()
    End Sub
End Class
