// Stand-in for the Office shared object model (Microsoft.Office.Core, office.dll).
namespace Microsoft.Office.Core
{
    public enum MsoTriState
    {
        msoTrue = -1,
        msoFalse = 0
    }

    public enum MsoShapeType
    {
        msoAutoShape = 1,
        msoComment = 4,
        msoGroup = 6,
        msoPicture = 13,
        msoPlaceholder = 14,
        msoTextBox = 17,
        msoTable = 19
    }
}

namespace Microsoft.Office.Core
{
    public interface IRibbonExtensibility
    {
        string GetCustomUI(string RibbonID);
    }

    public interface IRibbonUI
    {
        void InvalidateControl(string ControlID);
    }

    /// <summary>
    /// Unlike Office's IRibbonControl, this stub has no Context or Tag property.
    /// </summary>
    public interface IRibbonControl
    {
        string Id { get; }
    }
}
