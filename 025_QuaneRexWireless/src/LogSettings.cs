/*
 * Keeps the wireless logging settings, mainly whether logging is allowed, as one lazily loaded
 * instance backed by an XML file. Instance() loads it once through FromFile. FromFile builds a
 * default object, then reads the existing file, or writes the defaults through Save when no file
 * exists. If the file can't be opened or read, the defaults are used.
 */
using System;
using System.IO;
using System.Xml.Serialization;

namespace QuaneRexWireless
{
    public class LogSettings
    {
        /// <summary>
        /// Stays null until Instance() first runs; every later call returns this same object.
        /// </summary>
        private static LogSettings inst = null;
        public string ConfigFileName;
        public bool allowLogging;


        //The full path and name of the configfile
        private static string filePath;

        public LogSettings()
        {
            ConfigFileName = "WlanLogConfig.xml";
            allowLogging = false;
            // The static filePath is set only here, so FromFile must construct an object before
            // checking the file. Deserializing also runs this constructor, so the path always
            // comes from the default name.
            filePath = Path.Combine("\\Pronto\\User", ConfigFileName);
        }

        
        public static LogSettings Instance()
        {
            if (inst == null)
            {
                inst = FromFile();
            }
            return inst;
        }

        private bool Save()
        {
            Stream stream = null;
            try
            {
                stream = File.Open(filePath, FileMode.Create, FileAccess.ReadWrite);
                XmlSerializer xmlser = new XmlSerializer(typeof(LogSettings));
                XmlSerializerNamespaces noNamespace = new XmlSerializerNamespaces();
                // Mapping the empty prefix to the empty namespace stops the serializer from
                // writing xsi and xsd declarations.
                noNamespace.Add("", "");
                xmlser.Serialize(stream, this, noNamespace);
            }
            catch (Exception)
            {
                if (stream != null)
                {
                    stream.Close();
                }
                return false;
            }
            stream.Close();
            return true;
        }

        private static LogSettings FromFile()
        {
            LogSettings ls = new LogSettings();
            Stream stream;
            if (File.Exists(filePath))
            {
                try
                {
                    stream = File.Open(filePath, FileMode.Open, FileAccess.ReadWrite);
                }
                catch
                {
                    return ls;
                }
            }
            else
            {
                // Writes the defaults, with logging off, so the file exists next time. A failed
                // write is ignored.
                ls.Save();
                return ls;
            }


            XmlSerializer xmlser;
            try
            {
              xmlser = new XmlSerializer(typeof(LogSettings));
              ls = xmlser.Deserialize(stream) as LogSettings;
            }
            catch
            {
                stream.Close();
                return ls;
            }

            stream.Close();
            return ls;
        }

    }
}
