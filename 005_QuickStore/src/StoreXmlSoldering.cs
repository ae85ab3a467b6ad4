/*
 * Loads one Soldering from an XML file on first use and caches it. When the file is missing, it
 * creates a default SolderingTs and saves it at once. The default file is 2.xml in the directory
 * of the executing assembly, not the working directory. Save writes the cached instance back to
 * whatever FileName holds at that moment.
 */
using System;
using System.IO;
using System.Reflection;
using System.Xml.Serialization;
using ZalriVo;
using ZalriVo.Soldering;

namespace QuickStore
{
    /// <summary>
    /// Provide read and save soldering status in xml.
    /// </summary>
    public class StoreXmlSoldering
    {
        private Soldering _soldering;
        private string _fileName;

        /// <summary>
        /// Construct store instance
        /// </summary>
        public StoreXmlSoldering()
        {
            _soldering = null;
            String directory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            FileName = Path.Combine(directory, "2.xml");
        }

        /// <summary>
        /// Create Soldering entity by read xml content.
        /// </summary>
        /// <returns>Soldering instance</returns>
        public Soldering Create()
        {
            // Only the first call touches the disk; later calls return the cached instance even if
            // the file or FileName has changed since.
            if (_soldering==null)
            {
                if (File.Exists(FileName) == true)
                {
                    using (FileStream fStream = File.OpenRead(FileName))
                    {
                        XmlSerializer xmlFormatter = new XmlSerializer(typeof(Soldering));
                        _soldering = xmlFormatter.Deserialize(fStream) as Soldering;
                    }
                }
                else
                {
                    _soldering = new SolderingTs();
                    // Saving right away means the next start finds the file and deserializes it
                    // instead of building another default.
                    Save();
                }
            }


            return _soldering;
        }

        /// <summary>
        /// Save soldering entity into XML.
        /// </summary>
        public void Save()
        {
            using (FileStream fStream = File.Open(FileName, FileMode.Create))
            {
                XmlSerializer xmlFormatter = new XmlSerializer(typeof(Soldering));
                xmlFormatter.Serialize(fStream, _soldering);
            }
        }

        /// <summary>
        /// Changing this after Create affects only later Save calls, because the cached instance is
        /// not reloaded.
        /// </summary>
        public string FileName
        {
            get { return _fileName; }
            set { _fileName = value; }
        }
    }
}
