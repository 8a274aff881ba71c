namespace ZenreNex
{
    public static partial class Global
    {
        #region Public variables

        /// <summary>
        /// Number of the fixed columns of a CUSTOMER_MAPPING row before its first value column:
        /// the selection mark, the row identifier, the level, the item and the description
        /// (value i of a row sits at offset gv_QDV_ColumnsOrders + i from the first column).
        /// </summary>
        public static int gv_QDV_ColumnsOrders = 5;

        #endregion
    }
}
