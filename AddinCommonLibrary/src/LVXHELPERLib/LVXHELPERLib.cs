/*
 * Defines three interop enums whose TypeIdentifier scope and name let the runtime treat them as
 * equivalent to matching types embedded in other assemblies.
 */
namespace LVXHELPERLib
{
    using System.Runtime.InteropServices;

    [TypeIdentifier("fd893df0-a143-4ee9-aba5-0335c161c541", "LVXHELPERLib.ALLOWCROSSENGINE")]
    public enum ALLOWCROSSENGINE
    {
        /// <summary>
        /// Explicit values must match the type library's constants, since COM receives the raw
        /// integer.
        /// </summary>
        ALLOW_CROSS_FALSE = 0,
        ALLOW_CROSS_TRUE = 1
    }

    [TypeIdentifier("fd893df0-a143-4ee9-aba5-0335c161c541", "LVXHELPERLib.UILANGUAGESHORTCUT")]
    public enum UILANGUAGESHORTCUT
    {
        UILANGUAGE_SHORTCUT_FALSE = 0,
        UILANGUAGE_SHORTCUT_TRUE = 1
    }

    [TypeIdentifier("fd893df0-a143-4ee9-aba5-0335c161c541", "LVXHELPERLib.UILANGUAGETYPE")]
    public enum UILANGUAGETYPE
    {
        UILANGUAGE_LANGUAGE_ONLY = 0,
        UILANGUAGE_LANGUAGE_FROM = 1,
        UILANGUAGE_LANGUAGE_TO = 2
    }
}
