/*
 * Runs a console backup driven by command-line switches. Main hands the arguments to Work, which
 * first gathers pattern files from anonymous arguments and the optional all switch, then picks
 * exactly one mode in the order help, add, backup. Backup mode builds a BackupUnit either from a
 * compose dialog (d) or from the switches. It rejects the unit if it has no patterns or names a
 * missing pre or post program, then runs the pre-command, each pattern, the post-command and an
 * optional shutdown, in that order. The static option supplies the default pattern directory and
 * the log size, and any exception escaping Work ends the run with a printed message.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;

using Mozzarella.Utility;
using Velsavex.Util;
using Velnelia.Collections.Specialized;
using System.Diagnostics;
using DalviLia.Common;
using Velnelia.IO;
using Velnelia.Backup;

namespace FenveTix
{
	class DalviLiaCommandLine
	{
		/// <summary>
		/// Loaded once when the class is initialized and shared by pattern listing, the compose
		/// dialog and DoBackup.
		/// </summary>
		static private GlobalOption option = GlobalOption.CreateGlobalOption(GlobalOption.GlobalOptionFileName);
		/// <summary>
		/// Log file beside the executable, passed with the option's log size to every pattern's
		/// backup.
		/// </summary>
		static readonly string logFileName
			= System.Windows.Forms.Application.StartupPath + Path.DirectorySeparatorChar + "FenveTix.Log";

		/// <summary>
		/// The Windows Forms dialogs opened by the d and sd switches need a single-threaded
		/// apartment.
		/// </summary>
		[STAThread]
		static void Main( string[] args )
		{
			// Exceptions from building or validating the unit, or from a cancelled dialog, end up
			// here and abort the run; per-pattern failures are caught earlier and do not reach
			// this point.
			try
			{
				Work( args );
			}
			catch( Exception err )
			{
				Console.WriteLine( err.Message );
				Console.WriteLine( "バックアップを中止しました" );
			}
		}

		private static void Work( string[] args )
		{
			Arguments commandLine = new Arguments( args );
			// Gathered before the mode check, so messages about missing paths appear even in help
			// mode.
			StringList patternFileList = CreatePatternFileList( commandLine );
			if( IsHelpMode( commandLine ) )
			{
				ShowHelp();
			}
			else if( IsAddToPatternMode( commandLine ) )
			{
				AddToPattern( commandLine, patternFileList );
			}
			else
			{
				Backup( commandLine, patternFileList );
			}
		}

		private static StringList CreatePatternFileList( Arguments commandLine )
		{
			StringList patternFileList = new StringList();
			// Each anonymous argument may be a pattern file or a directory of them; a nonexistent
			// entry is reported and skipped, not treated as fatal.
			foreach( string item in commandLine.AnonParams )
			{
				if( FileUtils.FileOrDirectoryExists( item ) )
				{
					if( FileUtils.IsDirectory( item ) )
					{
						Utility.AddPatternFilesToFileListFromDirectory( patternFileList, item );
					}
					else
					{
						Utility.AddPatternFileToFileList( patternFileList, item );
					}
				}
				else
				{
					Console.WriteLine( item + "が見つかりません" );
				}
			}

			// The all switch appends the default pattern directory's files after the ones named
			// explicitly.
			if( commandLine[ "all" ] != null )
			{
				Utility.AddPatternFilesToFileListFromDirectory( patternFileList, option.DefaultPatternDirectory );
			}
			return patternFileList;
		}
		  
		#region add
		private static bool IsAddToPatternMode( Arguments commandLine )
		{
			if( commandLine[ "add" ] != null )
			{
				return true;
			}
			return false;
		}

		private static void AddToPattern( Arguments commandLine, StringList patternFileList )
		{
			// Writes the add switch's value into every listed pattern file and saves each one that
			// changed; a load or save failure propagates and stops the remaining files.
			string path = commandLine[ "add" ];
			BackupPattern pattern;
			foreach( string item in patternFileList )
			{
				pattern = new BackupPattern();
				pattern.LoadFromFile( item );
				// Exact, case-sensitive string comparison, so a path that differs only in case or
				// a trailing separator is added again.
				if( ContainsItemInPatternSourcePathList( pattern, path ) == false )
				{
					pattern.SourcePathList.Add( path );
					pattern.SaveToFile( item );
					Console.WriteLine( pattern.Name + "に" + path + "を追加しました" );
				}
			}
		}

		private static bool ContainsItemInPatternSourcePathList( BackupPattern pattern, string path )
		{
			foreach( string item in pattern.SourcePathList )
			{
				if( item == path )
				{
					return true;
				}
			}
			return false;
		}
		#endregion

		#region help
		private static bool IsHelpMode( Arguments commandLine )
		{
			if( commandLine[ "help" ] != null )
			{
				return true;
			}
			return false;
		}

		private static void ShowHelp()
		{
			string fileName = System.Windows.Forms.Application.StartupPath + Path.DirectorySeparatorChar + "FenveTixHelp.txt";
			if( File.Exists( fileName ) )
			{
				StringList list = new StringList();
				// Encoding.Default is the system's ANSI code page, so the help file must be saved
				// in that encoding.
				list.LoadFromFile( fileName, System.Text.Encoding.Default );
				foreach( string item in list )
				{
					Console.WriteLine( item );
				}
			}
			else
			{
				Console.WriteLine( fileName + "が見つかりません" );
			}
		}
		#endregion

		#region backup

		private static bool IsValidBackupUnit( BackupUnit backupUnit )
		{
			// A unit is usable only with at least one loaded pattern; an unset pre or post command
			// counts as valid, while a set one needs an existing program file.
			if( backupUnit.BackupPatterns.Count == 0 )
			{
				return false;
			}

			if( IsValidProcessStartInfo( backupUnit.PreExecuteProcessStartInfo ) == false )
			{
				return false;
			}

			if( IsValidProcessStartInfo( backupUnit.PostExecuteProcessStartInfo ) == false )
			{
				return false;
			}
			return true;
		}

		private static bool IsValidProcessStartInfo( ProcessStartInfo processStartInfo )
		{
			if( processStartInfo == null )
			{
				return true;
			}

			// File.Exists checks the path as given and does not search PATH, so a bare program
			// name fails validation.
			if( File.Exists( processStartInfo.FileName ) )
			{
				return true;
			}

			return false;
		}

		private static void Backup( Arguments commandLine, StringList patternFileList )
		{
			BackupUnit backupUnit = CreateBackupUnit( commandLine, patternFileList );
			if( IsValidBackupUnit( backupUnit ) )
			{
				DoBackup( backupUnit );
			}
			else
			{
				throw new ApplicationException( "バックアップ構成が無効です" );
			}
		}

		private static BackupUnit CreateBackupUnit( Arguments commandLine, StringList patternFileList )
		{
			BackupUnit backupUnit = new BackupUnit();
			// With d the dialog builds the unit, and every other switch, including the listed
			// pattern files, is ignored.
			if( commandLine[ "d" ] != null )
			{
				ShowBackupUnitComposeDialog( backupUnit, option );
			}
			else
			{
				// Patterns load first because the destination override is applied to the patterns
				// that are already loaded.
				LoadPatterns( backupUnit.BackupPatterns, patternFileList );

				ResolveBaseDestinationPath( commandLine, backupUnit );
				ResolvePrePostExecuteProcessStartInfo( commandLine, backupUnit );
				ResolveNeedShutDown( commandLine, backupUnit );
				ResolveProcessPriority( commandLine, backupUnit );
			}

			return backupUnit;
		}

		#region パターン読み込み
		private static void LoadPatterns( List<BackupPattern> target, StringList patternFileList )
		{
			BackupPattern receiver;
			foreach( string item in patternFileList )
			{
				try
				{
					// A fresh object is made for each file; an unreadable file is reported and
					// skipped, so the unit may end up empty and fail validation.
					receiver = new BackupPattern();
					receiver.LoadFromFile( item );
					target.Add( receiver );
				}
				catch( Exception err )
				{
					Console.WriteLine( err.Message );
				}
			}
		}
		#endregion

		#region バックアップ先
		private static void ResolveBaseDestinationPath( Arguments commandLine, BackupUnit backupUnit )
		{
			// Without s or sd, each pattern keeps the destination stored in its own file.
			if( commandLine[ "sd" ] == null && commandLine[ "s" ] == null )
			{
				return;
			}

			string path = string.Empty;
			// s takes precedence when both s and sd are given, and the dialog is then never shown.
			if( commandLine[ "s" ] != null )
			{
				path = commandLine[ "s" ];
			}
			else if( commandLine[ "sd" ] != null )
			{
				path = ShowBaseDestinationPathDialog();
			}

			// A missing directory aborts the whole backup rather than skipping patterns.
			if( Directory.Exists( path ) )
			{
				foreach( BackupPattern item in backupUnit.BackupPatterns )
				{
					item.BaseDestinationPath = path;
				}
			}
			else
			{
				throw new ApplicationException( "Directory Not Found: " + path );
			}
		}

		private static string ShowBaseDestinationPathDialog()
		{
			string path = string.Empty;

			using( System.Windows.Forms.FolderBrowserDialog dialog = new System.Windows.Forms.FolderBrowserDialog() )
			{
				dialog.Description = "バックアップ先";
				System.Windows.Forms.DialogResult result = dialog.ShowDialog();
				// Any result other than OK counts as cancellation and aborts through the
				// exception.
				if( result == System.Windows.Forms.DialogResult.OK )
				{
					path = dialog.SelectedPath;
				}
				else
				{
					throw new ApplicationException( "ユーザーキャンセル" );
				}
			}
			return path;
		}
		#endregion

		private static void ShowBackupUnitComposeDialog( BackupUnit backupUnit, GlobalOption option )
		{
			using( BackupUnitComposeDialog dialog = new BackupUnitComposeDialog( backupUnit, option ) )
			{
				System.Windows.Forms.DialogResult result = dialog.ShowDialog();
				// Only Cancel aborts; other results continue to validation with the unit as the
				// dialog left it.
				if( result == System.Windows.Forms.DialogResult.Cancel )
				{
					throw new ApplicationException( "ユーザーキャンセル" );
				}
			}
		}

		private static void DoBackup( BackupUnit backupUnit )
		{
			// Priority is changed first, so every pattern's backup runs at the chosen class.
			Utility.CurrentProcessPriorityChange( backupUnit.ProcessPriorityClass );
			ExecuteProcessStartInfo( backupUnit.PreExecuteProcessStartInfo );

			BackUpper backUpper = new DalviLia.CommandLineBackUpper();
			foreach( BackupPattern item in backupUnit.BackupPatterns )
			{
				try
				{
					// A failing pattern is reported and the loop moves on; the post-command and
					// shutdown still run.
					backUpper.Backup( item, logFileName, option.LogSize );
				}
				catch( Exception err )
				{
					Console.WriteLine( err.Message );
				}
			}

			ExecuteProcessStartInfo( backupUnit.PostExecuteProcessStartInfo );

			if( backupUnit.NeedShutDown )
			{
				ShutDown();
			}
		}

		private static void ExecuteProcessStartInfo( ProcessStartInfo info )
		{
			if( info != null )
			{
				Console.WriteLine( MakeProcessExecuteMessage( info ) );
				try
				{
					// Waits by polling every 200 ms, so the next step starts only after the
					// command exits; a start failure is printed and the run continues.
					using( Process process = Process.Start( info ) )
					{
						while( process.HasExited == false )
						{
							System.Threading.Thread.Sleep( 200 );
						}
					}
				}
				catch( Exception err )
				{
					Console.WriteLine( err.Message );
				}
			}
		}

		private static string MakeProcessExecuteMessage( ProcessStartInfo info )
		{
			StringBuilder builder = new StringBuilder();
			builder.Append( "コマンド実行: " );
			builder.Append( "\"" );
			builder.Append( info.FileName );
			builder.Append( "\" " );
			builder.Append( info.Arguments );
			return builder.ToString();
		}

		#region 実行コマンド
		private static void ResolvePrePostExecuteProcessStartInfo( Arguments commandLine, BackupUnit backupUnit )
		{
			if( commandLine[ "preExe" ] != null )
			{
				try {
					// A parsing error leaves the start info unchanged and only prints a message,
					// so the backup proceeds without that command.
					backupUnit.PreExecuteProcessStartInfo = Velnelia.Diagnostics.Utility.CreateProcessStartInfo( commandLine[ "preExe" ] );
				}
				catch( Exception err ) {
					Console.WriteLine( err.Message );
				}
			}
			
			if( commandLine[ "postExe" ] != null )
			{
				try {
					backupUnit.PostExecuteProcessStartInfo = Velnelia.Diagnostics.Utility.CreateProcessStartInfo( commandLine[ "postExe" ] );
				}
				catch( Exception err ) {
					Console.WriteLine( err.Message );
				}
			}
		}
		#endregion
		
		#region シャットダウン
		private static void ResolveNeedShutDown( Arguments commandLine, BackupUnit backupUnit )
		{
			// w only requests shutdown; DoBackup performs it after the post-command.
			if( commandLine[ "w" ] != null )
			{
				backupUnit.NeedShutDown = true;
			}
		}

		private static void ShutDown()
		{
			int action = ( int )ShutdownAction.ShutDown;
			// A false return is only reported, and the program then ends normally.
			if( ShutdownLibWrap.DoExitWindows( action ) == false )
			{
				Console.WriteLine( "シャットダウンに失敗しました" );
			}
		}
		#endregion

		#region プロセス優先度
		private static void ResolveProcessPriority( Arguments commandLine, BackupUnit backupUnit )
		{
			if( commandLine[ "p" ] != null )
			{
				// Fallback when the value does not parse: for example, p=abc makes Convert throw
				// FormatException, and the unit then gets Normal priority.
				int priority = (int) ProcessPriority.Standard;
				try
				{
					priority = Convert.ToInt32( commandLine[ "p" ] );
				}
				catch( Exception err )
				{
					Console.WriteLine( err.Message );
				}
				SetProcessPriority( backupUnit, priority );
			}
		}
		   
		public static void SetProcessPriority( BackupUnit backupUnit, int priority )
		{
			// An integer that matches no listed ProcessPriority member falls through and leaves
			// the unit's priority class as it was.
			switch( priority )
			{
				case (int)ProcessPriority.Low:
					backupUnit.ProcessPriorityClass = ProcessPriorityClass.BelowNormal;
					break;

				case (int)ProcessPriority.Standard:
					backupUnit.ProcessPriorityClass = ProcessPriorityClass.Normal;
					break;

				case (int)ProcessPriority.BelowHigh:
					backupUnit.ProcessPriorityClass = ProcessPriorityClass.AboveNormal;
					break;

				case (int)ProcessPriority.High:
					backupUnit.ProcessPriorityClass = ProcessPriorityClass.High;
					break;
			}
		}
		#endregion
		#endregion
	}
}
