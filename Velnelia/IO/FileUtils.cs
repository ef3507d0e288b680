using System;
using System.IO;
using Microsoft.Win32;

namespace Velnelia.IO
{
	/// <summary>
	/// File system helpers used by the backup engine and the windows.
	/// </summary>
	public static class FileUtils
	{
		public static bool FileOrDirectoryExists(string path)
		{
			return File.Exists(path) || Directory.Exists(path);
		}

		public static bool IsDirectory(string path)
		{
			return Directory.Exists(path);
		}

		/// <summary>
		/// True for a drive or file-system root, such as "D:\" or "/".
		/// </summary>
		public static bool IsDrive(string path)
		{
			string fullPath = Path.GetFullPath(path);
			return Path.GetPathRoot(fullPath) == fullPath;
		}

		/// <summary>
		/// Copies a file, overwriting the target.
		/// </summary>
		public static void CopyFile(string sourcePath, string destPath)
		{
			File.Copy(sourcePath, destPath, true);
		}

		/// <summary>
		/// Gives the target folder the attributes of the source folder.
		/// </summary>
		public static void CopyAttributes(string sourcePath, string destPath)
		{
			new DirectoryInfo(destPath).Attributes = new DirectoryInfo(sourcePath).Attributes;
		}

		/// <summary>
		/// Deletes a file, or a folder with all its content.
		/// </summary>
		public static void DeleteFileOrDirectory(string path)
		{
			if (Directory.Exists(path))
			{
				Directory.Delete(path, true);
			}
			else
			{
				File.Delete(path);
			}
		}

		/// <summary>
		/// Positive when the first path was written later than the second, zero when at the same
		/// time, negative otherwise.
		/// </summary>
		public static long CompareLastWriteTime(string path1, string path2)
		{
			return File.GetLastWriteTimeUtc(path1).Ticks - File.GetLastWriteTimeUtc(path2).Ticks;
		}

		/// <summary>
		/// Associates the extension with progId, whose shell verb (addKeyName, or open when it is
		/// empty) runs command on the file.
		/// </summary>
		public static void RegisterExtension(string extension, string command, string progId, string addKeyName)
		{
			string verb = addKeyName.Length == 0 ? "open" : addKeyName;
			using (RegistryKey key = Registry.ClassesRoot.CreateSubKey(extension))
			{
				key.SetValue("", progId);
			}
			using (RegistryKey key = Registry.ClassesRoot.CreateSubKey(progId + @"\shell\" + verb + @"\command"))
			{
				key.SetValue("", "\"" + command + "\" \"%1\"");
			}
		}

		/// <summary>
		/// Removes the association that RegisterExtension made.
		/// </summary>
		public static void UnRegisterExtension(string extension, string progId)
		{
			using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(extension))
			{
				if (key != null && progId.Equals(key.GetValue("")))
				{
					Registry.ClassesRoot.DeleteSubKeyTree(extension, false);
				}
			}
			Registry.ClassesRoot.DeleteSubKeyTree(progId, false);
		}
	}
}
