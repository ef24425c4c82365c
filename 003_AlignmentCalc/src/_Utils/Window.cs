/*
 * Returns the ObjectId of an alignment or profile chosen by the user, or ObjectId.Null when the
 * choice is cancelled. An alignment can be picked in the drawing, with the list window as
 * fallback.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using AlignmentCalc._Windows;

namespace AlignmentCalc._Utils
{
    internal class Window
    {
        public static ObjectId GetSelectedAlignmentId(CivilDocument civDoc, Editor ed, Transaction ts)
        {
            // 線形を選択するよう求め、選択したオブジェクトの Id を取得する
            var opts = new PromptEntityOptions("\n 線形を選択 <または ENTER を押してリストから選択>");
            // The reject message is set before AddAllowedClass, as AutoCAD requires. The true flag
            // limits the pick to Alignment exactly.
            opts.SetRejectMessage("\n 線形を選択してください。");
            opts.AddAllowedClass(typeof(Alignment), true);
            var res = ed.GetEntity(opts);

            // Any other status, including ENTER or Esc, falls through to the list window.
            if (res.Status == PromptStatus.OK) return res.ObjectId;

            // 線形リストから線形を選択するウィンドウを作成、中止された場合は null を返す
            var wndw = new AlignmentWindow(civDoc, ts);
            wndw.ShowDialog();
            // The window sets itself as DataContext when loaded, so the cast yields the window.
            var dcntx = wndw.DataContext as AlignmentWindow;
            if (dcntx.Status != SelectionWindowStatus.OK) return ObjectId.Null;

            // 線形の Id を返す
            return dcntx.SelectedIdName.Id;
        }

        public static ObjectId GetSelectedProfileId(CivilDocument civDoc, Editor ed, Transaction ts)
        {
            // 縦断線リストから縦断線を選択するウィンドウを作成、中止された場合は null を返す
            var wndw = new ProfileWindow(civDoc, ts);
            wndw.ShowDialog();
            var dcntx = wndw.DataContext as ProfileWindow;
            if (dcntx.Status != SelectionWindowStatus.OK) return ObjectId.Null;

            // 縦断線の Id を返す
            return dcntx.SelectedIdName.Id;
        }
    }
}
