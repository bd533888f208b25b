using System;
using System.IO;

using TalbeNia.Shared;
using TalbeNia.Service;

namespace TalbeNia.Controller
{
    /// <summary>
    /// The trend charts (the Trend tab). Each project's trends are kept in a trend layout in the
    /// Setting folder, named by the project's key: saved when the project closes or the program
    /// ends, and loaded when the project opens.
    /// </summary>
    public partial class MainController
    {
        private TrendController _trendController;

        /// <summary>
        /// The project whose trends are shown, or null.
        /// </summary>
        private Project _trendProject;

        private void InitializeTrend()
        {
            _trendController = new TrendController(_mainFrame);
            ServiceManager.ServiceStateChanged += (sender, e) => RunOnUiThread(() => ChangeTrendProject(e.State));
            _mainFrame.FormClosing += (sender, e) => SaveTrendLayout();
        }

        /// <summary>
        /// ProjectChanging closes the shown project; Ready with another project opens that one.
        /// Ready also follows a closed link, with the same project.
        /// </summary>
        private void ChangeTrendProject(ServiceState state)
        {
            if (state == ServiceState.ProjectChanging)
            {
                SaveTrendLayout();
            }
            else if (state == ServiceState.Ready && ServiceManager.CurrentProject != _trendProject)
            {
                _trendProject = ServiceManager.CurrentProject;
                // A project without a layout yet gets none: Deserialize then shows no trend.
                _trendController.Deserialize(TrendLayoutPath(_trendProject));
            }
        }

        private void SaveTrendLayout()
        {
            if (_trendProject == null) return;
            Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Personal) + FilePathName.settingDirectory);
            _trendController.Serialize(TrendLayoutPath(_trendProject));
        }

        private static string TrendLayoutPath(Project project)
        {
            return Environment.GetFolderPath(Environment.SpecialFolder.Personal) + FilePathName.settingDirectory + "\\" +
                project.Key + "." + DataFileType.TrendLayout.GetFileExtension();
        }
    }
}
