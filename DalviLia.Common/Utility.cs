/*
 * Helpers that set the running process's priority class and collect pattern files by walking a
 * directory tree. GetPatternFileList starts an empty list and hands it to the recursive walker,
 * which passes each file to AddPatternFileToFileList for filtering.
 */
using System;
using System.IO;
using System.Diagnostics;
using Velnelia.Backup;
using Velnelia.Collections.Specialized;

namespace DalviLia.Common
{
    public static class Utility
    {
        public static void CurrentProcessPriorityChange(ProcessPriorityClass priority)
        {
            Process currentProcess = Process.GetCurrentProcess();
            currentProcess.PriorityClass = priority;
        }
        
        /// <summary>
        /// Recursively get PatternFiles.
        /// </summary>
        public static StringList GetPatternFileList(string dirPath)
        {
            StringList list = new StringList();
            AddPatternFilesToFileListFromDirectory(list, dirPath);
            return list;
        }

        /// <summary>
        /// Recursively Add PatternFiles
        /// </summary>
        public static void AddPatternFilesToFileListFromDirectory(StringList patternFileList, string dirPath)
        {
            // A missing folder adds nothing and raises no error.
            if (!Directory.Exists(dirPath))
            {
                return;
            }

            // A folder's files are added before its subfolders are walked, depth first. An error
            // in one folder is written to the console and skips the rest of that folder's own
            // walk. Entries already added stay in the list.
            try
            {
                DirectoryInfo dirInfo = new DirectoryInfo(dirPath);
                FileInfo[] fileInfos = dirInfo.GetFiles();
                foreach (FileInfo fileInfo in fileInfos)
                {                    
                    AddPatternFileToFileList(patternFileList, fileInfo.FullName);
                }
                
                DirectoryInfo[] di = dirInfo.GetDirectories();
                foreach (DirectoryInfo childDirInfo in di)
                {
                    AddPatternFilesToFileListFromDirectory(patternFileList, childDirInfo.FullName);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
        }

        public static void AddPatternFileToFileList(StringList patternFileList, string fileName)
        {
            // The Contains check runs first, so BackupPattern.IsPatternFile is not called for a
            // name already in the list.
            if (!patternFileList.Contains(fileName,true) && BackupPattern.IsPatternFile(fileName))
            {
                patternFileList.Add(fileName);
            }
        } 
    }
}
