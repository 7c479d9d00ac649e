/*
 * Tests a calendar control whose first child is a ToolBar with one button per day of a month.
 * Helpers reach that toolbar, list which buttons are pushed and simulate clicks. The tests check
 * button labels and image indices, pushing and releasing days, the date reported on a click,
 * authorisation lookups in DataTables assigned to TimeSheet and AuthDates, and resource strings.
 * Each test builds its own TSCalendar, so no state carries between tests.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using COMTSTCalendar;
using Xunit;

public class TSCalendarTests
{
    static ToolBar Strip(TSCalendar calendar)
    {
        // Assumes the toolbar is the calendar's first child control; the cast throws otherwise.
        return (ToolBar)calendar.Controls[0];
    }

    static int[] PushedIndices(TSCalendar calendar)
    {
        // Maps each pushed button to its index and others to -1, then drops the -1s, giving
        // zero-based day positions such as 28 for day 29.
        return Strip(calendar).Buttons.Cast<ToolBarButton>()
            .Select((button, index) => button.Pushed ? index : -1).Where(index => index >= 0).ToArray();
    }

    // What Mono's ToolBar does on a click of a toggle button: flip Pushed, then raise ButtonClick.
    static void Click(TSCalendar calendar, int index)
    {
        ToolBarButton button = Strip(calendar).Buttons[index];
        button.Pushed = !button.Pushed;
        // OnButtonClick is protected, so reflection calls it on the strip; handlers then see the
        // already flipped Pushed state.
        typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(Strip(calendar), new object[] { new ToolBarButtonClickEventArgs(button) });
    }

    [Fact]
    public void SetToolBarShowsOneLabelledColouredButtonPerDay()
    {
        TSCalendar calendar = new TSCalendar();
        string[] labels = { "Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat" };
        // A leap February (29 days) and a December (31 days) cover two month lengths.
        foreach (DateTime month in new[] { new DateTime(2024, 2, 1), new DateTime(2026, 12, 1) })
        {
            calendar.SetToolBar(month.Year, month.Month);
            ToolBar.ToolBarButtonCollection buttons = Strip(calendar).Buttons;
            Assert.Equal(DateTime.DaysInMonth(month.Year, month.Month), buttons.Count);
            for (int day = 1; day <= buttons.Count; day++)
            {
                DayOfWeek weekday = new DateTime(month.Year, month.Month, day).DayOfWeek;
                bool weekend = weekday == DayOfWeek.Saturday || weekday == DayOfWeek.Sunday;
                Assert.Equal(labels[(int)weekday], buttons[day - 1].Text);
                // Weekend images start at 62 and weekday images at 93, offset by day minus one:
                // 2024-02-03 is a Saturday, giving 62 + 2 = 64, and 2024-02-05 is a Monday, giving
                // 93 + 4 = 97.
                Assert.Equal((weekend ? 62 : 93) + day - 1, buttons[day - 1].ImageIndex);
                Assert.False(buttons[day - 1].Rectangle.IsEmpty);
            }
        }
        // The image count stays 124 whatever month is shown, four runs of 31 matching the offsets
        // 0, 31, 62 and 93 used in these tests.
        Assert.Equal(124, Strip(calendar).ImageList.Images.Count);
    }

    [Fact]
    public void SetToolBarButtonPushesOnlyThatDayAndRejectsDaysPastTheEnd()
    {
        TSCalendar calendar = new TSCalendar();
        calendar.SetToolBarButton(2024, 2, 29);
        Assert.Equal(29, Strip(calendar).Buttons.Count);
        Assert.Equal(new[] { 28 }, PushedIndices(calendar));

        // The one-argument overload uses the current year and month, so the expected button count
        // depends on when the test runs.
        calendar.SetToolBarButton(3);
        Assert.Equal(DateTime.DaysInMonth(DateTime.Now.Year, DateTime.Now.Month), Strip(calendar).Buttons.Count);
        Assert.Equal(new[] { 2 }, PushedIndices(calendar));

        // 2023 is not a leap year, so February 29 does not exist; ThrowsAny also accepts
        // subclasses such as ArgumentOutOfRangeException.
        Assert.ThrowsAny<ArgumentException>(() => calendar.SetToolBarButton(2023, 2, 29));
    }

    [Fact]
    public void SetPushedButtonPushesAndReleasesOneButton()
    {
        TSCalendar calendar = new TSCalendar();
        calendar.SetToolBar(2024, 2);
        calendar.SetPushedButton(4, true);
        Assert.Equal(new[] { 4 }, PushedIndices(calendar));
        calendar.SetPushedButton(4, false);
        Assert.Empty(PushedIndices(calendar));
    }

    [Fact]
    public void ClickingADayReleasesTheOthersAndReportsItsDateOnce()
    {
        TSCalendar calendar = new TSCalendar();
        calendar.SetToolBar(2024, 2);
        List<DateTime> reported = new List<DateTime>();
        calendar.OnPushButton += (sender, e) => reported.Add(e.date);

        // A button's date is its index plus one, so index 5 reports February 6.
        Click(calendar, 5);
        Click(calendar, 10);
        Assert.Equal(new[] { 10 }, PushedIndices(calendar));
        // Clicking the pushed day again leaves it pushed and reports nothing, so only two dates
        // are recorded.
        Click(calendar, 10);
        Assert.Equal(new[] { 10 }, PushedIndices(calendar));
        Assert.Equal(new[] { new DateTime(2024, 2, 6), new DateTime(2024, 2, 11) }, reported);
    }

    [Fact]
    public void AuthorisationIsReadFromTheTimeSheetRowOfThatDate()
    {
        DataTable timeSheet = new DataTable("TimeSheet");
        timeSheet.Columns.Add("TSDate", typeof(DateTime));
        timeSheet.Columns.Add("LowAuth", typeof(bool));
        timeSheet.Columns.Add("HighAuth", typeof(bool));
        // The 9:30 time shows that the lookup matches on the date alone.
        timeSheet.Rows.Add(new DateTime(2024, 2, 5, 9, 30, 0), true, false);
        timeSheet.Rows.Add(new DateTime(2024, 2, 6), false, true);
        TSCalendar calendar = new TSCalendar();
        calendar.TimeSheet = timeSheet;

        Assert.True(calendar.IsAutorizied(new DateTime(2024, 2, 5)));
        Assert.False(calendar.IsHighAutorized(new DateTime(2024, 2, 5)));
        Assert.False(calendar.IsAutorizied(new DateTime(2024, 2, 6)));
        Assert.True(calendar.IsHighAutorized(new DateTime(2024, 2, 6)));
        // With no row for the date, both lookups throw instead of returning false.
        Assert.Throws<IndexOutOfRangeException>(() => calendar.IsAutorizied(new DateTime(2024, 2, 7)));
        Assert.Throws<IndexOutOfRangeException>(() => calendar.IsHighAutorized(new DateTime(2024, 2, 7)));
    }

    [Fact]
    public void IsHighAuthLocalMatchesTheDateWhateverItsTime()
    {
        DataTable authDates = new DataTable("AuthDates");
        authDates.Columns.Add("TSDate", typeof(DateTime));
        authDates.Rows.Add(new DateTime(2024, 2, 5));
        TSCalendar calendar = new TSCalendar();

        // Before AuthDates is assigned the check returns false rather than throwing.
        Assert.False(calendar.IsHighAuthLocal(new DateTime(2024, 2, 5)));
        calendar.AuthDates = authDates;
        Assert.True(calendar.IsHighAuthLocal(new DateTime(2024, 2, 5, 15, 30, 0)));
        Assert.False(calendar.IsHighAuthLocal(new DateTime(2024, 2, 6)));
    }

    [Fact]
    public void AuthImagesTurnTheDayGreenOrYellow()
    {
        TSCalendar calendar = new TSCalendar();
        calendar.SetToolBar(2024, 2);
        calendar.SetAuthImage(new DateTime(2024, 2, 10));
        calendar.SetUnAuthImage(new DateTime(2024, 2, 11));
        // The authorised image is 31 plus the zero-based index; the unauthorised image is the
        // index itself, so day 11 gets 10.
        Assert.Equal(31 + 9, Strip(calendar).Buttons[9].ImageIndex);
        Assert.Equal(10, Strip(calendar).Buttons[10].ImageIndex);
    }

    [Fact]
    public void LoadResourceStringReadsTheNeutralStringsAndRejectsAnInvalidCulture()
    {
        Assert.Equal("Mon", Resources.LoadResourceString("de", "Mon"));
        // The "de" lookup returns the neutral "Mon", while an invalid culture name raises an
        // ArgumentException or a subclass.
        Assert.ThrowsAny<ArgumentException>(() => Resources.LoadResourceString("no such culture", "Mon"));
    }
}
