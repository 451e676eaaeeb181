/*
 * Embeds a COM interface, matched across assemblies by its Guid, whose one call returns translated
 * text marshaled from a BSTR.
 */
namespace TranslatorAssistantLib
{
    using System;
    using System.Runtime.InteropServices;

    [ComImport, Guid("912BD4BE-CC2D-4E16-9287-008D9B2FD3A2"), TypeIdentifier]
    public interface IMTWorkbenchApplication3
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(2)]
        string GetTranslatedText();
    }
}
