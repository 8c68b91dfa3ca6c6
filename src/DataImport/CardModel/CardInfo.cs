/*
 * Holds one card record with personal, contact, store, balance and time fields as a plain property
 * bag. Every property is a string, so values stay exactly as supplied, with no parsing, defaults
 * or validation.
 */
namespace DataImport.CardModel
{
    public class CardInfo
    {
        /// <summary>
        /// 请求流水号
        /// </summary>
        public string transId { get; set; }
        public string failMsg { get; set; }
        public string age { get; set; }
        public string brand { get; set; }
        public string bsalesmanCode { get; set; }
        public string cardType { get; set; }
        /// <summary>
        /// Balances, counts and totals are stored as text, so arithmetic needs a numeric conversion
        /// first, and an empty or malformed value only shows up at that point.
        /// </summary>
        public string consumBalance { get; set; }
        /// <summary>
        /// Times are plain strings and no date format is enforced, so comparing or sorting them as
        /// text need not follow date order.
        /// </summary>
        public string createTime { get; set; }
        public string creatorCode { get; set; }
        public string currentIntegral { get; set; }
        public string educateId { get; set; }
        public string email { get; set; }
        public string erpUserCode { get; set; }
        public string erpGradeCode { get; set; }
        public string expireTime { get; set; }
        public string giveElectronRechargeBalance { get; set; }
        public string giveRechargeBalance { get; set; }
        public string giveTotalRechargeBalance { get; set; }
        public string groupValue { get; set; }
        public string idCard { get; set; }
        public string isMarry { get; set; }
        public string name { get; set; }
        public string nearConsumTime { get; set; }
        public string nickName { get; set; }
        public string password { get; set; }
        public string payPwd { get; set; }
        public string photo { get; set; }
        public string rechargeBalance { get; set; }
        /// <summary>
        /// sex, isMarry and status are free text, so no set of allowed values is checked here.
        /// </summary>
        public string sex { get; set; }
        public string source { get; set; }
        public string status { get; set; }
        public string storeCode { get; set; }
        public string tel { get; set; }
        public string totalActualBalance { get; set; }
        public string totalBalance { get; set; }
        public string totalConsumTimes { get; set; }
        public string totalIntegral { get; set; }
        public string totalRechargeTimes { get; set; }
        public string updateCode { get; set; }
        public string updateTime { get; set; }
        public string address { get; set; }
        public string birth { get; set; }
        public string city { get; set; }
        public string firstConsumTime { get; set; }
        public string height { get; set; }
        public string hobby { get; set; }
        public string likeBrand { get; set; }
        public string province { get; set; }
        public string weight { get; set; }
        public string storeId { get; set; }
        /// <summary>
        /// Like every other property, this stays null until it is set, so an unset value and an
        /// empty string are different.
        /// </summary>
        public string syncFlag { get; set; }
    }
}
