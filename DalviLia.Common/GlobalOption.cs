/*
 * Holds application-wide settings (a pattern folder, three confirmation switches and a clamped log
 * size) that are read from and written to an XML file with XmlSerializer. Outside code gets an
 * instance through CreateGlobalOption, which deserializes the file when it exists or builds
 * defaults otherwise. SaveToFile writes the current state back. Both directions use UTF-16, so a
 * file written by SaveToFile reads back with the matching encoding.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Text;

namespace DalviLia.Common
{
    public sealed class GlobalOption
    {
        /// <summary>
        /// Resolved once, when the type is first used, as GlobalOption.dat in the executable's
        /// folder.
        /// </summary>
        public static readonly string GlobalOptionFileName = System.Windows.Forms.Application.StartupPath + System.IO.Path.DirectorySeparatorChar + "GlobalOption.dat";
        public const int MAX_LOG_SIZE = 100;
        public const int MIN_LOG_SIZE = 10;
        public const int DEFAULT_LOG_SIZE = 30;

        /// <summary>
        /// Private, so outside code goes through CreateGlobalOption; building defaults here also
        /// tries to create the pattern folder on disk.
        /// </summary>
        private GlobalOption()
        {
            Initialize();
        }

        private string defaultPatternDirectory = string.Empty;
        public string DefaultPatternDirectory
        {
            get { return defaultPatternDirectory; }
            set { defaultPatternDirectory = value; }
        }

        private bool confirmBeforeBackup = true;
        public bool ConfirmBeforeBackup
        {
            get { return confirmBeforeBackup; }
            set { confirmBeforeBackup = value; }
        }

        private bool confirmBeforeDeleteSourceItems = true;
        public bool ConfirmBeforeDeleteSourceItems
        {
            get { return confirmBeforeDeleteSourceItems; }
            set { confirmBeforeDeleteSourceItems = value; }
        }

        private bool confirmBeforeDeletePatterns = true;
        public bool ConfirmBeforeDeletePatterns
        {
            get { return confirmBeforeDeletePatterns; }
            set { confirmBeforeDeletePatterns = value; }
        }

        private int logSize = DEFAULT_LOG_SIZE;
        public int LogSize
        {
            get { return logSize; }
            // Clamps instead of throwing, so every stored value lies within 10 to 100, including
            // values read from the XML file through this setter: 5 becomes 10, 150 becomes 100,
            // and 30 stays 30.
            set
            {
                if (value < MIN_LOG_SIZE)
                {
                    logSize = MIN_LOG_SIZE;
                }
                else if (MAX_LOG_SIZE < value)
                {
                    logSize = MAX_LOG_SIZE;
                }
                else
                {
                    logSize = value;
                }
            }
        }

        /// <summary>
        /// Create GlobalOption from Xml data.
        /// </summary>
        /// <param name="fileName">Xml data file.</param>
        public static GlobalOption CreateGlobalOption(string fileName)
        {
            // A missing file yields defaults, but an unreadable or malformed file is not caught
            // here, so its exception reaches the caller.
            if (File.Exists(fileName))
            {
                GlobalOption option;
                XmlSerializer serializer = new XmlSerializer(typeof(GlobalOption));
                using (TextReader reader = new StreamReader(fileName, Encoding.Unicode))
                {
                    option = (GlobalOption)serializer.Deserialize(reader);
                }
                return option;
            }
            else
            {
                return new GlobalOption();
            }
        }

        /// <summary>
        /// A failure to create the folder is only written to the console, so the object is still
        /// built and DefaultPatternDirectory may name a folder that does not exist.
        /// </summary>
        private void Initialize()
        {
            DefaultPatternDirectory = this.GetInitialDefaultPatternDirectory();
            try
            {
                if (!Directory.Exists(DefaultPatternDirectory))
                {
                    Directory.CreateDirectory(DefaultPatternDirectory);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
        }

        public string GetInitialDefaultPatternDirectory()
        {
            return Application.StartupPath + System.IO.Path.DirectorySeparatorChar + @"Patterns";
        }

        public void SaveToFile(string fileName)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(GlobalOption));
            // false overwrites any existing file instead of appending, so the file holds a single
            // XML document.
            using (TextWriter st = new StreamWriter(fileName, false, Encoding.Unicode))
            {
                serializer.Serialize(st, this);
            }
        }
    }
}
