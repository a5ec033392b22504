/*
 * Resolves a path against the directory of the executing assembly; if relativePath is already
 * absolute, Path.Combine returns it unchanged, and a null relativePath makes Path.Combine throw.
 */
using System.IO;
using System.Reflection;

namespace EvtaTro.Tools.Common.Services.Common
{
    public class RelativeFilePathProvider : IFilePathProvider
    {
        private readonly string m_Path;

        public RelativeFilePathProvider(string relativePath)
        {
            var folder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            m_Path = Path.Combine(folder, relativePath);
        }

        public string FilePath
        {
            get { return m_Path; }
        }
    }
}
