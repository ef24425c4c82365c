/*
 * Handles the plugin's message boxes and table export. The Urge methods either show a message box
 * or, for unsupported angular units, throw NotImplementedException. SaveToExcel asks for a path
 * and writes entity names, headers and body into a fresh workbook; for the midpoint table it also
 * writes a CSV copy beside it. An IOException from a file that is already open is reported in a
 * box instead of propagating.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Microsoft.Win32;
using System.Windows;
using ClosedXML.Excel;
using Autodesk.AutoCAD.DatabaseServices;

namespace AlignmentCalc._Utils
{
    public static class IO
    {
        /// <summary>
        /// Shown when more than one IntermediatePnts set is found, asking the user to reload the
        /// LandXML.
        /// </summary>
        public static void UrgeImportWithJtool()
        {
            MessageBox.Show("IntermediatePnts が複数あります。複数線形を同時に読み込んでいると思われます。「国総研交換標準読み込み」を使って LandXML を読み直してください。", "エラー", MessageBoxButton.OK);
        }

        public static void UrgeAddStation()
        {
            MessageBox.Show("CgPoints の Feature 内で累加距離標 (sta) がきちんと定義されていません。\n線形中間点を再計算して出力します。", "注意", MessageBoxButton.OK);
        }

        /// <summary>
        /// Throws instead of showing a box, so the calling command stops.
        /// </summary>
        public static void UrgeImportWithCorrectAngularUnits()
        {
            throw new NotImplementedException("LandXML 読み込みデータの angularUnit は、小数 または 小数 DMS 以外のフォーマットには対応していません。");
        }

        public static void UrgeExportWithCorrectAngularUnits()
        {
            throw new NotImplementedException("LandXML 書き出しデータの angularUnit は、小数 以外のフォーマットには対応していません。「LandXML の書き出しの設定」から設定を変更してください。");
        }

        /// <summary>
        /// body is dynamic, so the matching InsertData overload is chosen at run time. Cancelling
        /// the dialog writes nothing.
        /// </summary>
        public static void SaveToExcel(string title, List<string> entityName, List<string> header, dynamic body)
        {
            SaveFileDialog saveFileDialog = new SaveFileDialog
            {
                Filter = "Excel シート (*.xlsx; *.xlsm) | *.xlsx; *.xlsm | All files(*.*) | *.*",
                Title = title + " を出力する Excel シートを選択",
                InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            };
            if (saveFileDialog.ShowDialog() != true) return;
            try { SaveToExcelSuccess(saveFileDialog.FileName, title, entityName, header, body); }
            catch (IOException) { MessageBox.Show("Excel ファイルが開いています。ファイルを閉じてから、再実行してください。", "エラー", MessageBoxButton.OK); }
        }

        private static void SaveToExcelSuccess(string excelName, string title, List<string> entityName, List<string> header, dynamic body)
        {
            using (XLWorkbook workbook = new XLWorkbook())
            {
                // AddWorksheet の仕様を回避。Sheet1 を削除してから、Sheet1 を作る
                if (workbook.TryGetWorksheet("Sheet1", out IXLWorksheet tmp)) workbook.Worksheet("Sheet1").Delete();
                IXLWorksheet worksheet = workbook.AddWorksheet("Sheet1");

                // The true flag transposes each list, so entity names run across row 1 and headers
                // across row 3, leaving row 2 blank. Body rows start at A4.
                worksheet.Cell("A1").InsertData(entityName, true);
                worksheet.Cell("A3").InsertData(header, true);
                worksheet.Cell("A4").InsertData(body);

                workbook.SaveAs(excelName);
                MessageBox.Show(title + " を Excel に保存しました。", "正常", MessageBoxButton.OK);
                // The CSV path swaps the extension, e.g. table.xlsx becomes table.csv. The CSV is
                // built from the in-memory worksheet, not by rereading the saved file.
                SaveToCsv(excelName.Replace(".xlsx", ".csv").Replace(".xlsm", ".csv"), title, worksheet);  // excelName も渡すが、csv 変換した下のシートも渡す
            }
        }

        private static void SaveToCsv(string csvName, string title, IXLWorksheet worksheet)
        {
            // Only the midpoint table gets a CSV copy.
            if ((title != "線形中間点") || (worksheet is null)) return;
            try { SaveToCsvSuccess(csvName, title, worksheet); }
            catch (IOException) { MessageBox.Show("csv ファイルが開いています。ファイルを閉じてから、再実行してください。", "エラー", MessageBoxButton.OK); }
        }

        /// <summary>
        /// Each used row becomes one comma-joined line of its cell texts, so the empty row 2 is
        /// dropped from the CSV.
        /// </summary>
        private static void SaveToCsvSuccess(string csvName, string title, IXLWorksheet worksheet)
        {
            // カンマ区切りに変換した文字列を作る
            var entries = worksheet.RowsUsed().Select(row => string.Join(",", row.Cells(1, row.CellCount()).Select(cell => cell.GetValue<string>())));
            // UTF-8 BOM ありで保存
            File.WriteAllLines(csvName, entries, new UTF8Encoding(true));
            MessageBox.Show(title + " を csv に保存しました。", "正常", MessageBoxButton.OK);
        }
    }
}
