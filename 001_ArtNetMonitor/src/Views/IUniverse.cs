/*
 * Contract for one universe's channel values and activity state, with change notification.
 */
using System.ComponentModel;

namespace ArtNetMonitor.Views
{
   public interface IUniverse : INotifyPropertyChanged
   {
      byte[] Values { get; }
      bool IsActive { get; }
      bool HasData { get; }
   }
}
