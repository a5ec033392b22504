/*
 * Reads typed appSettings values, converting the string with Convert.ChangeType. Whether the entry
 * assembly has a config file beside it is checked once in the static constructor. Without that
 * file, or when reading or conversion throws (which is logged), default(T) is returned.
 */
using System.Configuration;
using System.Reflection;
using System.IO;
using System;
using EvtaTro.Tools.Common.Services.Logging;

namespace EvtaTro.Tools.Common.Utils
{
    public static class ConfigurationHelper
    {
        static readonly bool configExists;
        
        #region Constructors

        static ConfigurationHelper()
        {
            Assembly assembly = Assembly.GetEntryAssembly();
            // With no entry assembly, configExists keeps its default of false.
            if (assembly != null)
                configExists = File.Exists(assembly.Location + ".config");
        }
        #endregion
        #region GetValue

        public static T GetValue<T>(string key)
        {
            try
            {
                return configExists
                             ? (T)Convert.ChangeType(ConfigurationManager.AppSettings.Get(key), typeof(T))
                             : default(T);
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return default(T);                
            }
        }
        #endregion
    }
}
