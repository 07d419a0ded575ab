using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace IXRARIX.Common
{
    /// <summary>
    /// File and folder helpers shared by the designer parts.
    /// </summary>
    public static class FileIO
    {
        /// <summary>
        /// Makes sure the folder exists; false when it cannot be made.
        /// </summary>
        public static bool CreateAndValidateDirectory(string path)
        {
            try
            {
                Directory.CreateDirectory(path);
                return Directory.Exists(path);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Copies a file over any older copy, making the target folder first.
        /// </summary>
        public static void CopyFile(string source, string target)
        {
            string folder = Path.GetDirectoryName(target);
            if (!string.IsNullOrEmpty(folder))
            {
                Directory.CreateDirectory(folder);
            }
            File.Copy(source, target, true);
        }

        public static void DeleteFile(string path)
        {
            if (File.Exists(path))
            {
                File.SetAttributes(path, FileAttributes.Normal);
                File.Delete(path);
            }
        }

        /// <summary>
        /// Deletes all files and folders under path; the folder itself too when deleteFolder is set.
        /// </summary>
        public static bool DeleteEntireDirectory(string path, bool deleteFolder, ref string errorMessage)
        {
            try
            {
                DirectoryInfo dir = new DirectoryInfo(path);
                if (!dir.Exists)
                {
                    return true;
                }
                foreach (FileInfo f in dir.GetFiles("*", SearchOption.AllDirectories))
                {
                    f.Attributes = FileAttributes.Normal;
                }
                if (deleteFolder)
                {
                    dir.Delete(true);
                }
                else
                {
                    foreach (FileInfo f in dir.GetFiles())
                    {
                        f.Delete();
                    }
                    foreach (DirectoryInfo d in dir.GetDirectories())
                    {
                        d.Delete(true);
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                errorMessage = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Clears read-only marks from the files under path so they can be replaced.
        /// </summary>
        public static void RemoveDirectorySecurity(string path)
        {
            if (Directory.Exists(path))
            {
                foreach (string f in Directory.GetFiles(path, "*", SearchOption.AllDirectories))
                {
                    File.SetAttributes(f, FileAttributes.Normal);
                }
            }
        }

        /// <summary>
        /// True when the file exists and cannot be opened for exclusive use.
        /// </summary>
        public static bool IsFileLocked(FileInfo file)
        {
            if (!file.Exists)
            {
                return false;
            }
            try
            {
                using (file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None))
                {
                }
                return false;
            }
            catch (IOException)
            {
                return true;
            }
        }

        /// <summary>
        /// Returns a name of the form "name (n).ext" not yet used in the file's folder.
        /// </summary>
        public static string FindAvailableDuplicateFileName(FileInfo file)
        {
            string stem = Path.GetFileNameWithoutExtension(file.Name);
            string name = file.Name;
            for (int i = 1; File.Exists(Path.Combine(file.DirectoryName, name)); i++)
            {
                name = stem + " (" + i + ")" + file.Extension;
            }
            return name;
        }

        public static void SerialObjectToFile(string path, object obj)
        {
            using (FileStream fs = File.Create(path))
            {
                new BinaryFormatter().Serialize(fs, obj);
            }
        }

        public static object DeserializeObjectFromFile(string path)
        {
            using (FileStream fs = File.OpenRead(path))
            {
                return new BinaryFormatter().Deserialize(fs);
            }
        }
    }
}
