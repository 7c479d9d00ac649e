/*
 * Shows one month as a row of toggle buttons, one per day, in a toolbar inside a Windows Forms
 * user control, and makes them act as a single choice. SetToolBar rebuilds the buttons and the
 * DateList that maps each button index to its date, so it must run before the click handler,
 * SetToolBarButton or the image setters can look up a date. A user click leaves exactly one button
 * pushed and raises OnPushButton with that day's date. Each button's image is picked from an image
 * list in four blocks of 31, one slot per day of the month. Timesheet, authorization-date and
 * holiday DataTables are supplied through properties and searched by date. Localized strings are
 * loaded separately by Resources.
 */
using System; 
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;

namespace COMTSTCalendar
{
	public class TSCalendar : System.Windows.Forms.UserControl
	{
        /// <summary>
        /// Image list block offsets: yellow covers 0–30, green 31–61, red 62–92 and white 93–123. A
        /// day's image is its block offset plus day - 1, so day 31 green is 31 + 30 = 61.
        /// </summary>
        private const int OFFSET_YELLOW = 0;
        private const int OFFSET_RED    = OFFSET_YELLOW+31*2;
        private const int OFFSET_GREEN  = OFFSET_YELLOW+31;
        private const int OFFSET_WHITE  = OFFSET_YELLOW+31*3;
        private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.ToolBar m_tbCalendar;
		private IContainer components;

        /// <summary>
        /// Maps a 0-based button index (day - 1) to that day's DateTime. It is replaced on every
        /// SetToolBar call.
        /// </summary>
        private SortedList DateList;
        private int TotalDaysInMonth;
        /// <summary>
        /// Queried with date-range filters on TSDate, and its matching rows are read for the
        /// LowAuth and HighAuth columns.
        /// </summary>
        private DataTable m_dtTimeSheet;
        private DataTable m_dtHolidayCalendar;
        private String m_strLanguage;
        private DataTable m_dtEmployee;
        private DataTable m_dtAuthDates;
        private DateTime dtFirstWorkday;
        private DateTime dtRecentFirstWorkday;

        /// <summary>
        /// Raised only from m_tbCalendar_ButtonClick, after a click leaves one button pushed.
        /// </summary>
        public event TlbButtonHandler OnPushButton;

        public DataTable TimeSheet
        {
            get 
            {
                return m_dtTimeSheet;
            }
            set 
            {
                m_dtTimeSheet = value;
            }
        }

        /// <summary>
        /// Days before this date are given the white block offset by CheckTS, whatever the
        /// timesheet holds.
        /// </summary>
        public DateTime FirstWorkDay
        {
            get
            {
                return dtFirstWorkday;
            }
            set
            {
                dtFirstWorkday = value;
            }
        }

        /// <summary>
        /// Rows carry a TSDate column. A null table is read as "no dates" by IsHighAuthLocal.
        /// </summary>
        public DataTable AuthDates
        {
            get 
            {
                return m_dtAuthDates;
            }
            set 
            {
                m_dtAuthDates = value;
            }
        }
        public DateTime RecentFirstWorkday
        {
            get 
            {
                return dtRecentFirstWorkday;
            }
            set 
            {
                dtRecentFirstWorkday = value;
            }
        }
        public DataTable HolidayCalendar
        {
            get 
            {
                return m_dtHolidayCalendar;
            }
            set 
            {
                m_dtHolidayCalendar = value;
            }
        }
        public DataTable Employee
        {
            get 
            {
                return m_dtEmployee;
            }
            set 
            {
                m_dtEmployee = value;
            }
        }

		public TSCalendar()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

        public String Language
        {
            get
            {
                return m_strLanguage;
            }
            set
            {
                m_strLanguage = value;
            }
        }
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(TSCalendar));
			this.m_tbCalendar = new System.Windows.Forms.ToolBar();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.SuspendLayout();
			// 
			// m_tbCalendar
			// 
			this.m_tbCalendar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.m_tbCalendar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.m_tbCalendar.ButtonSize = new System.Drawing.Size(25, 36);
			this.m_tbCalendar.Divider = false;
			this.m_tbCalendar.DropDownArrows = true;
			this.m_tbCalendar.Font = new System.Drawing.Font("Microsoft Sans Serif", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.m_tbCalendar.ImageList = this.imageList1;
			this.m_tbCalendar.Location = new System.Drawing.Point(0, 0);
			this.m_tbCalendar.Name = "m_tbCalendar";
			this.m_tbCalendar.ShowToolTips = true;
			this.m_tbCalendar.Size = new System.Drawing.Size(832, 41);
			this.m_tbCalendar.TabIndex = 0;
			this.m_tbCalendar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.m_tbCalendar_ButtonClick);
			// 
			// imageList1
			// 
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// TSCalendar
			// 
			this.Controls.Add(this.m_tbCalendar);
			this.Name = "TSCalendar";
			this.Size = new System.Drawing.Size(832, 48);
			this.Load += new System.EventHandler(this.TSCalendar_Load);
			this.ResumeLayout(false);
		}
		#endregion

		private void TSCalendar_Load(object sender, System.EventArgs e)
		{
		}

        /// <summary>
        /// Throws for an invalid year or month, because DaysInMonth is called before any button is
        /// made. Buttons pushed earlier are discarded along with the old buttons.
        /// </summary>
        public void SetToolBar(int year, int month)
        {
            this.m_tbCalendar.Buttons.Clear();

            DateList = new SortedList();

            TotalDaysInMonth = DateTime.DaysInMonth(year, month);
            this.m_tbCalendar.ImageList = this.imageList1;
            for (int day = 1; day <= TotalDaysInMonth; day++)
            {
                ToolBarButton tl = new ToolBarButton();

                tl.Style = ToolBarButtonStyle.ToggleButton;

                // Labels the button with a fixed English three-letter weekday name, whatever the
                // Language setting is.
                if (new DateTime(year, month, day).DayOfWeek == DayOfWeek.Monday)
                    tl.Text = "Mon";
                else if (new DateTime(year, month, day).DayOfWeek == DayOfWeek.Tuesday)
                    tl.Text = "Tue";
                else if (new DateTime(year, month, day).DayOfWeek == DayOfWeek.Wednesday)
                    tl.Text = "Wed";
                else if (new DateTime(year, month, day).DayOfWeek == DayOfWeek.Thursday)
                    tl.Text = "Thu";
                else if (new DateTime(year, month, day).DayOfWeek == DayOfWeek.Friday)
                    tl.Text = "Fri";
                else if (new DateTime(year, month, day).DayOfWeek == DayOfWeek.Saturday)
                    tl.Text = "Sat";
                else if (new DateTime(year, month, day).DayOfWeek == DayOfWeek.Sunday)
                    tl.Text = "Sun";

                DateTime dttemp;

                dttemp = new DateTime(year, month, day);

                // Weekends start in the red block and weekdays in the white block. For example, a
                // Saturday on day 6 gets 62 + 5 = 67, and a Wednesday on day 3 gets 93 + 2 = 95.
                if (dttemp.DayOfWeek == DayOfWeek.Saturday || dttemp.DayOfWeek == DayOfWeek.Sunday)
                {
                    tl.ImageIndex = OFFSET_RED + day - 1;
                }
                else
                {
                    tl.ImageIndex = OFFSET_WHITE + day - 1;
                }

                // The days are appended in order, so the button index is day - 1, equal to the
                // DateList key. Add, unlike Insert under Mono, attaches the button to the toolbar.
                this.m_tbCalendar.Buttons.Add(tl);

                DateList.Add(day - 1, dttemp);
            }
        }


		/// <summary>
		/// ToggleButton buttons flip Pushed before this handler runs, so e.Button.Pushed is already
		/// the new state.
		/// </summary>
		private void m_tbCalendar_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// A newly pushed button releases every other pushed one, so at most one stays pushed.
			if(e.Button.Pushed)
			{
				for(int i=0;i<this.m_tbCalendar.Buttons.Count;i++)
				{
					if(m_tbCalendar.Buttons[i].Pushed && !(m_tbCalendar.Buttons[i].Equals(e.Button)))
						m_tbCalendar.Buttons[i].Pushed = false;
				}
			}
			else
			{
				// Clicking the already pushed button unpushes it. It is pushed again here and the
				// handler returns without raising OnPushButton, so the selection can't become
				// empty through a click.
				for (int i=0;i<this.m_tbCalendar.Buttons.Count;i++)
				{
					if(this.m_tbCalendar.Buttons[i].Equals(e.Button))
					{
						m_tbCalendar.Buttons[i].Pushed = true;
						return; // to avoid several changes of color
					}
				}
			}

			// Finds the one pushed button. If none is pushed, pushedIndex stays 0 and the first day
			// of the month is reported.
			int pushedIndex=0;
			for(int i=0;i<this.m_tbCalendar.Buttons.Count;i++)
			{
				if(m_tbCalendar.Buttons[i].Pushed)
					pushedIndex=i;
			}
			
			// GetByIndex(pushedIndex) returns the date that SetToolBar stored for that button.
			if (OnPushButton != null)
				OnPushButton(this, new ToolBarEventArgs(e, 
                    Convert.ToDateTime(DateList.GetByIndex(pushedIndex))));
		}

        /// <summary>
        /// Rebuilds the toolbar for the current system month and then pushes the given day. A day
        /// outside 1 to the month's length makes GetByIndex throw. Setting Pushed from code does
        /// not go through the click handler, so no event is raised. Only this button is pushed,
        /// because the rebuild has just cleared all the others.
        /// </summary>
        public void SetToolBarButton(int day)
        {
            this.SetToolBar(DateTime.Now.Year,DateTime.Now.Month);
            
            DateTime dt = Convert.ToDateTime(DateList.GetByIndex(day - 1));
            m_tbCalendar.Buttons[dt.Day-1].Pushed = true;
        }

        /// <summary>
        /// Same as the overload above, but for the given year and month. This is how a caller shows
        /// another month with one day preselected.
        /// </summary>
        public void SetToolBarButton(int year, int month, int day)
        {
            this.SetToolBar(year, month);

            DateTime dt = Convert.ToDateTime(DateList.GetByIndex(day - 1));
            m_tbCalendar.Buttons[dt.Day - 1].Pushed = true;
        }

        /// <summary>
        /// Sets one button by index without releasing the others and without raising OnPushButton.
        /// </summary>
        public void SetPushedButton(int index, bool bPushed)
        {
            m_tbCalendar.Buttons[index].Pushed = bPushed;
        }
        /// <summary>
        /// Reads LowAuth from the first timesheet row that falls on dt's day. A row must exist for
        /// that day, which CheckTS makes sure of by calling IsExist first.
        /// </summary>
        public bool IsAutorizied(DateTime dt)
        {
            bool bDetailAuthorized = true;
            DataRow[] drTemp = m_dtTimeSheet.Select(GetQueryStringByDate(dt));

            bDetailAuthorized = ( (bool)drTemp[0]["LowAuth"] == true )?true:false;
            return bDetailAuthorized;
        }
        /// <summary>
        /// Same lookup as IsAutorizied, but it reads the HighAuth column.
        /// </summary>
        public bool IsHighAutorized(DateTime dt)
        {
            bool bDetailAuthorized = true;
            DataRow[] drTemp = m_dtTimeSheet.Select(GetQueryStringByDate(dt));

            bDetailAuthorized = ((bool)drTemp[0]["HighAuth"] == true) ? true : false;
            return bDetailAuthorized;
        }
        /// <summary>
        /// Scans AuthDates row by row and compares only the year, month and day, so the time of day
        /// in TSDate is ignored. It returns false when the table is null or has no matching row.
        /// </summary>
        public bool IsHighAuthLocal(DateTime dt)
        {
            bool bDetailHighAuthorizedLocal = false;

            if ( m_dtAuthDates != null)
            {
                foreach (DataRow dr in m_dtAuthDates.Rows)
                {
                    DateTime ts = Convert.ToDateTime(dr["TSDate"]);
                    if (ts.Year == dt.Year && ts.Month == dt.Month && ts.Day == dt.Day)
                    {
                        bDetailHighAuthorizedLocal = true;
                        break;
                    }
                }
            }
            return bDetailHighAuthorizedLocal;
        }

        private Boolean IsExist(DateTime dt)
        {
            Boolean bDetailExist = true;
            DataRow[] drTemp = m_dtTimeSheet.Select(GetQueryStringByDate(dt));

            bDetailExist = (drTemp.Length > 0) ? true : false;
            return bDetailExist;
        }
        /// <summary>
        /// Uses a DataTable filter instead of the row scan in IsHighAuthLocal, so it needs
        /// AuthDates to be set.
        /// </summary>
        private Boolean IsAuthDate(DateTime dt)
        {
            Boolean bAuthDate = true;
            DataRow[] drTemp = AuthDates.Select(GetQueryStringByDate(dt));

            bAuthDate = (drTemp.Length > 0) ? true : false;
            return bAuthDate;
        }
        /// <summary>
        /// Returns a block offset, not a full image index, so a caller adds day - 1. Days before
        /// FirstWorkDay go white. A day with a timesheet row is green if either authorization flag
        /// is set, and yellow otherwise. A day with no row is green if AuthDates lists it, and red
        /// otherwise.
        /// </summary>
        private int CheckTS(DateTime dt)
        {
            int iRet;
            if (dt < FirstWorkDay)
            {
                iRet = OFFSET_WHITE;
                return iRet;
            }
            if (IsExist(dt) == true)
            {
                if ((IsHighAutorized(dt) == true) || IsAutorizied(dt))
                    iRet = OFFSET_GREEN;
                else
                    iRet = OFFSET_YELLOW;
            }
            else
            {
                if (IsHighAuthLocal(dt) == false)
                    iRet = OFFSET_RED;
                else
                    iRet = OFFSET_GREEN;

            }
            return iRet;
        }


        /// <summary>
        /// Builds a DataTable filter with #-delimited date literals. Invariant-culture MM/dd/yyyy
        /// keeps the month before the day, whatever the current culture. For the 5th of March the
        /// bounds are #03/05/yyyy 00:00# and #03/05/yyyy 23:59#, with yyyy replaced by the year.
        /// </summary>
        private String GetQueryStringByDate(DateTime dt)
        {
            String strQuery;
            strQuery = "TSDate >= #" + dt.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) + " 00:00# And TSDate <= #" + dt.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) + " 23:59#";
            return strQuery;
        }

        /// <summary>
        /// Linear scan that stops at the first row whose HolidayDate falls on dt's date, and copies
        /// that row's Description into strDescription. When no row matches, strDescription is left
        /// as the caller passed it.
        /// </summary>
        private Boolean IsHolidayDay(DateTime dt, ref String strDescription)
        {
            Boolean bRet = false;
            for(int x = 0; x < m_dtHolidayCalendar.Rows.Count; x++)
            {
                DateTime dtTemp = (DateTime)m_dtHolidayCalendar.Rows[x]["HolidayDate"];
                if(dt.Date == dtTemp.Date)
                {
                    bRet = true;
                    strDescription = Convert.ToString(m_dtHolidayCalendar.Rows[x]["Description"]);
                    break;
                }
            }
            return bRet;
        }
        /// <summary>
        /// The button index comes from the date stored for day - 1. That date's day equals day, so
        /// the image for day d is OFFSET_GREEN + d - 1.
        /// </summary>
        public void SetAuthImage(DateTime dt)
        {
            int day = dt.Day;
            DateTime dtTemp = Convert.ToDateTime(DateList.GetByIndex(day - 1));
            m_tbCalendar.Buttons[dtTemp.Day - 1].ImageIndex = OFFSET_GREEN + day - 1;
        }
        /// <summary>
        /// Mirror of SetAuthImage, but it uses the yellow block. Only dt.Day is used, so the year
        /// and month of dt must match the month currently shown.
        /// </summary>
        public void SetUnAuthImage(DateTime dt)
        {
            int day = dt.Day;
            DateTime dtTemp = Convert.ToDateTime(DateList.GetByIndex(day - 1));
            m_tbCalendar.Buttons[dtTemp.Day - 1].ImageIndex = OFFSET_YELLOW + day - 1;
        }
    }

    /// <summary>
    /// Extends the standard click arguments with the date of the pushed button. That date is the
    /// public date field.
    /// </summary>
    public class ToolBarEventArgs : ToolBarButtonClickEventArgs
    {
        public DateTime date;
        public ToolBarEventArgs(System.Windows.Forms.ToolBarButtonClickEventArgs e, DateTime date)
            : base(e.Button)
        {
            this.date = date;
        }

    }
    
    public class Resources
    {
        /// <summary>
        /// A lang string that is not a valid culture name throws from the CultureInfo constructor,
        /// which is outside the try block. Only a failure inside GetString is turned into the empty
        /// string.
        /// </summary>
        public static string LoadResourceString(string lang, string key)
        {
            String strRMALiteralsLocation = "COMTSTCalendar.Strings";
            String strRet;
            System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo(lang);
            System.Resources.ResourceManager rm = new System.Resources.ResourceManager(strRMALiteralsLocation, System.Reflection.Assembly.GetExecutingAssembly());
            try
            {
                strRet = rm.GetString(key, ci);
            }
            catch (Exception)
            {
                strRet = "";
            }
            return strRet;
        }
    }

    public delegate void TlbButtonHandler(object sender, ToolBarEventArgs e);
}
