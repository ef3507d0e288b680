using System;
using System.Diagnostics;
using System.IO;
using Velnelia.Backup;

namespace Backup.Tests
{
	/// <summary>
	/// A temporary folder, deleted at the end of the test, with helpers to make files and patterns.
	/// </summary>
	public class TestFolder : IDisposable
	{
		public readonly string Root = Path.Combine(Path.GetTempPath(), "bt" + Guid.NewGuid().ToString("N"));

		public TestFolder()
		{
			Directory.CreateDirectory(Root);
		}

		public string PathOf(string relative)
		{
			return Path.Combine(Root, relative);
		}

		public string Write(string relative, string text, DateTime? lastWrite = null)
		{
			string path = PathOf(relative);
			Directory.CreateDirectory(Path.GetDirectoryName(path));
			File.WriteAllText(path, text);
			if (lastWrite.HasValue)
			{
				File.SetLastWriteTimeUtc(path, lastWrite.Value);
			}
			return path;
		}

		public string Dir(string relative)
		{
			return Directory.CreateDirectory(PathOf(relative)).FullName;
		}

		public static BackupPattern Pattern(string name, string dest, params string[] sources)
		{
			BackupPattern pattern = new BackupPattern(name);
			pattern.BaseDestinationPath = dest;
			pattern.SourcePathList.AddRange(sources);
			return pattern;
		}

		/// <summary>
		/// Copies the built programs of the given folder here, so each run has its own settings and
		/// pattern folder.
		/// </summary>
		public string CopyProgram(string fromDir)
		{
			string bin = Dir("bin");
			foreach (string file in Directory.GetFiles(fromDir))
			{
				string ext = Path.GetExtension(file);
				if (ext == ".exe" || ext == ".dll" || ext == ".txt" || ext == ".so")
				{
					File.Copy(file, Path.Combine(bin, Path.GetFileName(file)));
				}
			}
			return bin;
		}

		/// <summary>
		/// Runs a program of the copy under mono and returns what it printed.
		/// </summary>
		public static string Run(string exe, params string[] args)
		{
			ProcessStartInfo info = new ProcessStartInfo("mono");
			info.Arguments = "\"" + exe + "\"";
			foreach (string arg in args)
			{
				info.Arguments += " \"" + arg.Replace("\"", "\\\"") + "\"";
			}
			info.UseShellExecute = false;
			info.RedirectStandardOutput = true;
			info.StandardOutputEncoding = System.Text.Encoding.UTF8;
			info.WorkingDirectory = Path.GetDirectoryName(exe);
			using (Process process = Process.Start(info))
			{
				string output = process.StandardOutput.ReadToEnd();
				process.WaitForExit();
				return output;
			}
		}

		public void Dispose()
		{
			try { Directory.Delete(Root, true); } catch (IOException) { }
		}
	}
}
