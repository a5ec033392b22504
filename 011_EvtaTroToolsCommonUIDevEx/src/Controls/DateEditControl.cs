/*
 * Wraps a PTDevxDateEdit and forwards its size, old-date policy and trader service to it. It hooks
 * the editor's events so that days failing the editor's validation are drawn gray and edits to
 * such days are cancelled. The calendar's "today" comes from the service's server time, or from
 * the UTC clock when no service is set. The DateTime property keeps only the date from callers and
 * the editor and always adds the current time of day from that same source.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
   public partial class DateEditControl : XtraUserControl
   {
      public DateEditControl()
      {
         InitializeComponent();
         // The hooks are attached after InitializeComponent because dtDate is created there.
         dtDate.DrawItem += dtDate_DrawItem;
         dtDate.EditValueChanging += dtDate_EditValueChanging;
         dtDate.Properties.CustomToday += PTDEvxDateEdit_Properties_CustomToday;
      }

      public virtual Size EditorSize
      {
         get
         {
            return dtDate.Size;
         }
         set
         {
            dtDate.Size = value;
         }
      }

      public bool AllowOldDatesToBeSelected
      {
         get
         {
            return dtDate.AllowOldDates;
         }
         set
         {
            dtDate.AllowOldDates = value;
         }
      }

      public IEvtaTroTraderService EvtaTroTraderService
      {
         private get
         {
            return dtDate.EvtaTroTraderService;
         }
         set
         {
            dtDate.EvtaTroTraderService = value;
         }
      }

      #region Event Handlers
      private void PTDEvxDateEdit_Properties_CustomToday(object sender, CustomTodayEventArgs e)
      {
         if (EvtaTroTraderService != null)
            e.Today = EvtaTroTraderService.GetServerTime();
         else
            e.Today = DateTime.UtcNow;
      }

      void dtDate_EditValueChanging(object sender, ChangingEventArgs e)
      {
         // Convert.ToDateTime turns a null new value into DateTime.MinValue, so clearing the
         // editor is cancelled whenever a service is set and old dates are disallowed.
         if (!AllowOldDatesToBeSelected && !ValidateDateTime(Convert.ToDateTime(e.NewValue, CultureInfo.InvariantCulture)))
            e.Cancel = true;
      }

      void dtDate_DrawItem(object sender, CustomDrawDayNumberCellEventArgs e)
      {
         if (!ValidateDateTime(e.Date))
            e.Style.ForeColor = Color.Gray;
      }

      #endregion Event Handlers

      public DateEdit DateEdit
      {
         get
         {
            return dtDate;
         }
      }

      public DateTime DateTime
      {
         get
         {
            // The editor's own time is dropped: a day held at 08:00 with server time 14:30 is
            // returned as that day at 14:30.
            return dtDate.DateTime.Date + CurrentTimeOfDay;
         }
         set
         {
            dtDate.DateTime = value.Date + CurrentTimeOfDay;
         }
      }

      private TimeSpan CurrentTimeOfDay
      {
         get
         {
            // Each read queries the service again, so two successive reads can differ.
            if (EvtaTroTraderService != null)
               return EvtaTroTraderService.GetServerTime().TimeOfDay;
            else
               return DateTime.UtcNow.TimeOfDay;
         }
      }

      protected bool ValidateDateTime(DateTime selectedDateTime)
      {
         return dtDate.ValidateDateTime(selectedDateTime);
      }
   }
}
