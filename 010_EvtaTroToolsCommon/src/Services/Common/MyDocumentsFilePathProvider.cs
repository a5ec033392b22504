/*
 * Builds a file path of the form Personal folder, application folder, user folder, file, replacing
 * any null argument with a fixed default. The path is computed once in the constructor, and no
 * folder or file is checked or created.
 */
using System;
using System.IO;

namespace EvtaTro.Tools.Common.Services.Common
{
    public class MyDocumentsFilePathProvider : IFilePathProvider
    {
        private readonly string m_FilePath;

        public MyDocumentsFilePathProvider(string applicationFolder, string userFolder, string file)
        {
            applicationFolder = applicationFolder ?? "RiskManager";
            userFolder = userFolder ?? "RiskManager";
            file = file ?? "RiskManager.txt";

            var appFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            appFolder = Path.Combine(appFolder, applicationFolder);
            appFolder = Path.Combine(appFolder, userFolder);

            m_FilePath = Path.Combine(appFolder, file);
        }

        public string FilePath
        {
            get { return m_FilePath; }
        }
    }
}
