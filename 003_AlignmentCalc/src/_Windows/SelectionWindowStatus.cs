namespace AlignmentCalc._Windows
{
    /// <summary>
    /// SelectionWindow内で使用するステータス
    /// </summary>
    public enum SelectionWindowStatus
    {
        /// <summary>
        /// ステータスなし（作業中）
        /// </summary>
        None,
        /// <summary>
        /// OKボタンが押されたことを示すステータス
        /// </summary>
        OK,
        /// <summary>
        /// Cancelボタンが押されたことを示すステータス
        /// </summary>
        Canceled,
    }
}
