/*
 * Holds every settable value in one dictionary keyed by the calling property's name, so each
 * property is a thin Get/Set pair. Reading a name that was never set returns default(T), and every
 * Set raises PropertyChanged for that name. The log collection and the category list sit outside
 * the dictionary.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using TelmeRen.Resources.UI.Controls.Models;

namespace TelmeRen.Resources.UI.Controls.VM
{
    /// <summary>
    /// State shared by the window, the workers and the sync classes: the settings shown in the
    /// window, the log and the counters.
    /// </summary>
    public class ViewModelClass : INotifyPropertyChanged
    {
        /// <summary>
        /// The setter is public, so assigning a new Instance leaves any code that kept the old
        /// reference working on the old object.
        /// </summary>
        public static ViewModelClass Instance { get; set; } = new ViewModelClass();

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Keys are property names supplied by CallerMemberName, and Get casts the stored object to
        /// T. Each name must therefore always be used with the same T, or the cast throws
        /// InvalidCastException.
        /// </summary>
        private readonly Dictionary<string, object> _values = new Dictionary<string, object>();
        private List<Category> _categories;

        /// <summary>
        /// Example: SyncRange read before any set finds no key and returns 0, and SyncEventBack
        /// returns null.
        /// </summary>
        private T Get<T>([CallerMemberName] string name = null)
        {
            object value;
            return _values.TryGetValue(name, out value) ? (T)value : default(T);
        }

        /// <summary>
        /// The old value is not compared, so assigning the same value still raises PropertyChanged.
        /// </summary>
        private void Set<T>(T value, [CallerMemberName] string name = null)
        {
            _values[name] = value;
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        public ObservableCollection<Log> LogCollection { get; } = new ObservableCollection<Log>();

        /// <summary>The colours offered in the settings, built on first use.</summary>
        public List<Category> Categories
        {
            // The list is cached after the first read, but a null result is not kept, so each
            // later read calls GetCategories again.
            get { return _categories ?? (_categories = CSettings.CategoryHelper.GetCategories()); }
        }

        /// <summary>
        /// Category compares by CategoryName, so a selection equals any list entry that has the
        /// same name, even when it is a different instance.
        /// </summary>
        public Category SelectedCategory { get => Get<Category>(); set => Set(value); }
        public string SyncEmail { get => Get<string>(); set => Set(value); }
        public int SyncRange { get => Get<int>(); set => Set(value); }
        public bool? SyncEventBack { get => Get<bool?>(); set => Set(value); }
        public bool PopupEnabled { get => Get<bool>(); set => Set(value); }
        public bool? DeletedCloseEventEnabled { get => Get<bool?>(); set => Set(value); }
        public TimeSpan? StopFrom { get => Get<TimeSpan?>(); set => Set(value); }
        public TimeSpan? StopTo { get => Get<TimeSpan?>(); set => Set(value); }

        public string NextSynchronization { get => Get<string>(); set => Set(value); }
        public string SynchronizationRange { get => Get<string>(); set => Set(value); }
        public string SyncLast { get => Get<string>(); set => Set(value); }

        public int SyncExecuted { get => Get<int>(); set => Set(value); }
        public int SyncCompleted { get => Get<int>(); set => Set(value); }
        public int SyncSkipped { get => Get<int>(); set => Set(value); }
        public int SyncDeleted { get => Get<int>(); set => Set(value); }

        public int EventSync { get => Get<int>(); set => Set(value); }
        public int EventAdded { get => Get<int>(); set => Set(value); }
        public int EventUpdated { get => Get<int>(); set => Set(value); }
        public int EventDeleted { get => Get<int>(); set => Set(value); }
        public int EventConflict { get => Get<int>(); set => Set(value); }
        public int EventSkip { get => Get<int>(); set => Set(value); }
    }
}
