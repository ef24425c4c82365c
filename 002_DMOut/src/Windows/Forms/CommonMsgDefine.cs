namespace DMOut.Windows.Forms {

	/// <summary>
	/// Window message numbers that MaxByteLengthTextBox intercepts.
	/// </summary>
	public sealed class CommonMsgDefine {
		public const int WM_CHAR = 0x0102;
		public const int WM_PASTE = 0x0302;
	}
}
