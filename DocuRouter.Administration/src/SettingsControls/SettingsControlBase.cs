/*
 * Base user control for settings pages that reports status to whatever host subscribes to its
 * events. Derived pages override LoadSettings and SaveSettings and call the base versions, which
 * raise an informational message before the page's own work. The host learns of messages through
 * InformationStatus, WarningStatus and ErrorStatus, and of lock requests through LockOnError.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
namespace DocuRouter.Administration.SettingsControls
{
    public class SettingsControlBase : UserControl
    {

        public virtual NavigationEntryInfo EntryInfo
        {
            get;
            set;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        /// <summary>
        /// Only raises a status message; derived pages add the actual loading.
        /// </summary>
        public virtual void LoadSettings()
        {
            OnInformationStatus("Loading settings...");
        }

        public virtual void SaveSettings()
        {
            OnInformationStatus("Saving settings...");
        }

        public event EventHandler<Telmevio.Common.EventArgs<string>> InformationStatus;
        protected virtual void OnInformationStatus(string message)
        {
            // Copying the delegate to a local means an unsubscribe between the null check and the
            // call cannot leave a null to invoke.
            var newevent = InformationStatus;
            if (newevent != null)
                newevent(this, new Telmevio.Common.EventArgs<string>(message));
        }

        public event EventHandler<Telmevio.Common.EventArgs<string>> WarningStatus;
        protected virtual void OnWarningStatus(string message)
        {
            var newevent = WarningStatus;
            if (newevent != null)
                newevent(this, new Telmevio.Common.EventArgs<string>(message));
        }

        public event EventHandler<Telmevio.Common.EventArgs<string>> ErrorStatus;
        protected virtual void OnErrorStatus(string message)
        {
            var newevent = ErrorStatus;
            if (newevent != null)
                newevent(this, new Telmevio.Common.EventArgs<string>(message));
        }

        public event EventHandler<Telmevio.Common.EventArgs<bool>> LockOnError;
        /// <summary>
        /// Unlike the other raisers this one is public, so code outside the control can ask the
        /// host to lock or unlock controls.
        /// </summary>
        public void OnLockOnError(bool lockControls)
        {
            var newevent = LockOnError;
            if (newevent != null)
                newevent(this, new Telmevio.Common.EventArgs<bool>(lockControls));
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;



    }
}
