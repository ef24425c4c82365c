/*
 * Registers AutoCAD commands: DMOUT and AECCJPDMOUT reset the shared FrameOrg origin to zero, then
 * show the FrmPara dialog modally and report any exception in a message box.
 */
using System;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using DMOut.Common;

namespace DMOut
{
	/// <summary>
	/// コマンドクラス
	/// </summary>
	public class DMOut
	{
		[CommandMethod("DMOUT")]
		public void allias()
		{
			dmout();
		}

		[CommandMethod("AECCJPDMOUT")]
		public void dmout()
		{
      // Resetting the shared FrameOrg fields before each run keeps a previous run's origin from
      // carrying into the new one.
      FrameOrg.Xcor = 0;
      FrameOrg.Ycor = 0;

      try
			{
				var frmPara = new FrmPara();  // Fomr化して、ダイアログボックス表示
				Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(null, frmPara, false);
			}
			catch (System.Exception ex)
			{
				MessageBox.Show("DMOutエラー:" +ex.Message, "DMOut"
					, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		[CommandMethod("dmtest")]
		public void dmtest()
		{
			AcadUtil.ShowMsg("\n** DMTEST **");
		}
	}
}
