using System;
using System.Collections.Generic;
using System.Data;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace DataImport.CardBLL
{
    /// <summary>
    /// Calls to the cloud service at ys_url (stand-in: stubs/Cloud). Each call POSTs a JSON object to
    /// ys_url + path with certificate, shopAdminId and shopId added; the reply is {code, msg, data},
    /// code 0 meaning accepted, otherwise msg is the reason.
    ///   vip/status   {}                        → data {status: 1 moved | 0 not yet}
    ///   vip/sync     {kind, batchNo, records}  → data [resp_vip, one per record in order]
    ///   vip/complete {}                        → the move is complete
    ///   vip/report   {kind}                    → data {total, success, fail, results: [failed records]}
    /// </summary>
    public partial class CardDao
    {
        static JToken PostService(string path, JObject body)
        {
            body["certificate"] = DataImportParm.Token;
            body["shopAdminId"] = DataImportParm.ShopAdminId;
            body["shopId"] = DataImportParm.ShopId;
            using (WebClient wc = new WebClient())
            {
                wc.Proxy = null;
                wc.Encoding = Encoding.UTF8;
                wc.Headers[HttpRequestHeader.ContentType] = "application/json";
                JObject r = JObject.Parse(wc.UploadString(DataImportParm.PostUrl.TrimEnd('/') + "/" + path, body.ToString(Formatting.None)));
                if ((int)r["code"] != 0)
                {
                    throw new Exception((string)r["msg"]);
                }
                return r["data"];
            }
        }

        /// <summary>1: the merchant's members are already moved; 0: not yet; -1: the check failed (errmsg).</summary>
        public static int VipChangeStatus(out string errmsg)
        {
            errmsg = "";
            try
            {
                return (int)PostService("vip/status", new JObject())["status"] == 1 ? 1 : 0;
            }
            catch (Exception ex)
            {
                errmsg = "会员上云状态查询失败:" + ex.Message;
                ImportLog.LogError(errmsg);
                return -1;
            }
        }

        /// <summary>Posts one batch of records of a kind; the replies come back in the records' order.</summary>
        public static List<resp_vip> VipSync(string kind, int batchNo, JArray records)
        {
            JObject body = new JObject();
            body["kind"] = kind;
            body["batchNo"] = batchNo;
            body["records"] = records;
            return PostService("vip/sync", body).ToObject<List<resp_vip>>();
        }

        /// <summary>Tells the service that the move is complete: 1 on success, -1 with errmsg otherwise.</summary>
        public static int VipChangeComplete(out string errmsg)
        {
            errmsg = "";
            try
            {
                PostService("vip/complete", new JObject());
                return 1;
            }
            catch (Exception ex)
            {
                errmsg = "确认上云失败:" + ex.Message;
                ImportLog.LogError(errmsg);
                return -1;
            }
        }

        /// <summary>The last sync's report for a kind: counts and the failed records (1), or -1 with errmsg.</summary>
        public static int VipSyncReport(string kind, out DataTable failed, out string total, out string success, out string fail, out string errmsg)
        {
            failed = null; total = success = fail = errmsg = "";
            try
            {
                JObject body = new JObject();
                body["kind"] = kind;
                JToken d = PostService("vip/report", body);
                total = (string)d["total"];
                success = (string)d["success"];
                fail = (string)d["fail"];
                failed = DataTableHelper.JsonToTable(d["results"].ToString());
                return 1;
            }
            catch (Exception ex)
            {
                errmsg = "同步报告查询失败:" + ex.Message;
                ImportLog.LogError(errmsg);
                return -1;
            }
        }
    }
}
