// Stand-in for the translation engine's COM helper LVXHELPERLib.VBAHelper: the cancel dialog
// shown during a translation and the grouping option kept per product.
using System.Threading;
using System.Windows.Forms;
using TranslationEngine;

namespace LVXHELPERLib
{
    public class VBAHelper
    {
        private Form fCancelForm;
        private volatile int fCancel = 1;

        // Nonzero while no cancel is asked for; 0 once the Cancel button is pressed.
        public int bCancel => fCancel;

        // The dialog runs on its own thread, as the engine's does, so that Cancel answers while
        // the add-in is busy translating.
        public void ShowCancelDialog(string label)
        {
            fCancel = 1;
            using (ManualResetEventSlim shown = new ManualResetEventSlim())
            {
                Thread thread = new Thread(() =>
                {
                    Form form = EngineData.NewForm("Translating", "Cancel", new Label { Text = label });
                    form.AcceptButton.DialogResult = DialogResult.None;
                    ((Button)form.AcceptButton).Click += (sender, e) => fCancel = 0;
                    form.Shown += (sender, e) => shown.Set();
                    fCancelForm = form;
                    System.Windows.Forms.Application.Run(form);
                });
                thread.IsBackground = true;
                thread.SetApartmentState(ApartmentState.STA);
                thread.Start();
                shown.Wait();
            }
        }

        public void HideCancelDialog()
        {
            if (fCancelForm != null)
            {
                fCancelForm.Invoke((System.Action)fCancelForm.Close);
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
