/*
 * A TextBox that caps its content by Shift_JIS byte count rather than by character count. WndProc
 * intercepts character and paste messages: OnChar swallows a keystroke that would exceed
 * MaxByteLength, and OnPaste inserts only as much clipboard text as fits. Both subtract the
 * selected text's bytes, because it is replaced.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Text;

namespace DMOut.Windows.Forms {

	public class MaxByteLengthTextBox : TextBox {
		public MaxByteLengthTextBox() {
			MaxByteLength = 65535;
		}

		int _MaxByteLength;
		[Category("動作"),
		DefaultValue(65535),
		Description("エディット コントロールに入力できる最大文字バイト数を指定します。")]
		public virtual int MaxByteLength {
			get {
				return _MaxByteLength;
			}
			set {
				// No range check is made; with 0, every non-control character is rejected.
				if (_MaxByteLength != value) {
					_MaxByteLength = value;
				}
			}
		}

		protected override void WndProc(ref Message m) {
			switch (m.Msg) {
			case CommonMsgDefine.WM_CHAR:
				KeyPressEventArgs kpea = new KeyPressEventArgs((char)m.WParam.ToInt32());
				OnChar(kpea);
				// Returning skips base.WndProc, so the rejected character never reaches the
				// control.
				if (kpea.Handled == true) {
					return;
				} else {
					break;
				}

			case CommonMsgDefine.WM_PASTE:
				// With TextBox's default MaxLength of 32767, 32767 × 2 = 65534 is not above the
				// default 65535, so the base paste handler runs.
				if ((this.MaxLength * 2) > this.MaxByteLength) {
					OnPaste(new System.EventArgs());
					return;
				} else {
					break;
				}

			}

			base.WndProc(ref m);
		}

		protected virtual void OnChar(KeyPressEventArgs e) {
			if (Char.IsControl(e.KeyChar) == true) {
				return;
			}
            Encoding enc = Encoding.GetEncoding("Shift_JIS");

            int CurrentByteCount = enc.GetByteCount(this.Text);
            int SourceByteCount = enc.GetByteCount(e.KeyChar.ToString());
            int SelectedByteCount = enc.GetByteCount(this.SelectedText);

            // Example: limit 10, text 9 bytes, typing a full-width kana (2 bytes), no selection: 9
            // + 2 − 0 = 11 > 10, so it is rejected.
            if ((CurrentByteCount + SourceByteCount) - SelectedByteCount > this.MaxByteLength) {
                e.Handled = true;
            }
        }

		protected virtual void OnPaste(EventArgs e) {
			IDataObject obj = Clipboard.GetDataObject();
			object objText = obj.GetData(DataFormats.Text);
			if (objText == null) {
				return;
			}

            Encoding enc = Encoding.GetEncoding("Shift_JIS");

            string text = objText.ToString();
            int CurrentByteCount = enc.GetByteCount(this.Text);
            int SourceByteCount = enc.GetByteCount(text);
            int SelectedByteCount = enc.GetByteCount(this.SelectedText);
            int pasteMaxByteLength = this.MaxByteLength - (CurrentByteCount - SelectedByteCount);

            if (pasteMaxByteLength <= 0) {
                return;
            }

            if (pasteMaxByteLength >= SourceByteCount) {
                this.SelectedText = text;
                return;
            }
            // Example: with room for 3 bytes and "あいう" (6 bytes) on the clipboard, the text is cut
            // from 6 bytes to 4 to 2, and "あ" is pasted.
            string pasteText = text.Substring(0, Math.Min(pasteMaxByteLength, text.Length));
            while (enc.GetByteCount(pasteText) > pasteMaxByteLength) {
                pasteText = pasteText.Substring(0, pasteText.Length - 1);
            }
            this.SelectedText = pasteText;
        }
	}
}
