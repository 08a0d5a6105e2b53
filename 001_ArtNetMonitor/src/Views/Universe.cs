/*
 * Stores one universe's latest 512-byte frame and its arrival time, and raises change events so
 * listeners can redraw. CheckForStaleData must be called repeatedly for a gap in frames to be
 * announced.
 */
using System;
using System.ComponentModel;

namespace ArtNetMonitor.Views
{
   public class Universe : IUniverse
   {
      private DateTime _timestamp = DateTime.MinValue;

      public bool IsActive
      {
         // True for one second after a frame arrives; MinValue keeps it false once the universe is
         // cleared or stale.
         get { return DateTime.Now.Subtract(_timestamp).TotalMilliseconds < 1000; }
      }

      public bool HasData { get { return Values != null && Values.Length == 512; } }

      public byte[] Values { get; private set; }

      public void CheckForStaleData()
      {
         // Resetting _timestamp below makes later calls return here, so IsActive is announced once
         // per gap.
         if (!HasData || (_timestamp == DateTime.MinValue) || IsActive)
            return;
         _timestamp = DateTime.MinValue;
         OnPropertyChanged("IsActive");
      }

      public void UpdateData(byte[] newValues)
      {
         // Read before the update, so a frame arriving after a one-second gap raises IsActive but
         // one 20 ms later does not.
         var wasInactive = !IsActive;
         var hadNoData = (Values == null);
         _timestamp = DateTime.Now;
         Values = newValues;
         if (wasInactive)
            OnPropertyChanged("IsActive");
         if (hadNoData)
            OnPropertyChanged("HasData");
         OnPropertyChanged("Values");
      }

      public void Clear()
      {
         var wasInactive = !IsActive;
         var hasData = Values != null;
         _timestamp = DateTime.MinValue;
         Values = null;
         if (wasInactive)
            OnPropertyChanged("IsActive");
         if (hasData)
            OnPropertyChanged("HasData");
         OnPropertyChanged("Values");
      }

      public event PropertyChangedEventHandler PropertyChanged;

      protected virtual void OnPropertyChanged(string propertyName)
      {
         var handler = PropertyChanged;
         if (handler != null)
            handler(this, new PropertyChangedEventArgs(propertyName));
      }
   }
}
