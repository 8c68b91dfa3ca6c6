-- 智慧海 source database: the tables and columns Import_zh's queries read, with a few rows.
CREATE TABLE vip_cards (card_face VARCHAR(20), card_type VARCHAR(20), password VARCHAR(20), card_money DECIMAL(12,2),
  recdate DATETIME, valitime DATETIME, integral_all DECIMAL(12,2), organ VARCHAR(10), BOOK_ID VARCHAR(20), customer_id INT, state VARCHAR(10));
CREATE TABLE vip_bags (book_id VARCHAR(20), NATURE_NAME VARCHAR(20), card_money DECIMAL(12,2));
CREATE TABLE vip_customers (id INT, NAME VARCHAR(20), SEX VARCHAR(4), MOBILE VARCHAR(20), BIRTHDAY DATETIME, ID_CARD VARCHAR(20));
CREATE TABLE sys_organ (code VARCHAR(10), name VARCHAR(40), state VARCHAR(10));
CREATE TABLE comm_sort (CODE VARCHAR(10), NAME VARCHAR(40));
CREATE TABLE sys_mark (CODE VARCHAR(10), NAME VARCHAR(40));
CREATE TABLE sys_depart (CODE VARCHAR(10), NAME VARCHAR(40), organ VARCHAR(10));
CREATE TABLE commodity (code VARCHAR(20), main_barcode VARCHAR(20), name VARCHAR(40), sort VARCHAR(10), mark VARCHAR(10),
  unit VARCHAR(10), spec VARCHAR(20), costprice DECIMAL(12,2), batchprice DECIMAL(12,2), price DECIMAL(12,2), memprice DECIMAL(12,2),
  state VARCHAR(10), remark VARCHAR(40), provider VARCHAR(10), nature VARCHAR(10), spell VARCHAR(20), jjfs INT, producer VARCHAR(40));
CREATE TABLE provider (CODE VARCHAR(10), Name VARCHAR(40), Linkman VARCHAR(20), Address VARCHAR(40), Email VARCHAR(40), PHone VARCHAR(20),
  fax VARCHAR(20), bank VARCHAR(40), account VARCHAR(40), taxnum VARCHAR(40), jyfs VARCHAR(10));
CREATE TABLE commodity_chi (code VARCHAR(20), ID VARCHAR(20), amount DECIMAL(12,2));
CREATE TABLE comm_barcode (CODE VARCHAR(20), barcode VARCHAR(20));
CREATE TABLE provider_price (code VARCHAR(20), PROVIDER VARCHAR(10), COSTPRICE DECIMAL(12,2), ORGAN VARCHAR(10));

INSERT INTO vip_cards VALUES ('V001', '01', '123', 120.00, '2024-03-05 15:30:00', '2026-03-05 15:30:00', 50, '001', 'B1', 1, '正常'),
  ('V002', '01', '', 80.00, '2024-04-01 09:00:00', NULL, 0, '001', 'B2', 2, '正常'),
  ('V003', '01', '', 10.00, '2024-04-01 09:00:00', NULL, 0, '001', 'B3', 2, '挂失');
INSERT INTO vip_bags VALUES ('B1', '收银存零', 20.00), ('B1', '赠送', 5.00);
INSERT INTO vip_customers VALUES (1, '张三', '男', '13800000001', '1990-06-01', '110101199006010011'), (2, '李四', '女', '13800000002', NULL, '');
INSERT INTO sys_organ VALUES ('001', '总店', '正常');
INSERT INTO comm_sort VALUES ('01', '饮料');
INSERT INTO sys_mark VALUES ('M1', '可口可乐');
INSERT INTO sys_depart VALUES ('D1', '食品部', '001');
INSERT INTO commodity VALUES ('1001', '6901', '可乐', '01', 'M1', '瓶', '500ml', 2.50, 2.80, 3.50, 3.20, '正常', '', 'P1', '单品', 'KL', 1, '上海'),
  ('1002', '6902', '雪碧', '01', 'M1', '瓶', '500ml', 2.50, 2.80, 3.50, NULL, '禁用', '', 'P1', '单品', 'XB', 0, '上海'),
  ('1003', '6903', '旧货', '01', 'M1', '', '', 1.00, 1.00, 1.00, 1.00, '删除', '', 'P1', '单品', 'JH', 1, ''),
  ('2001', '6920', '可乐整箱', '01', 'M1', '箱', '12瓶', 30.00, 33.00, 42.00, 38.00, '正常', '', 'P1', '组装商品', 'KLZX', 1, '上海'),
  ('2002', '6921', '雪碧整箱', '01', 'M1', NULL, '6瓶', 15.00, 16.00, 20.00, 19.00, '正常', '', 'P1', '组装商品', 'XBZX', 1, '上海');
INSERT INTO provider VALUES ('P1', '饮料公司', '王五', '上海路1号', 'p1@example.com', '021-1', '', '银行', '6222', 'TAX1', '经销');
INSERT INTO commodity_chi VALUES ('1001', '2001', 12), ('1002', '2002', 6);
INSERT INTO comm_barcode VALUES ('1001', '6901'), ('1001', '69010');
INSERT INTO provider_price VALUES ('1001', 'P1', 2.50, NULL);
