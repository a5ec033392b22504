/*
 * Exposes a single file path for consumers that need one.
 */
namespace EvtaTro.Tools.Common.Services.Common
{
    public interface IFilePathProvider
    {
        string FilePath { get; }
    }
}
