/*
 * Describes one backup job (its source paths, base destination, copy options and the include and
 * exclude lists the engine filters with) and stores it as UTF-16 XML. Loading, cloning and
 * clearing all go through CopyTo, which overwrites each setting of the target and replaces its
 * lists' contents, so an existing instance can be refilled in place. The list properties expose
 * the live ArrayLists, which callers fill directly and XmlSerializer fills on load.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.IO;
using System.Text;

namespace Velnelia.Backup
{
	/// <summary>
	/// バックアップの振る舞いを決める情報のクラスです。
	/// </summary>
	public class BackupPattern : ICloneable
	{
		private string name = string.Empty;
		
		private string baseDestinationPath = string.Empty;
		
		private bool mirroring;
		
		private bool classFullCopying;
		
		/// <summary>
		/// Defaults to UpdatedFilesOnly, the enum's first member.
		/// </summary>
		private RewriteMode rewriteMode;
		
		private ArrayList excludeList = new ArrayList();
		
		private ArrayList excludeRegExpListForFile = new ArrayList();
		
		private ArrayList excludeRegExpListForDirectory = new ArrayList();
		
		private ArrayList includeRegExpListForFile = new ArrayList();
		
		private ArrayList sourcePathList = new ArrayList();
		
		public BackupPattern()
		{
		}

		public BackupPattern(string name)
		{
			this.name=name;
		}
		
		public string Name
		{
			get { return name; }
			set { name = value; }
		}
		
		public string BaseDestinationPath
		{
			get { return baseDestinationPath; }
			set { baseDestinationPath = value; }
		}
		
		public bool Mirroring
		{
			get { return mirroring; }
			set { mirroring = value; }
		}
		
		public bool ClassFullCopying
		{
			get { return classFullCopying; }
			set { classFullCopying = value; }
		}
		
		public RewriteMode RewriteMode
		{
			get { return rewriteMode; }
			set { rewriteMode = value; }
		}
		
		public ArrayList ExcludeList
		{
			get { return excludeList; }
		}
		
		public ArrayList ExcludeRegExpListForFile
		{
			get { return excludeRegExpListForFile; }
		}
		
		public ArrayList ExcludeRegExpListForDirectory
		{
			get { return excludeRegExpListForDirectory; }
		}
		
		public ArrayList IncludeRegExpListForFile
		{
			get { return includeRegExpListForFile; }
		}
		
		public ArrayList SourcePathList
		{
			get { return sourcePathList; }
		}				
		
		public override string ToString()
		{
			return Name;
		}
		
		public void SaveToFile(string path)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(BackupPattern));
			using (TextWriter writer = new StreamWriter(path, false, Encoding.Unicode))
			{
				serializer.Serialize(writer, this);
			}
		}
		
		/// <summary>
		/// XmlSerializer builds a separate instance whose values are then copied in, so this object
		/// keeps its identity for anyone holding a reference to it.
		/// </summary>
		public void LoadFromFile(string path)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(BackupPattern));
			using (TextReader reader = new StreamReader(path, Encoding.Unicode))
			{
				BackupPattern pattern = (BackupPattern) serializer.Deserialize(reader);
				
				pattern.CopyTo(this);
			}
		}
		
		public void CopyTo(BackupPattern destPattern)
		{			
			if (destPattern == null)
			{
				throw new ArgumentNullException("destPattern");
			}
			
			// Copying onto itself would clear each list before adding that same list's contents,
			// leaving every list empty.
			if (destPattern == this)
			{
				throw new ArgumentException("destPattern == this");				
			}
			
			destPattern.Name = this.Name;
			destPattern.BaseDestinationPath = this.BaseDestinationPath;
			destPattern.ClassFullCopying = this.ClassFullCopying;
			destPattern.Mirroring = this.Mirroring;
			destPattern.RewriteMode = this.RewriteMode;
			
			CopyArrayList(this.ExcludeList, destPattern.ExcludeList);
			CopyArrayList(this.ExcludeRegExpListForDirectory, destPattern.ExcludeRegExpListForDirectory);
			CopyArrayList(this.ExcludeRegExpListForFile, destPattern.ExcludeRegExpListForFile);
			CopyArrayList(this.IncludeRegExpListForFile, destPattern.IncludeRegExpListForFile);
			CopyArrayList(this.SourcePathList, destPattern.SourcePathList);			
		}
		
		public object Clone()
		{
			BackupPattern newPattern = new BackupPattern();
			
			this.CopyTo(newPattern);
			
			return newPattern;
		}
		
		/// <summary>
		/// Resets to a default-constructed pattern: empty name and destination, both flags off,
		/// UpdatedFilesOnly and empty lists.
		/// </summary>
		public void Clear()
		{
			BackupPattern newPattern = new BackupPattern();
			newPattern.CopyTo(this);
		}
		
		private void CopyArrayList(
			ArrayList source,
			ArrayList dest
			)
		{
			// Clearing first makes the target hold exactly the source items; the string items are
			// shared, not duplicated.
			dest.Clear();
			dest.AddRange(source);
		}

		public void RemoveInValidItems()
		{
			// 前後の空白を取り去って、長さ０ならば削除
			RemoveInValidArrayListItems(this.ExcludeList);
			RemoveInValidArrayListItems(this.ExcludeRegExpListForFile);
			RemoveInValidArrayListItems(this.ExcludeRegExpListForDirectory);
			RemoveInValidArrayListItems(this.includeRegExpListForFile);				
			RemoveInValidArrayListItems(this.SourcePathList);
		}
			
		private void RemoveInValidArrayListItems(
			ArrayList arrList
			)
		{
			// Walks backwards so RemoveAt doesn't shift unvisited items. Items are tested trimmed
			// but kept untrimmed: ' C:\Data ' stays with its spaces while '   ' is removed. Each
			// item must be a non-null string, or the cast or Trim throws.
			for(int i = arrList.Count - 1; 0 <= i; i--)
			{				
				string temp = (string)arrList[i];
				temp = temp.Trim();
				if (temp.Length == 0)
				{
					arrList.RemoveAt(i);
				}
			}
		}
		
		public static bool IsPatternFile(string fileName)
		{
			if (!File.Exists(fileName))
			{
				return false;
			}
			
			// The extension check is exact and case-sensitive, so a.TBRP is rejected; the file
			// must also exist.
			if (Path.GetExtension(fileName) != ".tbrp")
			{
				return false;
			}
			
			return true;
		}
	}
}
