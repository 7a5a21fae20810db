// Stands in for the Windows API Code Pack's common file dialog (Microsoft.WindowsAPICodePack.Dialogs), which no
// registry serves. Picks a folder with WinForms' FolderBrowserDialog, or files with its OpenFileDialog.
using System.Collections.Generic;
using System.Windows.Forms;

namespace Microsoft.WindowsAPICodePack.Dialogs
{
    public enum CommonFileDialogResult { None = 0, Ok = 1, Cancel = 2 }

    public class CommonOpenFileDialog : System.IDisposable
    {
        public string InitialDirectory { get; set; }
        public bool IsFolderPicker { get; set; }
        public string Title { get; set; }
        public bool Multiselect { get; set; }

        /// <summary>The folder or files chosen by the last ShowDialog that returned Ok.</summary>
        public IList<string> FileNames { get; private set; } = new string[0];

        public CommonFileDialogResult ShowDialog()
        {
            if (IsFolderPicker)
            {
                using (var d = new FolderBrowserDialog { Description = Title ?? "", SelectedPath = InitialDirectory ?? "" })
                {
                    if (d.ShowDialog() != DialogResult.OK) return CommonFileDialogResult.Cancel;
                    FileNames = new[] { d.SelectedPath };
                }
            }
            else
            {
                using (var d = new OpenFileDialog { Title = Title ?? "", InitialDirectory = InitialDirectory ?? "", Multiselect = Multiselect })
                {
                    if (d.ShowDialog() != DialogResult.OK) return CommonFileDialogResult.Cancel;
                    FileNames = d.FileNames;
                }
            }
            return CommonFileDialogResult.Ok;
        }

        /// <summary>Each ShowDialog disposes its own WinForms dialog, so nothing is held between calls.</summary>
        public void Dispose() { }
    }
}
