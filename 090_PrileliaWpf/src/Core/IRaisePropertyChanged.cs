using System.ComponentModel;

namespace Prilelia.Wpf.Core
{
    /// <summary>
    /// Represents an object that raises the <see cref="E:System.ComponentModel.INotifyPropertyChanged.PropertyChanged" /> event.
    /// </summary>
    public interface IRaisePropertyChanged
    {
        /// <summary>
        /// Lets an outside object raise PropertyChanged with prepared event arguments.
        /// </summary>
        void RaisePropertyChanged(PropertyChangedEventArgs args);
    }
}
