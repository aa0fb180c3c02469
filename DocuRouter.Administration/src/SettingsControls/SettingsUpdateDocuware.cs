/*
 * Shows and edits the metadata update data of the current mail robot configuration by hosting a
 * DocuwareSearch control in the content panel. On Load that control receives the proxy, the stored
 * metadata and the configured search dialog, runs outside search mode with file cabinet selection
 * hidden, and marks this page dirty on any value change. SaveSettings writes the control's
 * metadata collection back into CurrentConfiguration and saves it. CurrentConfiguration must be
 * set before LoadSettings and before the control loads.
 */
using Telmevio.DocuRouter.Common;
using System.ComponentModel;
using System.Windows.Forms;

namespace DocuRouter.Administration.SettingsControls
{
    public partial class SettingsUpdateDocuware : SettingsControlBase, ISettingsControl
    {

        DocuRouter.Administration.UserControls.DocuwareSearch dws = new UserControls.DocuwareSearch();
        private bool _isBound = false;


        public SettingsUpdateDocuware()
        {
            InitializeComponent();
        }

        public string DisplayName { get { return this.Name; } }
        public bool IsDirty { get; private set; }
        public MailRobotConfiguration CurrentConfiguration { get; set; }

        public Telmevio.Docuware.PlatformServices.PlatformServicesProxy DocuwareProxy { get; set; }

        public override void LoadSettings()
        {
            base.LoadSettings();
            // _isBound keeps the PropertyChanged handler from being attached again when
            // LoadSettings runs more than once.
            if (!_isBound) {
                CurrentConfiguration.PropertyChanged += CurrentConfigurationOnPropertyChanged;
                _isBound = true;
            }

            IsDirty = false;
        }

        private void CurrentConfigurationOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            ValidateInput();
        }

        public override void SaveSettings()
        {
            base.SaveSettings();

            // Metadata is copied out of the hosted control before saving, so edits made there
            // reach the stored configuration.
            CurrentConfiguration.SetMetadataUpdateData(dws.MetadataCollection);
            CurrentConfiguration.SaveConfiguration();
            IsDirty = false;
        }

        private void ValidateInput()
        {
        }


        #region Docuware

        private void SettingsUpdateDocuware_Load(object sender, System.EventArgs e)
        {
            dws.DocuwareProxy = this.DocuwareProxy;
            dws.MetadataCollection = CurrentConfiguration.GetMetadataUpdateData();
            dws.IsSearchMode = false;
            dws.ValueChanged += (object o, System.EventArgs args) => this.IsDirty = true;


            panelContent.Controls.Add(dws);
            dws.Dock = DockStyle.Fill;
            dws.Visible = true;
            dws.HideFileCabinetSelection = true;
            dws.SelectedDialogGuid = CurrentConfiguration.DocuwareSearchDialog;



        }
        #endregion
    }
}
