namespace DMOut
{
	partial class FrmPara
	{
		/// <summary>
		/// 必要なデザイナー変数です。
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// 使用中のリソースをすべてクリーンアップします。
		/// </summary>
		/// <param name="disposing">マネージド リソースを破棄する場合は true を指定し、その他の場合は false を指定します。</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows フォーム デザイナーで生成されたコード

		/// <summary>
		/// デザイナー サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディターで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.txtFrmID = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.txtFrmName = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbInfoLevel = new System.Windows.Forms.ComboBox();
			this.label4 = new System.Windows.Forms.Label();
			this.txtTitleName = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.txtVersion = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.txtLLX = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.txtLLY = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.txtURX = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.txtURY = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label8 = new System.Windows.Forms.Label();
			this.cmbCorUnit = new System.Windows.Forms.ComboBox();
			this.label9 = new System.Windows.Forms.Label();
			this.txtCreDate = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label10 = new System.Windows.Forms.Label();
			this.txtSuvDate = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label11 = new System.Windows.Forms.Label();
			this.txtCourse = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label12 = new System.Windows.Forms.Label();
			this.txtInpEqu = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label13 = new System.Windows.Forms.Label();
			this.txtSuvNum = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label14 = new System.Windows.Forms.Label();
			this.txtSokCode = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label15 = new System.Windows.Forms.Label();
			this.txtFrmCode = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label16 = new System.Windows.Forms.Label();
			this.txtCnvCode = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label17 = new System.Windows.Forms.Label();
			this.txtWrkName = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label18 = new System.Windows.Forms.Label();
			this.txtHasLLX = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.txtHasLLY = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label19 = new System.Windows.Forms.Label();
			this.txtHasURX = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.txtHasURY = new global::DMOut.Windows.Forms.MaxByteLengthTextBox();
			this.label20 = new System.Windows.Forms.Label();
			this.txtFileName = new System.Windows.Forms.TextBox();
			this.btnFile = new System.Windows.Forms.Button();
			this.lblMsg = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(12, 15);
			this.label1.Name = "label1";
			this.label1.Text = "図郭識別番号";
			// 
			// txtFrmID
			// 
			this.txtFrmID.Location = new System.Drawing.Point(150, 12);
			this.txtFrmID.Name = "txtFrmID";
			this.txtFrmID.MaxByteLength = 8;
			this.txtFrmID.Size = new System.Drawing.Size(90, 19);
			this.txtFrmID.TabIndex = 1;
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(12, 40);
			this.label2.Name = "label2";
			this.label2.Text = "図郭名称";
			// 
			// txtFrmName
			// 
			this.txtFrmName.Location = new System.Drawing.Point(150, 37);
			this.txtFrmName.Name = "txtFrmName";
			this.txtFrmName.MaxByteLength = 20;
			this.txtFrmName.Size = new System.Drawing.Size(180, 19);
			this.txtFrmName.TabIndex = 3;
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(12, 65);
			this.label3.Name = "label3";
			this.label3.Text = "地図情報レベル";
			// 
			// cmbInfoLevel
			// 
			this.cmbInfoLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbInfoLevel.Location = new System.Drawing.Point(150, 62);
			this.cmbInfoLevel.Name = "cmbInfoLevel";
			this.cmbInfoLevel.Size = new System.Drawing.Size(90, 19);
			this.cmbInfoLevel.TabIndex = 5;
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(12, 90);
			this.label4.Name = "label4";
			this.label4.Text = "タイトル名";
			// 
			// txtTitleName
			// 
			this.txtTitleName.Location = new System.Drawing.Point(150, 87);
			this.txtTitleName.Name = "txtTitleName";
			this.txtTitleName.MaxByteLength = 30;
			this.txtTitleName.Size = new System.Drawing.Size(250, 19);
			this.txtTitleName.TabIndex = 7;
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(12, 115);
			this.label5.Name = "label5";
			this.label5.Text = "バージョン";
			// 
			// txtVersion
			// 
			this.txtVersion.Location = new System.Drawing.Point(150, 112);
			this.txtVersion.Name = "txtVersion";
			this.txtVersion.MaxByteLength = 1;
			this.txtVersion.Size = new System.Drawing.Size(30, 19);
			this.txtVersion.TabIndex = 9;
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.Location = new System.Drawing.Point(12, 140);
			this.label6.Name = "label6";
			this.label6.Text = "左下座標 (X,Y)";
			// 
			// txtLLX
			// 
			this.txtLLX.Location = new System.Drawing.Point(150, 137);
			this.txtLLX.Name = "txtLLX";
			this.txtLLX.MaxByteLength = 7;
			this.txtLLX.Size = new System.Drawing.Size(75, 19);
			this.txtLLX.TabIndex = 11;
			// 
			// txtLLY
			// 
			this.txtLLY.Location = new System.Drawing.Point(231, 137);
			this.txtLLY.Name = "txtLLY";
			this.txtLLY.MaxByteLength = 7;
			this.txtLLY.Size = new System.Drawing.Size(75, 19);
			this.txtLLY.TabIndex = 12;
			// 
			// label7
			// 
			this.label7.AutoSize = true;
			this.label7.Location = new System.Drawing.Point(12, 165);
			this.label7.Name = "label7";
			this.label7.Text = "右上座標 (X,Y)";
			// 
			// txtURX
			// 
			this.txtURX.Location = new System.Drawing.Point(150, 162);
			this.txtURX.Name = "txtURX";
			this.txtURX.MaxByteLength = 7;
			this.txtURX.Size = new System.Drawing.Size(75, 19);
			this.txtURX.TabIndex = 14;
			// 
			// txtURY
			// 
			this.txtURY.Location = new System.Drawing.Point(231, 162);
			this.txtURY.Name = "txtURY";
			this.txtURY.MaxByteLength = 7;
			this.txtURY.Size = new System.Drawing.Size(75, 19);
			this.txtURY.TabIndex = 15;
			// 
			// label8
			// 
			this.label8.AutoSize = true;
			this.label8.Location = new System.Drawing.Point(12, 190);
			this.label8.Name = "label8";
			this.label8.Text = "座標値の単位";
			// 
			// cmbCorUnit
			// 
			this.cmbCorUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbCorUnit.Location = new System.Drawing.Point(150, 187);
			this.cmbCorUnit.Name = "cmbCorUnit";
			this.cmbCorUnit.Size = new System.Drawing.Size(60, 19);
			this.cmbCorUnit.TabIndex = 17;
			// 
			// label9
			// 
			this.label9.AutoSize = true;
			this.label9.Location = new System.Drawing.Point(12, 215);
			this.label9.Name = "label9";
			this.label9.Text = "作成年月";
			// 
			// txtCreDate
			// 
			this.txtCreDate.Location = new System.Drawing.Point(150, 212);
			this.txtCreDate.Name = "txtCreDate";
			this.txtCreDate.MaxByteLength = 4;
			this.txtCreDate.Size = new System.Drawing.Size(50, 19);
			this.txtCreDate.TabIndex = 19;
			// 
			// label10
			// 
			this.label10.AutoSize = true;
			this.label10.Location = new System.Drawing.Point(12, 240);
			this.label10.Name = "label10";
			this.label10.Text = "現地調査年月";
			// 
			// txtSuvDate
			// 
			this.txtSuvDate.Location = new System.Drawing.Point(150, 237);
			this.txtSuvDate.Name = "txtSuvDate";
			this.txtSuvDate.MaxByteLength = 4;
			this.txtSuvDate.Size = new System.Drawing.Size(50, 19);
			this.txtSuvDate.TabIndex = 21;
			// 
			// label11
			// 
			this.label11.AutoSize = true;
			this.label11.Location = new System.Drawing.Point(12, 265);
			this.label11.Name = "label11";
			this.label11.Text = "撮影コース数";
			// 
			// txtCourse
			// 
			this.txtCourse.Location = new System.Drawing.Point(150, 262);
			this.txtCourse.Name = "txtCourse";
			this.txtCourse.MaxByteLength = 1;
			this.txtCourse.Size = new System.Drawing.Size(30, 19);
			this.txtCourse.TabIndex = 23;
			// 
			// label12
			// 
			this.label12.AutoSize = true;
			this.label12.Location = new System.Drawing.Point(12, 290);
			this.label12.Name = "label12";
			this.label12.Text = "入力機器名";
			// 
			// txtInpEqu
			// 
			this.txtInpEqu.Location = new System.Drawing.Point(150, 287);
			this.txtInpEqu.Name = "txtInpEqu";
			this.txtInpEqu.MaxByteLength = 30;
			this.txtInpEqu.Size = new System.Drawing.Size(250, 19);
			this.txtInpEqu.TabIndex = 25;
			// 
			// label13
			// 
			this.label13.AutoSize = true;
			this.label13.Location = new System.Drawing.Point(12, 315);
			this.label13.Name = "label13";
			this.label13.Text = "公共測量承認番号";
			// 
			// txtSuvNum
			// 
			this.txtSuvNum.Location = new System.Drawing.Point(150, 312);
			this.txtSuvNum.Name = "txtSuvNum";
			this.txtSuvNum.MaxByteLength = 30;
			this.txtSuvNum.Size = new System.Drawing.Size(250, 19);
			this.txtSuvNum.TabIndex = 27;
			// 
			// label14
			// 
			this.label14.AutoSize = true;
			this.label14.Location = new System.Drawing.Point(12, 340);
			this.label14.Name = "label14";
			this.label14.Text = "測地成果識別コード";
			// 
			// txtSokCode
			// 
			this.txtSokCode.Location = new System.Drawing.Point(150, 337);
			this.txtSokCode.Name = "txtSokCode";
			this.txtSokCode.MaxByteLength = 1;
			this.txtSokCode.Size = new System.Drawing.Size(30, 19);
			this.txtSokCode.TabIndex = 29;
			// 
			// label15
			// 
			this.label15.AutoSize = true;
			this.label15.Location = new System.Drawing.Point(12, 365);
			this.label15.Name = "label15";
			this.label15.Text = "図郭識別コード";
			// 
			// txtFrmCode
			// 
			this.txtFrmCode.Location = new System.Drawing.Point(150, 362);
			this.txtFrmCode.Name = "txtFrmCode";
			this.txtFrmCode.MaxByteLength = 1;
			this.txtFrmCode.Size = new System.Drawing.Size(30, 19);
			this.txtFrmCode.TabIndex = 31;
			// 
			// label16
			// 
			this.label16.AutoSize = true;
			this.label16.Location = new System.Drawing.Point(12, 390);
			this.label16.Name = "label16";
			this.label16.Text = "変換手法識別コード";
			// 
			// txtCnvCode
			// 
			this.txtCnvCode.Location = new System.Drawing.Point(150, 387);
			this.txtCnvCode.Name = "txtCnvCode";
			this.txtCnvCode.MaxByteLength = 1;
			this.txtCnvCode.Size = new System.Drawing.Size(30, 19);
			this.txtCnvCode.TabIndex = 33;
			// 
			// label17
			// 
			this.label17.AutoSize = true;
			this.label17.Location = new System.Drawing.Point(12, 415);
			this.label17.Name = "label17";
			this.label17.Text = "作業機関名";
			// 
			// txtWrkName
			// 
			this.txtWrkName.Location = new System.Drawing.Point(150, 412);
			this.txtWrkName.Name = "txtWrkName";
			this.txtWrkName.MaxByteLength = 40;
			this.txtWrkName.Size = new System.Drawing.Size(320, 19);
			this.txtWrkName.TabIndex = 35;
			// 
			// label18
			// 
			this.label18.AutoSize = true;
			this.label18.Location = new System.Drawing.Point(12, 440);
			this.label18.Name = "label18";
			this.label18.Text = "端数左下 (X,Y)";
			// 
			// txtHasLLX
			// 
			this.txtHasLLX.Location = new System.Drawing.Point(150, 437);
			this.txtHasLLX.Name = "txtHasLLX";
			this.txtHasLLX.MaxByteLength = 4;
			this.txtHasLLX.Size = new System.Drawing.Size(50, 19);
			this.txtHasLLX.TabIndex = 37;
			// 
			// txtHasLLY
			// 
			this.txtHasLLY.Location = new System.Drawing.Point(206, 437);
			this.txtHasLLY.Name = "txtHasLLY";
			this.txtHasLLY.MaxByteLength = 4;
			this.txtHasLLY.Size = new System.Drawing.Size(50, 19);
			this.txtHasLLY.TabIndex = 38;
			// 
			// label19
			// 
			this.label19.AutoSize = true;
			this.label19.Location = new System.Drawing.Point(12, 465);
			this.label19.Name = "label19";
			this.label19.Text = "端数右上 (X,Y)";
			// 
			// txtHasURX
			// 
			this.txtHasURX.Location = new System.Drawing.Point(150, 462);
			this.txtHasURX.Name = "txtHasURX";
			this.txtHasURX.MaxByteLength = 4;
			this.txtHasURX.Size = new System.Drawing.Size(50, 19);
			this.txtHasURX.TabIndex = 40;
			// 
			// txtHasURY
			// 
			this.txtHasURY.Location = new System.Drawing.Point(206, 462);
			this.txtHasURY.Name = "txtHasURY";
			this.txtHasURY.MaxByteLength = 4;
			this.txtHasURY.Size = new System.Drawing.Size(50, 19);
			this.txtHasURY.TabIndex = 41;
			// 
			// label20
			// 
			this.label20.AutoSize = true;
			this.label20.Location = new System.Drawing.Point(12, 490);
			this.label20.Name = "label20";
			this.label20.Text = "出力ファイル";
			// 
			// txtFileName
			// 
			this.txtFileName.Location = new System.Drawing.Point(150, 487);
			this.txtFileName.Name = "txtFileName";
			this.txtFileName.Size = new System.Drawing.Size(280, 19);
			this.txtFileName.TabIndex = 43;
			// 
			// btnFile
			// 
			this.btnFile.Location = new System.Drawing.Point(436, 486);
			this.btnFile.Name = "btnFile";
			this.btnFile.Size = new System.Drawing.Size(60, 22);
			this.btnFile.TabIndex = 44;
			this.btnFile.Text = "参照...";
			this.btnFile.UseVisualStyleBackColor = true;
			this.btnFile.Click += new System.EventHandler(this.btnFile_Click);
			// 
			// lblMsg
			// 
			this.lblMsg.ForeColor = System.Drawing.Color.Red;
			this.lblMsg.Location = new System.Drawing.Point(12, 514);
			this.lblMsg.Name = "lblMsg";
			this.lblMsg.Size = new System.Drawing.Size(480, 30);
			this.lblMsg.TabIndex = 45;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(336, 548);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 46;
			this.btnOK.Text = "OK";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(420, 548);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 47;
			this.btnCancel.Text = "キャンセル";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// FrmPara
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(510, 584);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.txtFrmID);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.txtFrmName);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.cmbInfoLevel);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.txtTitleName);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.txtVersion);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.txtLLX);
			this.Controls.Add(this.txtLLY);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.txtURX);
			this.Controls.Add(this.txtURY);
			this.Controls.Add(this.label8);
			this.Controls.Add(this.cmbCorUnit);
			this.Controls.Add(this.label9);
			this.Controls.Add(this.txtCreDate);
			this.Controls.Add(this.label10);
			this.Controls.Add(this.txtSuvDate);
			this.Controls.Add(this.label11);
			this.Controls.Add(this.txtCourse);
			this.Controls.Add(this.label12);
			this.Controls.Add(this.txtInpEqu);
			this.Controls.Add(this.label13);
			this.Controls.Add(this.txtSuvNum);
			this.Controls.Add(this.label14);
			this.Controls.Add(this.txtSokCode);
			this.Controls.Add(this.label15);
			this.Controls.Add(this.txtFrmCode);
			this.Controls.Add(this.label16);
			this.Controls.Add(this.txtCnvCode);
			this.Controls.Add(this.label17);
			this.Controls.Add(this.txtWrkName);
			this.Controls.Add(this.label18);
			this.Controls.Add(this.txtHasLLX);
			this.Controls.Add(this.txtHasLLY);
			this.Controls.Add(this.label19);
			this.Controls.Add(this.txtHasURX);
			this.Controls.Add(this.txtHasURY);
			this.Controls.Add(this.label20);
			this.Controls.Add(this.txtFileName);
			this.Controls.Add(this.btnFile);
			this.Controls.Add(this.lblMsg);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FrmPara";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "DM出力";
			this.Load += new System.EventHandler(this.FrmPara_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		private System.Windows.Forms.Label label1;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtFrmID;
		private System.Windows.Forms.Label label2;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtFrmName;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.ComboBox cmbInfoLevel;
		private System.Windows.Forms.Label label4;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtTitleName;
		private System.Windows.Forms.Label label5;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtVersion;
		private System.Windows.Forms.Label label6;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtLLX;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtLLY;
		private System.Windows.Forms.Label label7;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtURX;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtURY;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.ComboBox cmbCorUnit;
		private System.Windows.Forms.Label label9;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtCreDate;
		private System.Windows.Forms.Label label10;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtSuvDate;
		private System.Windows.Forms.Label label11;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtCourse;
		private System.Windows.Forms.Label label12;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtInpEqu;
		private System.Windows.Forms.Label label13;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtSuvNum;
		private System.Windows.Forms.Label label14;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtSokCode;
		private System.Windows.Forms.Label label15;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtFrmCode;
		private System.Windows.Forms.Label label16;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtCnvCode;
		private System.Windows.Forms.Label label17;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtWrkName;
		private System.Windows.Forms.Label label18;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtHasLLX;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtHasLLY;
		private System.Windows.Forms.Label label19;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtHasURX;
		private global::DMOut.Windows.Forms.MaxByteLengthTextBox txtHasURY;
		private System.Windows.Forms.Label label20;
		private System.Windows.Forms.TextBox txtFileName;
		private System.Windows.Forms.Button btnFile;
		private System.Windows.Forms.Label lblMsg;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
	}
}
