// Stand-in for the translation engine's COM helper LVDictionaryViewerLib.CLVDictionaryViewer.
// Nothing implements it here: CommonLibrary activates it through a CLSID (see README).
namespace LVDictionaryViewerLib
{
    public interface CLVDictionaryViewer
    {
        void Show();

        void Command(int command, string text);
    }
}
