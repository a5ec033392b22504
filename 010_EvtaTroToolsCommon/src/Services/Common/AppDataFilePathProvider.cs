/*
 * Resolves a file path in a subfolder named by appName under the user's roaming application data
 * folder. The constructor throws ApplicationException when that subfolder is missing; the file
 * itself is not checked.
 */
using System;
using System.IO;

namespace EvtaTro.Tools.Common.Services.Common
{
    public class AppDataFilePathProvider : IFilePathProvider
    {
        private readonly string m_Path;

        public AppDataFilePathProvider(string appName, string fileName)
        {
            var appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            appData = Path.Combine(appData, appName);
            if (!Directory.Exists(appData))
                throw new ApplicationException("Folder " + appData + " does not exist.");
            m_Path = Path.Combine(appData, fileName);
        }

        public string FilePath
        {
            get { return m_Path; }
        }
    }
}
