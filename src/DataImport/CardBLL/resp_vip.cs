namespace DataImport.CardBLL
{
    public class resp_vip
    {
        /// <summary>
        /// erp系统中的等级
        /// </summary>
        public string erpGradeCode { get; set; }
        /// <summary>
        /// erp系统中等级名称
        /// </summary>
        public string erpGradeName { get; set; }
        /// <summary>
        /// 会员id
        /// </summary>
        public string userId { get; set; }
        /// <summary>
        /// 商家ID
        /// </summary>
        public string shopAdminId { get; set; }
        /// <summary>
        /// 操作ERP用户(系统没有的请填0)
        /// </summary>
        public string erpUserCode { get; set; }
        /// <summary>
        /// erp卡号(系统没有的请填0)
        /// </summary>
        public string entityCardNumber { get; set; }
        /// <summary>
        /// erp门店编号(系统没有的请填0)
        /// </summary>
        public string storeCode { get; set; }
        /// <summary>
        /// 更新时间
        /// </summary>
        public string createTime { get; set; }
        /// <summary>
        /// 返回ERP详细信息(系统没有的请填0)
        /// </summary>

        public string detailJson { get; set; }
        /// <summary>
        /// 描述
        /// </summary>
        public string description { get; set; }
        /// <summary>
        /// 返回数据状态（0：失败；1：成功）
        /// </summary>
        public string dataStatus { get; set; }
    }
}
