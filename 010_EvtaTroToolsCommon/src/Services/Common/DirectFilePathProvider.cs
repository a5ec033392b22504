/*
 * Returns the path given to its constructor unchanged, with no checks or combining.
 */
namespace EvtaTro.Tools.Common.Services.Common
{
    public class DirectFilePathProvider : IFilePathProvider
    {
        private readonly string m_Path;

        public DirectFilePathProvider(string path)
        {
            m_Path = path;
        }

        public string FilePath
        {
            get { return m_Path; }
        }
    }
}
