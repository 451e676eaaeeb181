// Stand-in for the translation engine's COM helper LVXHELPERLib.VBAHelper: the cancel dialog
// shown during a translation and the grouping option kept per product.
using System.Windows.Forms;
using TranslationEngine;

namespace LVXHELPERLib
{
    public class VBAHelper
    {
        private Form fCancelForm;

        // Nonzero while no cancel is asked for; 0 once the Cancel button is pressed.
        public int bCancel { get; private set; } = 1;

        public void ShowCancelDialog(string label)
        {
            bCancel = 1;
            fCancelForm = EngineData.NewForm("Translating", "Cancel", new Label { Text = label });
            fCancelForm.AcceptButton.DialogResult = DialogResult.None;
            ((Button)fCancelForm.AcceptButton).Click += (sender, e) => bCancel = 0;
            fCancelForm.Show();
        }

        public void HideCancelDialog()
        {
            if (fCancelForm != null)
            {
                fCancelForm.Close();
                fCancelForm = null;
            }
        }

        public void ShowGroupingOptionDialog(string product)
        {
            CheckBox group = new CheckBox { Text = "Group by style", Checked = System.Convert.ToInt32(EngineData.Setting("Group_" + product, 0)) != 0 };
            using (Form form = EngineData.NewForm("Grouping - " + product, "OK", group))
            {
                if (form.ShowDialog() == DialogResult.OK)
                {
                    EngineData.SaveSetting("Group_" + product, group.Checked ? 1 : 0);
                }
            }
        }

        public int GetIsVistaEaro()
        {
            return 0;
        }
    }
}
