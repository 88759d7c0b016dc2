// Stand-in for the Windows scripting runtime's FileSystemObject, which CreateObject("Scripting.FileSystemObject")
// makes by this full name: the file work is done with System.IO, and a backslash in a path is a separator.
using System.IO;

namespace Scripting
{
    public class FileSystemObject
    {
        static string Local(string path) => path.Replace('\\', Path.DirectorySeparatorChar);

        public DirectoryInfo GetFolder(string path)
        {
            DirectoryInfo folder = new DirectoryInfo(Local(path));
            if (!folder.Exists) throw new DirectoryNotFoundException("Path not found: " + path);
            return folder;
        }

        public string GetAbsolutePathName(string path) => Path.GetFullPath(Local(path));
        public bool FolderExists(string path) => Directory.Exists(Local(path));
        public DirectoryInfo CreateFolder(string path) => Directory.CreateDirectory(Local(path));

        // Overwrites by default; a missing source raises an error.
        public void CopyFile(string source, string destination, bool overwrite = true) =>
            File.Copy(Local(source), Local(destination), overwrite);
    }
}
