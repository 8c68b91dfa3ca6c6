/*
 * Holds the source-side queries for the import: each static method only returns MySQL-dialect SQL
 * text whose column aliases match the import's target field names. Literal columns fill target
 * fields the source lacks, and IFNULL turns missing prices and balances into 0. Categories and
 * brands share one set of aliases and differ only in item_flag.
 */
namespace DataImport
{
    public class Import_zh
    {
        #region 智慧海取数SQL
        /// <summary>
        /// 智慧海取会员SQL
        /// </summary>
        public static string GetVipInfo()
        {
            // Only cards in state 正常 are read, and left joins keep cards with no customer or bag
            // row, leaving their customer fields NULL. card_balance subtracts the 收银存零 bag from
            // card_money: 100 with a 20 bag gives 80, and deposit_dibs reports that 20.
            return @"select 
vip_cards.card_face card_id,
vip_cards.card_type card_type,
vip_cards.password card_pwd,
vip_customers.NAME vip_name,
vip_customers.SEX vip_sex,
vip_customers.MOBILE vip_tel,
'N' as card_make_flag,
'N' as card_send_flag,
(IFNULL(vip_cards.card_money,0) - IFNULL(cl.card_money,0)) card_balance,
date_format(vip_cards.recdate,'%Y-%m-%d %H:%i:%s') vip_start_date,
date_format(vip_cards.valitime,'%Y-%m-%d %H:%i:%s') vip_end_date,
vip_cards.integral_all vip_integral,
vip_cards.organ branch_no,
date_format(vip_customers.BIRTHDAY,'%Y-%m-%d %H:%i:%s') vip_birth_date ,
ifnull(cl.card_money,0) deposit_dibs,
vip_customers.ID_CARD vip_idno
from vip_cards 
left join vip_bags zs on vip_cards.BOOK_ID = zs.book_id and zs.NATURE_NAME='赠送'
left join vip_bags cl on vip_cards.BOOK_ID = cl.book_id and cl.NATURE_NAME='收银存零'
left join vip_customers on vip_cards.customer_id=vip_customers.id
where vip_cards.state='正常';";
        }

        /// <summary>
        /// 智慧海取门店信息SQL
        /// </summary>
        public static string GetBranchInfo()
        {
            // Only stores in state 正常 are read.
            return @"SELECT 
code,
name
FROM sys_organ
WHERE state = '正常'";
        }
        /// <summary>
        /// 智慧海取类别SQL
        /// </summary>
        public static string GetCls()
        {
            // item_flag '0' marks these rows as categories, against '1' for brands.
            return @"SELECT
CODE AS item_clsno,
NAME AS item_clsname,
'0' AS item_flag,
'1' AS display_flag
FROM comm_sort";
        }
        /// <summary>
        /// 智慧海取品牌sql
        /// </summary>
        public static string GetBrand()
        {
            return @"SELECT 
CODE AS item_clsno,
NAME AS item_clsname,
'1' AS item_flag,
'1' AS display_flag
FROM sys_mark";
        }
        /// <summary>
        /// 智慧海取单位
        /// </summary>
        public static string GetUnit()
        {
            // Units come from the distinct commodity.unit values rather than from a unit table,
            // with NULL and empty strings skipped.
            return @"SELECT DISTINCT unit AS unit_name,
'1' AS display_flag
FROM commodity
WHERE unit IS NOT NULL AND unit<>''";
        }

        /// <summary>
        /// 智慧海取部类
        /// </summary>
        public static string GetDept()
        {
            // There is no filter, so every department row is read along with its organ column.
            return @"SELECT CODE as item_dptno,NAME as item_dptname,organ FROM sys_depart";
        }

        /// <summary>
        /// 智慧海取供应商
        /// </summary> 
        public static string GetSup()
        {
            // A jyfs of 经销 maps to 'A' and 联营 maps to 'D'. Any other value, NULL included, falls
            // to 'A'. region_no is always empty.
            return @"SELECT
CODE AS supcust_no,
'S' AS supcust_flag,
Name as sup_name,
'' AS region_no,
Linkman AS sup_man,
Address AS sup_addr,
Email  AS sup_email,
PHone AS sup_tel,
fax AS sup_fax,
bank AS sup_acct_back,
account AS sup_acct_no,
taxnum AS sup_tax_no,
'1' AS display_flag,
(case jyfs when '经销' then 'A' when '联营' then 'D' else 'A' END) AS check_out_falg
FROM provider;";
        }

        /// <summary>
        /// 智汇海取组合商品
        /// </summary>
        public static string GetItemUnit()
        {
            // A null or empty unit becomes the default unit.
            return @"SELECT 
a.code AS item_no,
'*' AS branch_no,
(case ifnull(b.unit,'') when '' then '件' ELSE b.unit END) AS unit_no, 
'P' AS flag,
a.amount AS unit_factor,
'订货单位须转化' AS memo,
b.MAIN_BARCODE AS item_subno,
ifnull(b.COSTPRICE,0) AS in_price,
ifnull(b.BATCHPRICE,0) AS base_price,
ifnull(b.PRICE,0) AS sale_price,
ifnull(b.MEMPRICE,0) AS vip_price
FROM commodity_chi a
INNER JOIN commodity b ON a.ID = b.code AND b.NATURE='组装商品';";
        }
        /// <summary>
        /// 智慧海取商品SQL
        /// </summary>
        public static string GetItems()
        {
            // a.state <> '删除' also drops rows whose state is NULL, because that comparison yields
            // NULL. Only 禁用 sets display_flag to '0'. For pool_flag, 单品 and any unmatched value
            // give 'Y' and 联营号 gives 'L'. For flag2, a jjfs of 0 gives 'Z' and anything else gives
            // 'N'.
            return @"SELECT a.CODE AS item_no,
a.main_barcode AS item_subno,
a.name AS item_name,
a.sort AS item_clsno,
a.mark AS item_brand ,
a.unit AS unitno,
a.spec AS itemsize,
IFNULL(costprice,0) AS price,
IFNULL(batchprice,0) AS base_price,
IFNULL(price,0) AS sale_price,
'1' AS status,
(case state when '禁用' then '0' else '1' END) AS display_flag,
remark AS other1,
provider AS supno,
IFNULL(memprice,0) AS vip_price,
(case nature when '单品' then 'Y' when '联营号' then 'L' ELSE 'Y' END )AS pool_flag,
spell AS py_str,
(case jjfs when 1 then 'N' when 0 then 'Z' ELSE 'N' END ) AS flag2,
'0' AS flag3,
'0' AS flag4,
'T' AS flag5,
'Y' AS flag6,
'Y' AS flag7,
'Y' AS flag8,
'0' AS ly_deuct,
0 AS join_price,
'0' AS valid_days,
producer AS product_area,
'' AS product_supno
FRoM commodity a
WHERE a.state <> '删除'";
        }
        /// <summary>
        /// 智慧海取商品品条码关系
        /// </summary>
        public static string GetItemBar()
        {
            // Lists only the extra barcodes, because the main barcode already comes through as
            // item_subno in GetItems. The inner join drops any barcode with no matching commodity.
            return @"SELECT 
a.CODE AS  item_no,
a.barcode AS item_barcode
FROM comm_barcode a
INNER JOIN commodity b ON  a.code = b.code AND a.barcode <> b.MAIN_BARCODE";

        }

        /// <summary>
        /// 智慧海取商品价格
        /// </summary>
        public static string GetItemPrice()
        {
            // Uses the same state filter as GetItems, so the price rows cover the same goods.
            return @"SELECT 
a.CODE AS item_no,
IFNULL(a.costprice,0) AS in_price,
IFNULL(a.batchprice,0) AS base_price,
IFNULL(a.price,0) AS sale_price,
IFNULL(a.memprice,0) AS vip_price
FROM commodity a
WHERE a.state <> '删除'";
        }
        /// <summary>
        /// 智慧海取商品供应商关系
        /// </summary>
        public static string GetItemSup()
        {
            // Takes only prices that have no organ (NULL or empty) and a cost above zero, so NULL
            // or zero costs are skipped.
            return @"SELECT a.code AS item_no,
a.PROVIDER AS sup_no,
'1' AS flag,
a.COSTPRICE AS in_price 
FROM provider_price a
WHERE (a.ORGAN IS NULL OR a.organ='') AND a.COSTPRICE > 0;";
        }
        #endregion
    }
}
