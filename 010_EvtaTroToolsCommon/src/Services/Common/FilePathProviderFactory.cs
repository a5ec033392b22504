/*
 * Chooses where the styles and configuration files come from based on app settings. When
 * useAppDataFiles is true, the file lies in the application data subfolder named by
 * btAppDataFolder; otherwise its path is resolved relative to the executing assembly. Each call
 * builds a new provider and rereads the settings.
 */
using System;
using System.Configuration;

namespace EvtaTro.Tools.Common.Services.Common
{
    public static class FilePathProviderFactory
    {
        public static IFilePathProvider GetStylesPathProvider()
        {
            if (UseAppDataFiles)
            {
                return new AppDataFilePathProvider(ConfigurationManager.AppSettings.Get("btAppDataFolder"),
                    ConfigurationManager.AppSettings.Get("btAppDataStylesFile"));
            }
            return new RelativeFilePathProvider(ConfigurationManager.AppSettings.Get("btStylesPath"));
        }

        public static IFilePathProvider GetConfigurationFilePathProvider()
        {
            if (UseAppDataFiles)
            {
                return new AppDataFilePathProvider(ConfigurationManager.AppSettings.Get("btAppDataFolder"),
                    ConfigurationManager.AppSettings.Get("btAppDataConfigurationFile"));
            }
            return new RelativeFilePathProvider(ConfigurationManager.AppSettings.Get("btConfigurationPath"));
        }

        /// <summary>
        /// Convert.ToBoolean returns false for a missing setting and throws FormatException for
        /// text other than true or false.
        /// </summary>
        private static bool UseAppDataFiles
        {
            get { return Convert.ToBoolean(ConfigurationManager.AppSettings.Get("useAppDataFiles")); }
        }
    }
}
