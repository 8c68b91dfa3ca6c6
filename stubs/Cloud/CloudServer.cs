// Stand-in for the cloud member service that DataImport's member-sync wizard (frmZtCard) and its
// report (frmZtCardView) call at ys_url; the real service can't be had. A small working HTTP server
// on 127.0.0.1 that keeps, per shop (shopAdminId + shopId), the records posted per kind and whether
// the move is complete, refuses records that fail its checks (with the reason) and reports from what
// it holds. Start: mono Cloud.exe [ys_url]   (default http://127.0.0.1:18080/; only the port is used)
//
// Every path takes a POST of a JSON object holding certificate, shopAdminId and shopId, and replies
// {"code":0,"msg":"","data":...}; code 1 with msg is a refusal.
//   /vip/status    {}                         data {"status":1|0}   1 = the move is complete
//   /vip/sync      {kind, batchNo, records}   data [resp_vip per record, in order]: dataStatus "1" held,
//                  "0" refused with description. batchNo 1 starts a new sync of that kind (drops what
//                  an earlier, unconfirmed sync of it left). Refused once the move is complete.
//   /vip/complete  {}                         marks the move complete
//   /vip/report    {kind}                     data {total, success, fail, results:[refused records, failMsg = reason]}
// Checks: certificate and shopAdminId given; each record has a transId not already held for its kind;
// a member (kind CardInfo) has a name and a phone number (tel) not already held.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Cloud
{
    public class CloudServer
    {
        public class KindData
        {
            public List<JObject> Held = new List<JObject>();
            public List<JObject> Refused = new List<JObject>();
        }

        public class Shop
        {
            public bool Moved;
            public Dictionary<string, KindData> Kinds = new Dictionary<string, KindData>();
            public KindData Kind(string kind)
            {
                if (!Kinds.ContainsKey(kind)) Kinds[kind] = new KindData();
                return Kinds[kind];
            }
        }

        readonly HttpListener _listener = new HttpListener();
        readonly Dictionary<string, Shop> _shops = new Dictionary<string, Shop>();
        int _nextUserId = 1;

        public CloudServer(int port)
        {
            _listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public static void Main(string[] args)
        {
            Uri url = new Uri(args.Length > 0 ? args[0] : "http://127.0.0.1:18080/");
            new CloudServer(url.Port).Start();
            Console.WriteLine("Cloud stand-in listening on http://127.0.0.1:" + url.Port + "/");
            Thread.Sleep(Timeout.Infinite);
        }

        public void Start()
        {
            _listener.Start();
            new Thread(() =>
            {
                while (_listener.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = _listener.GetContext(); } catch { return; }
                    Handle(ctx);
                }
            }) { IsBackground = true }.Start();
        }

        public void Stop() => _listener.Close();

        /// <summary>What the server holds for a shop.</summary>
        public Shop ShopOf(string shopAdminId, string shopId)
        {
            lock (_shops)
            {
                string key = shopAdminId + "/" + shopId;
                if (!_shops.ContainsKey(key)) _shops[key] = new Shop();
                return _shops[key];
            }
        }

        void Handle(HttpListenerContext ctx)
        {
            JObject reply;
            try
            {
                string body = new StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd();
                lock (_shops) reply = Answer(ctx.Request.Url.AbsolutePath, JObject.Parse(body));
            }
            catch (Exception ex)
            {
                reply = Fail("请求无效:" + ex.Message);
            }
            byte[] bytes = Encoding.UTF8.GetBytes(reply.ToString(Formatting.None));
            ctx.Response.ContentType = "application/json; charset=utf-8";
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        static JObject Ok(JToken data) => new JObject { ["code"] = 0, ["msg"] = "", ["data"] = data };
        static JObject Fail(string msg) => new JObject { ["code"] = 1, ["msg"] = msg };

        JObject Answer(string path, JObject req)
        {
            if (string.IsNullOrEmpty((string)req["certificate"])) return Fail("certificate无效");
            if (string.IsNullOrEmpty((string)req["shopAdminId"])) return Fail("shopAdminId不能为空");
            Shop shop = ShopOf((string)req["shopAdminId"], (string)req["shopId"]);

            if (path.EndsWith("/vip/status")) return Ok(new JObject { ["status"] = shop.Moved ? 1 : 0 });
            if (path.EndsWith("/vip/complete"))
            {
                shop.Moved = true;
                return Ok(null);
            }
            if (path.EndsWith("/vip/report"))
            {
                KindData k = shop.Kind((string)req["kind"] ?? "");
                return Ok(new JObject
                {
                    ["total"] = (k.Held.Count + k.Refused.Count).ToString(),
                    ["success"] = k.Held.Count.ToString(),
                    ["fail"] = k.Refused.Count.ToString(),
                    ["results"] = new JArray(k.Refused),
                });
            }
            if (path.EndsWith("/vip/sync"))
            {
                if (shop.Moved) return Fail("当前商户已完成会员信息上云，不能再继续上云!");
                string kind = (string)req["kind"] ?? "";
                if ((int?)req["batchNo"] == 1) shop.Kinds[kind] = new KindData();
                KindData k = shop.Kind(kind);
                JArray replies = new JArray();
                foreach (JObject rec in req["records"] ?? new JArray())
                {
                    string reason = Check(kind, rec, k);
                    JObject resp = new JObject
                    {
                        ["shopAdminId"] = req["shopAdminId"],
                        ["erpGradeCode"] = rec["erpGradeCode"] ?? "0",
                        ["erpUserCode"] = rec["erpUserCode"] ?? "0",
                        ["entityCardNumber"] = rec["entityCardNumber"] ?? "0",
                        ["storeCode"] = rec["storeCode"] ?? "0",
                        ["createTime"] = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"),
                        ["detailJson"] = "0",
                    };
                    if (reason == "")
                    {
                        k.Held.Add(rec);
                        resp["userId"] = (_nextUserId++).ToString();
                        resp["dataStatus"] = "1";
                        resp["description"] = "同步成功";
                    }
                    else
                    {
                        rec["failMsg"] = reason;
                        k.Refused.Add(rec);
                        resp["dataStatus"] = "0";
                        resp["description"] = reason;
                    }
                    replies.Add(resp);
                }
                return Ok(replies);
            }
            return Fail("未知的接口:" + path);
        }

        static string Check(string kind, JObject rec, KindData k)
        {
            string transId = (string)rec["transId"] ?? "";
            if (transId == "") return "transId不能为空";
            if (k.Held.Any(h => (string)h["transId"] == transId)) return "transId重复:" + transId;
            if (kind == "CardInfo")
            {
                string tel = ((string)rec["tel"] ?? "").Trim();
                if (((string)rec["name"] ?? "").Trim() == "") return "会员姓名不能为空";
                if (tel == "") return "会员手机号不能为空";
                if (k.Held.Any(h => (string)h["tel"] == tel)) return "会员手机号已存在:" + tel;
            }
            return "";
        }
    }
}
