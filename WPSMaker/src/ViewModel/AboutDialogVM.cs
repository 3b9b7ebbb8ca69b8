/*
 * Shows the application version to the about dialog. The version is read once at construction
 * through ProductVersionHelper and exposed as a read-only property without change notification.
 */
using WPSCommon.Util;
using WPSMaker.Domain;

namespace WPSMaker.ViewModel
{
    public class AboutDialogVM : ViewModelBase
    {
        private string _applicationVersion;

        public AboutDialogVM()
        {
            InitComponents();
        }

        #region Properties
        public string ApplicationVersion
        {
            get { return _applicationVersion; }
        }
        #endregion

        private void InitComponents()
        {
            _applicationVersion = ProductVersionHelper.GetMajorMinorBuildRevision();
        }
    }
}
