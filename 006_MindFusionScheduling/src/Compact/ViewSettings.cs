/*
 * Keeps the owning Calendar and turns each settings change into two notifications. Derived setters
 * call OnInternalSettingsChanged with how much work the change needs and which cell kinds it
 * affects. Handlers of the public event learn only that something changed, while internal handlers
 * receive both values. Derived classes also supply the style, layout orientation and keyboard
 * navigation offset.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace MindFusion.Scheduling.Compact
{
    ///<summary>Provides common settings for calendar views.</summary>
    public abstract class ViewSettings
    {
        private Calendar _calendar;

        /// <summary>
        /// Backing delegate for SettingsChanged; it is null until a handler is attached.
        /// </summary>
        private EventHandler settingsChangedEvent;

        ///<summary>Occurs when the value of another property of this settings instance has changed.</summary>
        ///<remarks>An instance of the EventArgs class is passed to information about the event.</remarks>
        public event EventHandler SettingsChanged
        {
            // Synchronized locks on this instance, so adds and removes from several threads are
            // serialized.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { settingsChangedEvent += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { settingsChangedEvent -= value; }
        }

        ///<summary>Gets or sets the style applied to the cells.</summary>
        public abstract Style Style { get; set; }

        private void OnSettingsChanged() { if (settingsChangedEvent != null) { settingsChangedEvent(this, System.EventArgs.Empty); } }

        internal abstract Orientation Layout { get; }

        private SettingsEventHandler internalSettingsChangedEvent;
        /// <summary>
        /// Raises the public event before the internal one, so outside handlers run first. Both
        /// events use this instance as sender.
        /// </summary>
        internal virtual void OnInternalSettingsChanged(UpdateType updateType, CellTypes cellTypes)
        {
            OnSettingsChanged();
            if (internalSettingsChangedEvent != null)
                internalSettingsChangedEvent(this, new SettingsChangedArgs(updateType, cellTypes));
        }

        internal event SettingsEventHandler InternalSettingsChanged
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { internalSettingsChangedEvent += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { internalSettingsChangedEvent -= value; }
        }

        /// <summary>
        /// May be null; derived getters then fall back to built-in defaults instead of theme
        /// values.
        /// </summary>
        internal Calendar Calendar { get { return _calendar; } }
        internal ViewSettings(Calendar calendar)
        {
            _calendar = calendar;
        }

        internal abstract TimeSpan GetKeyOffset(DateTime current, Keys key, bool allowTurn, Rectangle contents, RightToLeft rtl);
    }
}
