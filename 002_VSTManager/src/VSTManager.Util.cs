/*
 * Gathers the DLL files in a list of plugin folders and pairs each found path with the folder it
 * came from, so ScanVSTs can work out each plugin's relative subfolder.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace VSTManager
{
    [StandardModule]
    internal sealed class UtilMod
    {
        public class FilePathClass
        {
            public string FilePath;
            public string SourceFolder;

            public FilePathClass(string FilePath, string SourcePath)
            {
                this.FilePath = FilePath;
                this.SourceFolder = SourcePath;
            }
        }

        /// <summary>
        /// Folders are handled in array order, and each folder's results follow those of earlier
        /// folders. A folder that does not exist is not searched. Every file a folder yields is
        /// paired with that folder's path as given.
        /// </summary>
        public static System.Collections.Generic.List<FilePathClass> GetFilesAt(string[] Folders)
        {
            System.Collections.Generic.List<FilePathClass> Files;
            System.Collections.Generic.List<string> fPaths;
            string[] sfilter = {"*.dll"};
            Files = new System.Collections.Generic.List<FilePathClass>();
            int FolderIndex;
            for (FolderIndex = 0; FolderIndex < Folders.Length; FolderIndex += 1)
            {
                var f = Folders[FolderIndex];
                var Collection = new GlobalDefinitions.Util.GetFilesClass();
                if (VSTManager.My.MyProject.Computer.FileSystem.DirectoryExists(f))
                {
                    Collection.GetFiles(f, sfilter);
                }
                fPaths = Collection.FilesResult;
                foreach (string fPath in fPaths)
                    Files.Add(new FilePathClass(fPath, f));
            }
            return Files;
        }
    }
}
