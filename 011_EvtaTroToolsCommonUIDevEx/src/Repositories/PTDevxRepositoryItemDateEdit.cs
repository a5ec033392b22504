/*
 * Repository item for the custom date editor that registers it with DevExpress and exposes a
 * CustomToday event through which the application supplies the calendar's "today". GetCustomToday
 * resets a single reused argument object to the local DateTime.Today, raises the event so handlers
 * can replace that value, and returns the result. Without handlers the result is local midnight of
 * the current day.
 */
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using System;
using System.Drawing;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EditorsControls = EvtaTro.Tools.Common.UI.DevEx.Controls;
using EditorsControlPainter = EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Repositories
{
   public class PTDevxRepositoryItemDateEdit : RepositoryItemDateEdit
   {
      private EditValueChangedFiringMode mEditValueChangedFiringMode;
      internal const string EditorName = "PTDevxDateEdit";
      /// <summary>
      /// This one instance is reused for every GetCustomToday call, so a handler should not keep it
      /// after returning.
      /// </summary>
      private CustomTodayEventArgs mCustomToday = new CustomTodayEventArgs();

      public event EventHandler<CustomTodayEventArgs> CustomToday;

      public static void Register()
      {
         EditorRegistrationInfo.Default.Editors.Add(new EditorClassInfo(EditorName,
             typeof(EditorsControls.PTDevxDateEdit),
             typeof(PTDevxRepositoryItemDateEdit),
             typeof(DateEditViewInfo),
             new ButtonEditPainter(), true,
             (Image)null));
      }

      public PTDevxRepositoryItemDateEdit()
      {
      }

      public override EditValueChangedFiringMode EditValueChangedFiringMode
      {
         get
         {
            return this.mEditValueChangedFiringMode;
         }
         set
         {
            this.mEditValueChangedFiringMode = value;
         }
      }

      public override void Assign(RepositoryItem item)
      {
         BeginUpdate();
         try
         {
            base.Assign(item);
            var eRepositoryItemDateEdit = item as PTDevxRepositoryItemDateEdit;
            // Returning here still runs EndUpdate in the finally block, and a source of another
            // type gets only the base copy.
            if (eRepositoryItemDateEdit == null)
               return;
             mEditValueChangedFiringMode = eRepositoryItemDateEdit.EditValueChangedFiringMode;
         }
         finally
         {
            EndUpdate();
         }
      }

      protected virtual void OnCustomToday(CustomTodayEventArgs e)
      {
         var eHandler = CustomToday;

         if (eHandler != null)
            eHandler(this, e);
      }

      private CustomTodayEventArgs CurrentCustomToday
      {
         get
         {
            // The value is reset on each read so a value set by an earlier handler does not carry
            // over.
            mCustomToday.Today = DateTime.Today;
            OnCustomToday(mCustomToday);
            return mCustomToday;
         }
      }

      public DateTime GetCustomToday()
      {
         return CurrentCustomToday.Today;
      }
   }
}
