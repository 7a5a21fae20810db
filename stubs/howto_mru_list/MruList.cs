// Stands in for the howto_mru_list library (howto_mru_list.MruList), which no registry serves.
// A most-recently-used file list: kept in a text file per application under the user's application data,
// shown as numbered items under a menu item, and raising FileSelected when one is clicked.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace howto_mru_list
{
    public class MruList
    {
        public delegate void FileSelectedEventHandler(string FileName);

        /// <summary>Raised with the file's name when the user clicks an entry.</summary>
        public event FileSelectedEventHandler FileSelected;

        readonly string storeFile;
        readonly ToolStripMenuItem menu;
        readonly int maxEntries;
        readonly List<string> files = new List<string>();

        public MruList(string applicationName, ToolStripMenuItem menu, int numFiles)
        {
            this.menu = menu;
            maxEntries = numFiles;
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), applicationName);
            storeFile = Path.Combine(folder, "MruList.txt");
            try
            {
                if (File.Exists(storeFile))
                    files.AddRange(File.ReadAllLines(storeFile).Where(s => s.Trim().Length > 0).Take(maxEntries));
            }
            catch (IOException) { }
            catch (UnauthorizedAccessException) { }
            ShowFiles();
        }

        /// <summary>Puts the file at the top of the list, dropping an older entry for it and any beyond the maximum.</summary>
        public void AddFile(string fileName)
        {
            files.RemoveAll(f => string.Equals(f, fileName, StringComparison.OrdinalIgnoreCase));
            files.Insert(0, fileName);
            if (files.Count > maxEntries) files.RemoveRange(maxEntries, files.Count - maxEntries);
            try
            {
                Directory.CreateDirectory(Path.GetDirectoryName(storeFile));
                File.WriteAllLines(storeFile, files);
            }
            catch (IOException) { }
            catch (UnauthorizedAccessException) { }
            ShowFiles();
        }

        void ShowFiles()
        {
            if (menu == null) return;
            menu.DropDownItems.Clear();
            for (int i = 0; i < files.Count; i++)
            {
                string file = files[i];
                var item = new ToolStripMenuItem($"&{i + 1} {file}");
                item.Click += (s, e) => FileSelected?.Invoke(file);
                menu.DropDownItems.Add(item);
            }
            menu.Enabled = files.Count > 0;
        }
    }
}
