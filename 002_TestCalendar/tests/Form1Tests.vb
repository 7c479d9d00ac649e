''' <summary>
''' Builds and shows Form1 so that layout runs, then checks both calendar strips. Each strip must
''' hold one button per day of the current month, and the first button must show the first day's
''' three-letter weekday. The first strip must wrap onto more rows, while the second stays on one
''' row. Pushing a day button and raising its click must put that date in the form's title.
''' </summary>
Public Class Form1Tests

    Private Shared ReadOnly StripNames As String() = {"TsCalendar1", "TsCalendar2"}

    Private Shared Function Strip(ByVal form As Form, ByVal name As String) As ToolBar
        ' The strip is taken to be the first child of the named control, cast to ToolBar.
        Return CType(form.Controls(name).Controls(0), ToolBar)
    End Function

    <Fact>
    Public Sub LoadShowsTheCurrentMonthInBothStrips()
        Dim firstDay As New Date(Date.Now.Year, Date.Now.Month, 1)
        Using form As New TestCalendar.Form1()
            form.Show()
            For Each name As String In StripNames
                Dim buttons As ToolBar.ToolBarButtonCollection = Strip(form, name).Buttons
                Assert.Equal(Date.DaysInMonth(firstDay.Year, firstDay.Month), buttons.Count)
                Assert.Equal(firstDay.DayOfWeek.ToString().Substring(0, 3), buttons(0).Text)
            Next
            Dim wrapped As ToolBar.ToolBarButtonCollection = Strip(form, "TsCalendar1").Buttons
            Dim oneRow As ToolBar.ToolBarButtonCollection = Strip(form, "TsCalendar2").Buttons
            Assert.True(wrapped(wrapped.Count - 1).Rectangle.Y > wrapped(0).Rectangle.Y)
            Assert.Equal(oneRow(0).Rectangle.Y, oneRow(oneRow.Count - 1).Rectangle.Y)
        End Using
    End Sub

    <Fact>
    Public Sub PickingADayOnEitherStripShowsItsDateInTheTitle()
        Using form As New TestCalendar.Form1()
            form.Show()
            Dim day As Integer = 1
            For Each name As String In StripNames
                ' Day is 10 for the first strip and 19 for the second, and index day - 1 picks
                ' that day's button.
                day += 9
                Dim toolBar As ToolBar = Strip(form, name)
                Dim button As ToolBarButton = toolBar.Buttons(day - 1)
                button.Pushed = True
                ' OnButtonClick is not public, so reflection is used to raise the ButtonClick
                ' event without a mouse click.
                GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.Instance Or BindingFlags.NonPublic) _
                    .Invoke(toolBar, New Object() {New ToolBarButtonClickEventArgs(button)})
                Assert.Equal(New Date(Date.Now.Year, Date.Now.Month, day).ToShortDateString(), form.Text)
            Next
        End Using
    End Sub
End Class
