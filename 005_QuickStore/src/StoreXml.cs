/*
 * Keeps a list of Soldering entries in memory and moves it to and from XML files. The file names
 * are relative paths, so they resolve against the process's working directory. ReadSolderings
 * either replaces the list with the contents of Solderings.xml or refills it with fourteen default
 * SolderingTs entries. SaveSoldering writes whatever the list holds back to that file, and
 * ReadSoldering(int) indexes into it. The parameterless ReadSoldering works apart from the list,
 * using a separate Soldering.xml and returning a single entry.
 */
using ZalriVo.Soldering;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Xml.Serialization;

namespace QuickStore
{
    /// <summary>
    /// Provide read and save soldering's status in xml.
    /// <use> For test/develop,deploy,debug</use>
    /// </summary>
    public class StoreXml
    {
        /// <summary>
        /// Starts empty, so calling ReadSoldering(int) before any read throws
        /// ArgumentOutOfRangeException; each successful file read replaces this list rather than
        /// merging into it.
        /// </summary>
        private ObservableCollection<Soldering> _solderings;
        
        /// <summary>
        /// Construct store instance
        /// </summary>
        public StoreXml()
        {
            _solderings = new ObservableCollection<Soldering>();
        }

        #region READ / SAVE procedures


        /// <summary>
        /// Reads Solderings.xml from the working directory; when it is missing, builds defaults in
        /// memory, in place of what was held, without saving them.
        /// </summary>
        public ICollection<Soldering> ReadSolderings()
        {
            if (File.Exists("Solderings.xml")==true)
            {
                using (FileStream fStream = File.OpenRead("Solderings.xml"))
                {
                    // Built for ObservableCollection<Soldering>, the same type SaveSoldering
                    // writes, so a file saved here reads back as the same collection type.
                    XmlSerializer xmlFormatter = new XmlSerializer(typeof(ObservableCollection<Soldering>));
                    _solderings = xmlFormatter.Deserialize(fStream) as ObservableCollection<Soldering>;
                }
            }
            else
            {
                #region 宣告暂存物件

                SolderingWorkStatusDetail solderingWorkStatus;
                byte index;
                SolderingTs solderingTemp;
                Category categoryTemp = new Category();
                // Clearing first means a repeated call with the file still missing yields exactly
                // the fourteen defaults, not a doubled list.
                _solderings.Clear();
               
                #endregion

                #region 建立共享参数
                categoryTemp.CategoryId = 1;
                categoryTemp.CategoryName = "Soldering";

                // Built once and assigned to each default entry below; every default starts with
                // only EsdAlarmError set.
                solderingWorkStatus = new SolderingWorkStatusDetail()
                {
                    SolderingWorkStatusDetailId = 1,
                    HandleTypeError = false,
                    HandleInsertError = false,

                    EsdAlarmError = true,

                    SensorOpenCircuitError = false,
                    SensorShortCircuitError = false,
                    HeaterOpenCircuitError = false,
                    HeaterShortCircuitError = false,

                    IsTempHigherError = false,
                    IsTempLowerError = false,
                    IsTempHotProtectError = false,

                    HasError = false
                };

                #endregion

                #region 建立资料物件

                // The byte counter runs from 1 through 14, giving slave addresses 1 to 14.
                for (index = 1; index < 15; ++index)
                {
                    solderingTemp = new SolderingTs()
                    {
                        ProductId = 1,
                        SlaveAddress = index,

                        IsConnectStatus = false,
                        HasError = false,
                        ForceShutdown = false,

                        SolderingWorkStatusDetail = solderingWorkStatus,
                        AutoHibernateTimeUnit = TimeUnitLevel.Minute,
                        ChannelUnit = ChannelUnitLevel.CH0,

                    };

                    _solderings.Add(solderingTemp);
                }

                #endregion

            }


            // Returns the field itself, so callers that add or remove entries change what
            // SaveSoldering will write.
            return _solderings;
        }

        /// <summary>
        /// FileMode.Create truncates an existing file, so the file ends up holding exactly the
        /// current list; defaults built by ReadSolderings reach disk only through this call.
        /// </summary>
        public void SaveSoldering()
        {
            using (FileStream fStream = File.Open("Solderings.xml", FileMode.Create))
            {
                XmlSerializer xmlFormatter = new XmlSerializer(typeof(ObservableCollection<Soldering>));
                xmlFormatter.Serialize(fStream, _solderings);
            }
        }

        #endregion

        /// <summary>
        /// Takes a zero-based position in the list, not a slave address: with the defaults, index 0
        /// holds slave address 1.
        /// </summary>
        public Soldering ReadSoldering(int index)
        {
            return _solderings[index];
        }


        /// <summary>
        /// (For Store class test,Plus hard code here)
        /// </summary>
        /// <returns></returns>
        public Soldering ReadSoldering()
        {
            //Read
            XmlSerializer xmlFormatterLoad;
            SolderingWorkStatusDetail solderingWorkStatus;
            Category categoryTemp = new Category();
            SolderingTs solderingTemp;
            Soldering soldering;

            // Reads a different file, Soldering.xml, and never touches the list held by this
            // instance.
            if (File.Exists("Soldering.xml"))
            {
                using (FileStream fStream = File.OpenRead("Soldering.xml"))
                {
                    xmlFormatterLoad = new XmlSerializer(typeof(Soldering));
                    soldering = xmlFormatterLoad.Deserialize(fStream) as Soldering;
                }
            }
            else
            {
                categoryTemp.CategoryId = 1;
                categoryTemp.CategoryName = "Soldering";

                solderingWorkStatus = new SolderingWorkStatusDetail()
                {
                    SolderingWorkStatusDetailId = 1,
                    HandleTypeError = false,
                    HandleInsertError = false,

                    EsdAlarmError = true,

                    SensorOpenCircuitError = false,
                    SensorShortCircuitError = false,
                    HeaterOpenCircuitError = false,
                    HeaterShortCircuitError = false,

                    IsTempHigherError = false,
                    IsTempLowerError = false,
                    IsTempHotProtectError = false,

                    HasError = false
                };

                // Without the file, a single default with slave address 1 is built and returned;
                // it is neither saved nor added to the list.
                solderingTemp = new SolderingTs()
                {
                    ProductId = 1,
                    SlaveAddress = 1,

                    IsConnectStatus = false,
                    HasError = false,
                    ForceShutdown = false,

                    SolderingWorkStatusDetail = solderingWorkStatus,
                    AutoHibernateTimeUnit = TimeUnitLevel.Minute,
                    ChannelUnit = ChannelUnitLevel.CH0,

                };

                soldering = solderingTemp;
                return soldering;
            }

            return soldering;
            
        }
    }
}
