<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TsCalendar1 = New COMTSTCalendar.TSCalendar
        Me.TsCalendar2 = New COMTSTCalendar.TSCalendar
        Me.SuspendLayout()
        '
        'TsCalendar1
        '
        Me.TsCalendar1.AuthDates = Nothing
        Me.TsCalendar1.Employee = Nothing
        Me.TsCalendar1.FirstWorkDay = New Date(CType(0, Long))
        Me.TsCalendar1.HolidayCalendar = Nothing
        Me.TsCalendar1.Language = Nothing
        Me.TsCalendar1.Location = New System.Drawing.Point(12, 12)
        Me.TsCalendar1.Name = "TsCalendar1"
        Me.TsCalendar1.RecentFirstWorkday = New Date(CType(0, Long))
        Me.TsCalendar1.Size = New System.Drawing.Size(213, 247)
        Me.TsCalendar1.TabIndex = 0
        Me.TsCalendar1.TimeSheet = Nothing
        '
        'TsCalendar2
        '
        Me.TsCalendar2.AuthDates = Nothing
        Me.TsCalendar2.Employee = Nothing
        Me.TsCalendar2.FirstWorkDay = New Date(CType(0, Long))
        Me.TsCalendar2.HolidayCalendar = Nothing
        Me.TsCalendar2.Language = Nothing
        Me.TsCalendar2.Location = New System.Drawing.Point(12, 265)
        Me.TsCalendar2.Name = "TsCalendar2"
        Me.TsCalendar2.RecentFirstWorkday = New Date(CType(0, Long))
        Me.TsCalendar2.Size = New System.Drawing.Size(805, 48)
        Me.TsCalendar2.TabIndex = 1
        Me.TsCalendar2.TimeSheet = Nothing
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(829, 314)
        Me.Controls.Add(Me.TsCalendar2)
        Me.Controls.Add(Me.TsCalendar1)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TsCalendar1 As COMTSTCalendar.TSCalendar
    Friend WithEvents TsCalendar2 As COMTSTCalendar.TSCalendar

End Class
