/*
 * Modal dialog that lists alignments from a caller-supplied dictionary in a combo box and records
 * the chosen key as the line name. The caller constructs it with the dictionary, shows it, then
 * reads getLineName after it closes. OK stores the selected item's key, and Cancel stores an empty
 * string, so an empty result means nothing was chosen. Closing the window any other way leaves
 * lineName null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace LandXmlInEx
{
    public class DataSelectForm : Form
	{
		private Dictionary<String,String> dictionary;
		private String lineName;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ComboBox cbAlignment;
		private System.Windows.Forms.Button btnSelect;
		private System.Windows.Forms.Button btnCancle;
		private System.ComponentModel.IContainer components;

		public DataSelectForm()
		{
			InitializeComponent();
		}
		public DataSelectForm(Dictionary<String,String> dictionary)
		{
			this.dictionary = dictionary;
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();
		}

		private void Form1_Load(object sender, EventArgs e)
		{
			// Binding the dictionary through a BindingSource makes each combo item a KeyValuePair,
			// shown by its Value and reporting its Key.
			cbAlignment.DataSource =  new BindingSource(dictionary, null);
			cbAlignment.DisplayMember = "Value";
			cbAlignment.ValueMember = "Key";
		}
		private void btnCancle_Click(object sender, EventArgs e)
		{
			setLineName(string.Empty);
			this.Close();
		}

		private void btnSelect_Click(object sender, EventArgs e)
		{
			// The cast depends on the items being the KeyValuePairs bound in Form1_Load; with no
			// selection the result is empty, the same as Cancel.
			String item = this.cbAlignment.SelectedItem == null ? string.Empty : ((System.Collections.Generic.KeyValuePair<String, String>)(this.cbAlignment.SelectedItem)).Key;
			setLineName(item);
			this.Close();
		}
		public string getLineName()
		{
			return lineName;
		}
		public void setLineName(string lineName)
		{
			this.lineName = lineName;
		}
		/// <summary>
		/// 使用されているリソースに後処理を実行します。
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.cbAlignment = new System.Windows.Forms.ComboBox();
			this.btnSelect = new System.Windows.Forms.Button();
			this.btnCancle = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Font = new System.Drawing.Font("MS UI Gothic", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.label1.Location = new System.Drawing.Point(11, 12);
			this.label1.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(75, 12);
			this.label1.TabIndex = 0;
			this.label1.Text = "線形データ各：";
			// 
			// cbAlignment
			// 
			this.cbAlignment.Font = new System.Drawing.Font("MS UI Gothic", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.cbAlignment.FormattingEnabled = true;
			this.cbAlignment.Location = new System.Drawing.Point(90, 9);
			this.cbAlignment.Margin = new System.Windows.Forms.Padding(2);
			this.cbAlignment.Name = "cbAlignment";
			this.cbAlignment.Size = new System.Drawing.Size(369, 20);
			this.cbAlignment.TabIndex = 1;
			// 
			// btnSelect
			// 
			this.btnSelect.Font = new System.Drawing.Font("MS UI Gothic", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.btnSelect.Location = new System.Drawing.Point(255, 39);
			this.btnSelect.Margin = new System.Windows.Forms.Padding(2);
			this.btnSelect.Name = "btnSelect";
			this.btnSelect.Size = new System.Drawing.Size(100, 25);
			this.btnSelect.TabIndex = 2;
			this.btnSelect.Text = "OK";
			this.btnSelect.UseVisualStyleBackColor = true;
			this.btnSelect.Click += new System.EventHandler(this.btnSelect_Click);
			// 
			// btnCancle
			// 
			this.btnCancle.Font = new System.Drawing.Font("MS UI Gothic", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.btnCancle.Location = new System.Drawing.Point(359, 39);
			this.btnCancle.Margin = new System.Windows.Forms.Padding(2);
			this.btnCancle.Name = "btnCancle";
			this.btnCancle.Size = new System.Drawing.Size(100, 25);
			this.btnCancle.TabIndex = 3;
			this.btnCancle.Text = "キャンセル";
			this.btnCancle.UseVisualStyleBackColor = true;
			this.btnCancle.Click += new System.EventHandler(this.btnCancle_Click);
			// 
			// DataSelectForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(469, 74);
			this.Controls.Add(this.btnCancle);
			this.Controls.Add(this.btnSelect);
			this.Controls.Add(this.cbAlignment);
			this.Controls.Add(this.label1);
			this.Margin = new System.Windows.Forms.Padding(2);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DataSelectForm";
			this.ShowIcon = false;
			this.Text = "線形選択画面";
			this.Load += new System.EventHandler(this.Form1_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
	}
}
